Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Windows Forms under Mono pumps a window's messages on the thread that made it, and the tools keep
''' their editors, toolbars and data in shared fields, so every test runs on this one thread, one
''' after the other. Modal dialogs are answered by a timer that runs inside their modal loop.
''' </summary>
Partial Public Class UI

    Private Shared ReadOnly Work As New BlockingCollection(Of Action)
    Private Shared ReadOnly Worker As Thread = StartWorker()

    Private Shared Function StartWorker() As Thread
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

    Public Shared Sub Run(ByVal body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     AfterEach()
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>
    ''' What a project's tests leave to tidy up after each test, on the same thread.
    ''' </summary>
    Partial Private Shared Sub AfterEach()
    End Sub

    ''' <summary>
    ''' Runs act on the next form that shows, from inside its modal loop; titles gets its title.
    ''' </summary>
    Public Shared Function OnNextForm(ByVal act As Action(Of Form), Optional ByVal titles As List(Of String) = Nothing) As System.Windows.Forms.Timer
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
    Public Shared Function Answer(ByVal text As String, ByVal titles As List(Of String)) As System.Windows.Forms.Timer
        Return OnNextForm(Sub(f) Find(Of Button)(f, text).PerformClick(), titles)
    End Function

    ''' <summary>
    ''' Every control of type T under parent.
    ''' </summary>
    Public Shared Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>
    ''' The first control of type T under parent that match accepts (any, without match).
    ''' </summary>
    Public Shared Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal match As Func(Of T, Boolean) = Nothing) As T
        Return All(Of T)(parent).FirstOrDefault(Function(c) match Is Nothing OrElse match(c))
    End Function

    ''' <summary>
    ''' The control of type T named name (or, for a Button, showing name) under parent.
    ''' </summary>
    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return Find(Of T)(parent, Function(c) c.Name = name OrElse (TypeOf c Is Button AndAlso c.Text.Replace("&", "") = name))
    End Function

    ''' <summary>
    ''' Runs act (a double-click on a Workspace node, say), then shows in a window of the given width the
    ''' editor the tool hands out meanwhile.
    ''' </summary>
    Public Shared Function ShowEditor(ByVal t As Evvono.Interfaces.Tool, ByVal act As Action, Optional ByVal width As Integer = 800) As Control
        Dim edt As Control = Nothing
        Dim take As Evvono.Interfaces.Tool.NewEditorCreatedEventHandler = Sub(tl, e) edt = CType(e, Control)
        AddHandler t.NewEditorCreated, take
        act()
        RemoveHandler t.NewEditorCreated, take
        Dim f As New Form With {.Size = New Size(width, 600)}
        edt.Dock = DockStyle.Fill
        f.Controls.Add(edt)
        f.Show()
        Pump()
        Return edt
    End Function

    ''' <summary>
    ''' Presses key in c as the message loop hands a key-down over: PreProcessMessage first, then
    ''' the control's window procedure if that leaves it.
    ''' </summary>
    Public Shared Sub SendKey(ByVal c As Control, ByVal key As Keys)
        Send(c, &H100, key)
    End Sub

    ''' <summary>
    ''' Types text in c, a character message each.
    ''' </summary>
    Public Shared Sub SendText(ByVal c As Control, ByVal text As String)
        For Each ch As Char In text
            Send(c, &H102, AscW(ch))
        Next
    End Sub

    Private Shared Sub Send(ByVal c As Control, ByVal msg As Integer, ByVal wparam As Integer)
        Dim m As Message = Message.Create(c.Handle, msg, New IntPtr(wparam), New IntPtr(1))
        If Not c.PreProcessMessage(m) Then GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, New Object() {m})
        Pump()
    End Sub

    Public Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(20)
        Next
    End Sub

End Class
