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
                     If Watchdog Is Nothing Then
                         Watchdog = New System.Windows.Forms.Timer With {.Interval = 2000}
                         Watchdog.Start()
                     End If
                     Try
                         body()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     If Answering IsNot Nothing Then Answering.Stop()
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
    ''' Hands each modal form that shows from now on, in turn, to the next of steps; titles, where
    ''' given, gets their titles. A failing step is noted among the titles, and its form closed,
    ''' rather than thrown through the form's modal loop.
    ''' </summary>
    Public Shared Function Answers(ByVal titles As List(Of String), ByVal ParamArray steps() As Action(Of Form)) As System.Windows.Forms.Timer
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim shown As Form = Nothing
        Dim i As Integer = 0
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        Answering = t
        AddHandler t.Tick, Sub()
                               If shown IsNot Nothing AndAlso shown.Visible Then Exit Sub
                               For Each f As Form In Application.OpenForms
                                   If f.Visible AndAlso f.Modal AndAlso Not before.Contains(f) Then
                                       shown = f
                                       If titles IsNot Nothing Then titles.Add(f.Text)
                                       i += 1
                                       If i = steps.Length Then t.Stop()
                                       Try
                                           steps(i - 1)(f)
                                       Catch ex As Exception
                                           If titles IsNot Nothing Then titles.Add(ex.Message)
                                           f.DialogResult = DialogResult.Cancel
                                       End Try
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' The steps of the last Answers, stopped when its test ends.
    ''' </summary>
    Private Shared Answering As System.Windows.Forms.Timer

    ''' <summary>
    ''' Closes a modal form that no step answers, so that its test fails instead of waiting forever.
    ''' </summary>
    Private Shared WithEvents Watchdog As System.Windows.Forms.Timer
    Private Shared Waiting As Form

    Private Shared Sub Watchdog_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watchdog.Tick
        Dim modal As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal)
        If modal IsNot Nothing AndAlso modal Is Waiting Then modal.DialogResult = DialogResult.Cancel
        Waiting = modal
    End Sub

    ''' <summary>
    ''' Presses the button showing text in the next modal form that shows (a message box).
    ''' </summary>
    Public Shared Function Answer(ByVal text As String, ByVal titles As List(Of String)) As System.Windows.Forms.Timer
        Return Answers(titles, Press(text))
    End Function

    Public Shared Function Press(ByVal button As String) As Action(Of Form)
        Return Sub(f) Find(Of Button)(f, button).PerformClick()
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

    ''' <summary>
    ''' Gives f's window the X input focus, as a window manager does when the user clicks the window:
    ''' Mono sends the keys of SendKeys to that window, and Xvfb runs no window manager.
    ''' </summary>
    Public Shared Sub FocusWindow(ByVal f As Form)
        Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim setFocus As Reflection.MethodInfo = x11.GetMethod("XSetInputFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim display As Object = x11.GetField("DisplayHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        setFocus.Invoke(Nothing, New Object() {display, f.Handle, [Enum].ToObject(setFocus.GetParameters()(2).ParameterType, 0), IntPtr.Zero})
    End Sub

    ''' <summary>
    ''' A new empty folder of the test's own, written as the program passes a MOD folder to the
    ''' tools: ending with "\".
    ''' </summary>
    Public Shared Function NewFolder() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "gleditor-test-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return dir & "\"
    End Function

    ''' <summary>
    ''' Closes the editor's window as the program closes its tab, keeping the editor.
    ''' </summary>
    Public Shared Sub CloseEditor(ByVal edt As Evvono.Interfaces.IEditor)
        Dim f As Form = CType(edt, Control).FindForm()
        edt.NotifyClosed()
        f.Controls.Remove(CType(edt, Control))
        f.Dispose()
    End Sub

    ''' <summary>
    ''' The item at path (such as "File", "New", "Dialog Resource") among items, each menu on the
    ''' way opened as a click on it opens it.
    ''' </summary>
    Public Shared Function MenuItem(ByVal items As ToolStripItemCollection, ByVal ParamArray path() As String) As ToolStripMenuItem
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

    ''' <summary>
    ''' Clicks the command at path under menu (menu itself, with no path), as the menu bar does.
    ''' </summary>
    Public Shared Sub Click(ByVal menu As Crownwood.DotNetMagic.Menus.MenuCommand, ByVal ParamArray path() As String)
        For Each text As String In path
            menu = menu.MenuCommands(text)
        Next
        GetType(Crownwood.DotNetMagic.Menus.MenuCommand).GetMethod("RaiseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(menu, New Object() {EventArgs.Empty})
        Pump()
    End Sub

    Public Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(20)
        Next
    End Sub

End Class
