Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Windows Forms under Mono pumps a window's messages on the thread that made it, and STR.Tool keeps
''' its editor in a shared field, so every test runs on this one thread, one after the other. Message
''' boxes are answered by a timer that runs inside their modal loop.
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
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>
    ''' Presses button in the next form that shows; titles gets the form's title.
    ''' </summary>
    Public Sub Answer(ByVal button As String, ByVal titles As List(Of String))
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If Not before.Contains(f) AndAlso f.Visible Then
                                       t.Stop()
                                       titles.Add(f.Text)
                                       Find(Of Button)(f, button).PerformClick()
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' The control of type T named name (or, for a Button, showing name) under parent.
    ''' </summary>
    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (c.Name = name OrElse (TypeOf c Is Button AndAlso c.Text.Replace("&", "") = name)) Then Return CType(c, T)
            Dim found As T = Find(Of T)(c, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

End Module
