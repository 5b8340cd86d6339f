Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Windows Forms under Mono pumps a window's messages on the thread that made it, and DLG.Tool keeps
''' its toolbars and definitions in shared fields, so every test runs on this one thread, one after
''' the other. Message boxes are answered by a timer that runs inside their modal loop.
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

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Presses the button showing text in the next form that shows, and keeps the texts of its
    ''' labels in shown.
    ''' </summary>
    Public Sub Answer(ByVal text As String, ByVal shown As List(Of String))
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If Not before.Contains(f) AndAlso f.Visible Then
                                       t.Stop()
                                       shown.Add(f.Text & ": " & String.Join(" ", Texts(f)))
                                       For Each b As Button In All(Of Button)(f)
                                           If b.Text.Replace("&", "") = text Then b.PerformClick()
                                       Next
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    Public Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        All = New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then All.Add(CType(c, T))
            All.AddRange(All(Of T)(c))
        Next
    End Function

    Private Function Texts(ByVal parent As Control) As List(Of String)
        Texts = New List(Of String)
        For Each c As Control In parent.Controls
            If c.Text <> "" Then Texts.Add(c.Text)
            Texts.AddRange(Texts(c))
        Next
    End Function

End Module
