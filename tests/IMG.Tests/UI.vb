Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Windows Forms under Mono pumps a window's messages on the thread that made it, and IMG.Tool keeps
''' its editors and images in shared fields, so every test runs on this one thread, one after the
''' other. Message boxes and file dialogs are answered by a timer that runs inside their modal loop.
''' </summary>
Public Module UI

    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()

    Private Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                For Each a As Action In Work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    Public Sub Run(ByVal body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     CloseEditors()
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>
    ''' Runs act on the next form that shows, from inside its modal loop; titles gets its title.
    ''' </summary>
    Public Function OnNextForm(ByVal act As Action(Of Form), Optional ByVal titles As List(Of String) = Nothing) As System.Windows.Forms.Timer
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If Not before.Contains(f) AndAlso f.Visible Then
                                       t.Stop()
                                       If titles IsNot Nothing Then titles.Add(f.Text)
                                       act(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Presses the button showing text in the next form that shows (a message box).
    ''' </summary>
    Public Function Answer(ByVal text As String, ByVal titles As List(Of String)) As System.Windows.Forms.Timer
        Return OnNextForm(Sub(f) All(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = text).PerformClick(), titles)
    End Function

    ''' <summary>
    ''' Every control of type T under parent.
    ''' </summary>
    Public Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Pumps messages until done holds, for at most ten seconds.
    ''' </summary>
    Public Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim limit As DateTime = DateTime.Now.AddSeconds(10)
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop Until done() OrElse DateTime.Now > limit
        Pump()
    End Sub

    Public Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>
    ''' Right-clicks the control at the point, as the mouse does, and clicks the item at path (such
    ''' as "Convert To", "PNG") in the context menu the owner then shows.
    ''' </summary>
    Public Sub ContextMenu(ByVal owner As Control, ByVal target As Control, ByVal at As Point, ByVal ParamArray path As String())
        Raise(target, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
        Dim popup As Object = owner.GetType().GetField("CtxMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
        Dim items As ToolStripItemCollection = CType(popup.GetType().GetField("strip", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(popup), ContextMenuStrip).Items
        Dim item As ToolStripMenuItem = Nothing
        For Each text As String In path
            If item IsNot Nothing Then
                item.ShowDropDown()
                items = item.DropDownItems
            End If
            item = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = text)
        Next
        item.PerformClick()
        Pump()
    End Sub

    ''' <summary>
    ''' Hands the control a key press, as its window does with the key-down message.
    ''' </summary>
    Public Sub Key(ByVal target As Control, ByVal pressed As Keys)
        Dim m As Message = Message.Create(target.Handle, &H100, New IntPtr(pressed), IntPtr.Zero)
        GetType(Control).GetMethod("ProcessKeyMessage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {m})
        Pump()
    End Sub

    ''' <summary>
    ''' Calls one of the control's protected On... methods, as its window does on the matching
    ''' message.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

End Module
