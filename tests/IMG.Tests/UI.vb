Imports System.Reflection
Imports System.Threading

''' <summary>
''' The Images tests' own ways of working the controls; IMG.Tool keeps its editors in shared fields,
''' so each test closes the editors it opened.
''' </summary>
Partial Public Class UI

    Private Shared Sub AfterEach()
        CloseEditors()
    End Sub

    ''' <summary>
    ''' Pumps messages until done holds, for at most ten seconds.
    ''' </summary>
    Public Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim limit As DateTime = DateTime.Now.AddSeconds(10)
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop Until done() OrElse DateTime.Now > limit
        Pump()
    End Sub

    ''' <summary>
    ''' Right-clicks the control at the point, as the mouse does, and clicks the item at path (such
    ''' as "Convert To", "PNG") in the context menu the owner then shows, while the menu holds the
    ''' right-click.
    ''' </summary>
    Public Shared Sub ContextMenu(ByVal owner As Control, ByVal target As Control, ByVal at As Point, ByVal ParamArray path As String())
        Dim popup As Object = owner.GetType().GetField("CtxMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
        Dim choose As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler choose.Tick, Sub()
                                    Dim strip As ContextMenuStrip = CType(popup.GetType().GetField("strip", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(popup), ContextMenuStrip)
                                    If strip Is Nothing OrElse Not strip.Visible Then Exit Sub
                                    choose.Stop()
                                    MenuItem(strip.Items, path).PerformClick()
                                End Sub
        choose.Start()
        Raise(target, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
        choose.Stop()
        Pump()
    End Sub

    ''' <summary>
    ''' Calls one of the control's protected On... methods, as its window does on the matching
    ''' message.
    ''' </summary>
    Public Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

End Class
