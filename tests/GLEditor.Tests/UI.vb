Imports System.Threading

''' <summary>
''' Each test is a start of the program: its steps run in an application domain of their own, with
''' the tools and the main window made afresh, on a thread of that domain. Modal dialogs are
''' answered as a user would, by a timer that runs inside their message loop.
''' </summary>
Public Module UI

    Private Class Start
        Inherits MarshalByRefObject

        Public Function Run(ByVal body As Action) As String
            Dim failure As String = Nothing
            Dim t As New Thread(Sub()
                                    Try
                                        body()
                                    Catch ex As Exception
                                        failure = ex.ToString()
                                    End Try
                                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            t.Join()
            Return failure
        End Function
    End Class

    Public Sub Run(ByVal body As Action)
        ' The layouts and settings the tests write go to a folder of their own.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "gleditor-tests-config"))
        Dim domain As AppDomain = AppDomain.CreateDomain("GLEditor", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        Try
            Dim failure As String = CType(domain.CreateInstanceAndUnwrap(GetType(Start).Assembly.FullName, GetType(Start).FullName), Start).Run(body)
            If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Calls answer with the next form that shows (a dialog), from inside its modal loop.
    ''' </summary>
    Public Sub WhenShown(ByVal answer As Action(Of Form))
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If Not before.Contains(f) AndAlso f.Visible Then
                                       t.Stop()
                                       answer(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal match As Func(Of T, Boolean) = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (match Is Nothing OrElse match(CType(c, T))) Then Return CType(c, T)
            Dim found As T = Find(Of T)(c, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the menus of the frame's menu bar along path, as a click on each would, and gives the last item.
    ''' </summary>
    Public Function MenuItem(ByVal frame As Form, ByVal ParamArray path() As String) As ToolStripMenuItem
        Dim items As ToolStripItemCollection = Find(Of MenuStrip)(frame).Items
        Dim item As ToolStripMenuItem = Nothing
        For Each text As String In path
            If item IsNot Nothing Then
                item.ShowDropDown()
                items = item.DropDownItems
            End If
            item = items.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text.Replace("&", "") = text)
        Next
        Return item
    End Function

    Public Sub ClickMenu(ByVal frame As Form, ByVal ParamArray path() As String)
        Dim item As ToolStripMenuItem = MenuItem(frame, path)
        Assert.True(item.Enabled, String.Join(" > ", path) & " is disabled")
        item.PerformClick()
        Pump()
    End Sub

    Public Sub Press(ByVal dialog As Form, ByVal button As String)
        Find(Of Button)(dialog, Function(b) b.Text.Replace("&", "") = button).PerformClick()
    End Sub

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

End Module
