Imports System.Threading

''' <summary>
''' Each test of the main window is a start of the program: its steps run in an application domain of
''' their own, with the tools and the main window made afresh, on a thread of that domain.
''' </summary>
Partial Public Class UI

    Private Class Program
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

    Public Shared Sub Start(ByVal body As Action)
        ' The layouts and settings the tests write go to a folder of their own.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "gleditor-tests-config"))
        Dim domain As AppDomain = AppDomain.CreateDomain("GLEditor", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        Try
            Dim failure As String = CType(domain.CreateInstanceAndUnwrap(GetType(Program).Assembly.FullName, GetType(Program).FullName), Program).Run(body)
            If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the menus of the frame's menu bar along path, as a click on each would, and gives the last item.
    ''' </summary>
    Public Shared Function MenuItem(ByVal frame As Form, ByVal ParamArray path() As String) As ToolStripMenuItem
        Return MenuItem(Find(Of MenuStrip)(frame).Items, path)
    End Function

    Public Shared Sub ClickMenu(ByVal frame As Form, ByVal ParamArray path() As String)
        Dim item As ToolStripMenuItem = MenuItem(frame, path)
        Assert.True(item.Enabled, String.Join(" > ", path) & " is disabled")
        item.PerformClick()
        Pump()
    End Sub

End Class
