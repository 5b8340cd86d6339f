Imports System.Runtime.InteropServices
Imports Evvono.Win32.Hooks

Namespace Windows.Forms
Public Class TreeNode
    Inherits System.Windows.Forms.TreeNode

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub

    ''' <summary>
    ''' The same image is used for the selected and unselected states.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal ImgIndex As Integer)
        MyBase.New(text, ImgIndex, ImgIndex)
    End Sub

    Public Event MouseUp(ByVal Treeview As TreeView, ByVal Node As TreeNode, ByVal e As MouseEventArgs)
    Public Event MouseDown(ByVal Treeview As TreeView, ByVal Node As TreeNode, ByVal e As MouseEventArgs)

    Public Event Click(ByVal Treeview As TreeView, ByVal Node As TreeNode, ByVal e As EventArgs)
    Public Event KeyDown(ByVal Treeview As TreeView, ByVal Node As TreeNode, ByVal e As KeyEventArgs)
    Public Event DoubleClick(ByVal Treeview As TreeView, ByVal Node As TreeNode, ByVal e As EventArgs)

    Public Event AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)
    Public Event BeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)

    Public Sub InvokeBeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)
        ' The edit starts out cancelled. A BeforeLabelEdit or AfterLabelEdit handler must set
        ' CancelEdit to False for the label change to be kept.
        e.CancelEdit = True
        RaiseEvent BeforeLabelEdit(sender, e)
    End Sub

    Public Sub InvokeAfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)
        e.CancelEdit = True
        RaiseEvent AfterLabelEdit(sender, e)
    End Sub

    ''' <summary>
    ''' Nodes do not hook the tree themselves. The owning tree view must call these Invoke methods
    ''' for the node events to fire.
    ''' </summary>
    Public Sub InvokeDoubleClick(ByVal Treeview As TreeView, ByVal e As EventArgs)
        RaiseEvent DoubleClick(Treeview, Me, e)
    End Sub

    Public Sub InvokeKeyDown(ByVal Treeview As TreeView, ByVal e As KeyEventArgs)
        RaiseEvent KeyDown(Treeview, Me, e)
    End Sub

    Public Sub InvokeMouseUp(ByVal Treeview As TreeView, ByVal e As MouseEventArgs)
        RaiseEvent MouseUp(Treeview, Me, e)
    End Sub

    Public Sub InvokeMouseDown(ByVal Treeview As TreeView, ByVal e As MouseEventArgs)
        RaiseEvent MouseDown(Treeview, Me, e)
    End Sub

    Public Sub InvokeClick(ByVal Treeview As TreeView, ByVal e As EventArgs)
        RaiseEvent Click(Treeview, Me, e)
    End Sub

    Public Overloads Function IndexOf(ByVal Text As String) As TreeNode
        ' Only direct children are searched, and the first match is returned. The typed loop
        ' variable means every child must be this TreeNode class, or the cast throws.
        For Each node As TreeNode In Nodes
            If node.Text = Text Then
                Return node
            End If
        Next
        Return Nothing
    End Function

    Public Overloads Function Contains(ByVal Text As String) As Boolean
        Return (IndexOf(Text) IsNot Nothing)
    End Function

End Class

Public Class TrackBar
    Inherits System.Windows.Forms.TrackBar

    Public Sub New()
        ' Not selectable, so clicking the bar does not take focus.
        SetStyle(ControlStyles.Selectable, False)
    End Sub

    ''' <summary>
    ''' The base handler is not called, so MouseDown subscribers are not raised for clicks on the
    ''' bar. Worked example: Width 116 gives Length 100, and a click at X=58 gives Position 50. With
    ''' Minimum 0 and Maximum 10, Value becomes 5.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        'Remove 8 pixels of padding from either end of the bar
        Dim Length As Integer = Me.Width - 16
        'Subtract the left indent from the X position
        Dim Position As Integer = e.X - 8
        ' Clicks within 8 pixels of either end are ignored. When Width is 16 or less, Length is 0
        ' or negative, so every click exits here and the division below is never reached.
        If Position < 0 Then
            Exit Sub
        End If
        If Position >= Length Then
            Exit Sub
        End If
        'Convert the length of the Trackbar to one that reflects the range
        'Value = Position * (Range) + MinimumValue
        Value = CInt(((Position / Length) * (Maximum - Minimum)) + Minimum)
    End Sub
End Class

Public Class ToolCommand
    Inherits Crownwood.DotNetMagic.Controls.Command.ButtonCommand

    Public Event PopupStart As EventHandler

    ' EnumValue: Allows the command object to contain a value of any 
    ' arbitrary enumerator. This will make it possible to serialize the 
    ' toolbars without needing to use ints, we just use the enum type when 
    ' doing the serialization.
    Public Sub New( _
            ByVal ToolControl As Crownwood.DotNetMagic.Controls.ToolControl, _
            ByVal StatusText As String, _
            ByVal ClickHandler As EventHandler, _
            ByVal ImgList As ImageList, _
            ByVal ImageIndex As Integer, _
            Optional ByVal EnumValue As [Enum] = Nothing _
    )
        'Call the base constructor with the image list and index
        MyBase.New(ImgList.Images(ImageIndex), "", Nothing, ClickHandler)
        m_ToolControl = ToolControl
        m_StatusText = StatusText
        m_EnumValue = EnumValue
    End Sub

    Private m_StatusText As String
    Public Property StatusText() As String
        Get
            Return m_StatusText
        End Get
        Set(ByVal Value As String)
            m_StatusText = Value
        End Set
    End Property

    Private m_EnumValue As [Enum]
    Public ReadOnly Property EnumValue() As [Enum]
        Get
            Return m_EnumValue
        End Get
    End Property

    Public Overrides Function CalculateDrawSize(ByVal g As System.Drawing.Graphics, ByVal details As Crownwood.DotNetMagic.Controls.Command.ICommandDetails, ByVal topLevel As Boolean) As System.Drawing.Size
        Dim Size As System.Drawing.Size = MyBase.CalculateDrawSize(g, details, topLevel)

        ' The 10 extra pixels hold the drop-down arrow drawn by DrawButtonCommand.
        If m_PopupMenu.MenuCommands.Count > 0 Then
            Size.Width += 10
        End If
        Return Size
    End Function

    Private Sub DrawButtonCommand( _
            ByVal g As System.Drawing.Graphics, _
            ByVal style As Crownwood.DotNetMagic.Common.VisualStyle, _
            ByVal direction As Crownwood.DotNetMagic.Common.Direction, _
            ByVal drawRect As System.Drawing.Rectangle, _
            ByVal state As Crownwood.DotNetMagic.Controls.Command.State, _
            ByVal enabled As Boolean, _
            ByVal edge As Crownwood.DotNetMagic.Controls.Command.TextEdge, _
            ByVal _font As System.Drawing.Font, _
            ByVal textColor As System.Drawing.Color, _
            ByVal baseColor As System.Drawing.Color, _
            ByVal text As String, _
            ByVal image As Crownwood.DotNetMagic.Controls.Command.CommandImage, _
            ByVal trackBase As System.Drawing.Color, _
            ByVal trackLight As System.Drawing.Color, _
            ByVal trackLightLight As System.Drawing.Color, _
            ByVal trackBorder As System.Drawing.Color, _
            ByVal buttonStyle As Crownwood.DotNetMagic.Controls.Command.ButtonStyle, _
            ByVal pushed As Boolean _
    )
        ' Worked example: a drawRect at X 0 and width 40 gives Rect1 width 30. Rect2 then starts
        ' at X 29 with width 11, ending at 40, and shares one border pixel with Rect1.
        Dim Rect1 As New Rectangle(drawRect.Location, drawRect.Size)
        Rect1.Width -= 10

        Dim Rect2 As New Rectangle(drawRect.Location, drawRect.Size)
        'Move it rightwards so it sits next to Rect1
        Rect2.X += Rect1.Width - 1
        'Give it a width of 11 so it draws the border between itself and Rect1
        'and also the right border
        Rect2.Width = 11

        'Create an arrow image
        Dim ArrowImage As New Crownwood.DotNetMagic.Controls.Command.CommandImage(Evvono.Drawing.InlineBitmaps.InlineBitmap(Evvono.Drawing.InlineBitmaps.Bitmaps.DropDownArrow))

        'Back
        Crownwood.DotNetMagic.Controls.Command.CommandDraw.DrawButtonCommandBack( _
            g, _
            style, _
            direction, _
            drawRect, _
            state, _
            baseColor, _
            trackBase, _
            trackLight, _
            trackLightLight, _
            trackBorder, _
            buttonStyle, _
            pushed)

        'Text and tool image
        Crownwood.DotNetMagic.Controls.Command.CommandDraw.DrawButtonCommandInside( _
            g, _
            style, _
            direction, _
            Rect1, _
            state, _
            enabled, _
            edge, _
            _font, _
            textColor, _
            baseColor, _
            text, _
            image)

        'Outline
        Crownwood.DotNetMagic.Controls.Command.CommandDraw.DrawButtonCommandOutline( _
            g, _
            style, _
            direction, _
            Rect1, _
            state, _
            baseColor, _
            trackBase, _
            trackLight, _
            trackLightLight, _
            trackBorder, _
            buttonStyle, _
            pushed)

        'The arrow is always visible - even when hot-tracked
        If state = Crownwood.DotNetMagic.Controls.Command.State.HotTrack Then
            state = Crownwood.DotNetMagic.Controls.Command.State.Pressed
        End If

        'Text and tool image
        Crownwood.DotNetMagic.Controls.Command.CommandDraw.DrawButtonCommandInside( _
            g, _
            style, _
            direction, _
            Rect2, _
            state, _
            enabled, _
            edge, _
            _font, _
            textColor, _
            baseColor, _
            text, _
            ArrowImage)

        'Outline
        Crownwood.DotNetMagic.Controls.Command.CommandDraw.DrawButtonCommandOutline( _
            g, _
            style, _
            direction, _
            Rect2, _
            state, _
            baseColor, _
            trackBase, _
            trackLight, _
            trackLightLight, _
            trackBorder, _
            buttonStyle, _
            pushed)
    End Sub

    Public Overrides Sub Draw( _
            ByVal g As System.Drawing.Graphics, _
            ByVal details As Crownwood.DotNetMagic.Controls.Command.ICommandDetails, _
            ByVal drawRect As System.Drawing.Rectangle, _
            ByVal state As Crownwood.DotNetMagic.Controls.Command.State, _
            ByVal topLevel As Boolean _
    )
        If m_PopupMenu.MenuCommands.Count = 0 Then
            MyBase.Draw(g, details, drawRect, state, topLevel)
        Else
            DrawButtonCommand( _
                    g, _
                    details.Style, _
                    details.Direction, _
                    drawRect, _
                    state, _
                    Enabled, _
                    details.TextEdge, _
                    details.Font, _
                    details.TextColor, _
                    details.BaseColor, _
                    Text, _
                    CommandImage, _
                    details.TrackBaseColor, _
                    details.TrackLightColor, _
                    details.TrackLightLightColor, _
                    details.TrackDarkColor, _
                    ButtonStyle, _
                    Pushed)
        End If
    End Sub

    Public Overrides Sub Pressed()
        ' Without popup items this behaves as a normal button. With items, the base Pressed is not
        ' called and the menu opens instead.
        If m_PopupMenu.MenuCommands.Count = 0 Then
            MyBase.Pressed()
            Exit Sub
        End If
        ' The button rectangle is looked up from the current mouse position, so the menu drops
        ' down below the left edge of the button that was clicked.
        Dim Rct As System.Drawing.Rectangle = _
            m_ToolControl.CommandStateFromPoint(m_ToolControl.PointToClient(System.Windows.Forms.Control.MousePosition)).DrawRect
        ' PopupStart fires before the menu is shown, so handlers can adjust MenuCommands. The menu
        ' must already hold at least one item, or the plain button path above is taken instead.
        RaiseEvent PopupStart(Me, System.EventArgs.Empty)
        m_PopupMenu.TrackPopup(m_ToolControl.PointToScreen(New System.Drawing.Point(Rct.Left, Rct.Bottom)))
    End Sub

    ''' <summary>
    ''' The menu is created with the object, so MenuCommands is never Nothing.
    ''' </summary>
    Private WithEvents m_PopupMenu As New Crownwood.DotNetMagic.Menus.PopupMenu()
    Private m_ToolControl As Crownwood.DotNetMagic.Controls.ToolControl

    Public ReadOnly Property MenuCommands() As Crownwood.DotNetMagic.Menus.MenuCommandCollection
        Get
            Return m_PopupMenu.MenuCommands
        End Get
    End Property

    Protected Overrides Sub OnHotTrackBegin()
        StatusBarTracker.SetStatus(Me.StatusText)
    End Sub

    Protected Overrides Sub OnHotTrackEnd()
        StatusBarTracker.ResetStatus()
    End Sub

    Private Sub m_PopupMenu_Deselected(ByVal item As Crownwood.DotNetMagic.Menus.MenuCommand) Handles m_PopupMenu.Deselected
    End Sub

End Class

Public Class TextBox
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' The base runs first, then all text is selected so typing replaces it.
        MyBase.OnGotFocus(e)
        Me.SelectAll()
    End Sub

    ''' <summary>
    ''' The base handler is not called, so DoubleClick subscribers are not raised.
    ''' </summary>
    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        Me.SelectAll()
    End Sub
End Class

Public Class NumericTextBox
    Inherits TextBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function ProcessKeyMessage(ByRef m As System.Windows.Forms.Message) As Boolean
        Dim KeyCode As Integer = m.WParam.ToInt32()
        'Only accept numeric input or backspace
        If (KeyCode < 0 Or KeyCode > 46) And (KeyCode < 48 Or KeyCode > 57) Then
            Return True
        End If
        Return MyBase.ProcessKeyMessage(m)
    End Function

End Class

Public Class HexTextBox
    Inherits TextBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function ProcessKeyMessage(ByRef m As System.Windows.Forms.Message) As Boolean
        Dim KeyCode As Integer = m.WParam.ToInt32()
        'Only accept hexadecimal input or backspace
        If (KeyCode >= 0 And KeyCode <= 46) Or _
           (KeyCode >= 48 And KeyCode <= 57) Or _
           (KeyCode >= 65 And KeyCode <= 70) Or _
           (KeyCode >= 97 And KeyCode <= 102) Then
            Return MyBase.ProcessKeyMessage(m)
        End If
        ' Any other typed character is dropped; the key-down goes on, so Ctrl+V and the like work.
        Return m.Msg <> Win32.Msg.WM_KEYDOWN
    End Function

End Class

''' <summary>
''' All members are Shared, so every menu and toolbar item writes to the one status bar assigned
''' here.
''' </summary>
Public Class StatusBarTracker
    'Keeps track of which commandbarbuton is on and when to display the status

    Private Shared WithEvents StatusTimer As New Timer()
    Private Shared m_StatusBar As StatusBar

    Public Shared Property StatusBar() As StatusBar
        Get
            Return m_StatusBar
        End Get
        Set(ByVal Value As StatusBar)
            m_StatusBar = Value
        End Set
    End Property

    Public Shared Sub SetStatus(ByVal Text As String)
        ' Stopping a pending restore lets the pointer move between items within 500 ms without the
        ' panels flashing back.
        StatusTimer.Stop()
        If m_StatusBar IsNot Nothing Then
            m_StatusBar.ShowPanels = False
            m_StatusBar.Text = Text
        End If
    End Sub

    Public Shared Sub ResetStatus()
        If m_StatusBar IsNot Nothing Then
            ' The panels come back only after 500 ms with no new status. Without a status bar,
            ' nothing is scheduled.
            StatusTimer.Interval = 500
            StatusTimer.Start()
        End If
    End Sub

    Private Shared Sub StatusTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusTimer.Tick
        StatusTimer.Stop()
        m_StatusBar.ShowPanels = True
    End Sub

End Class

'''<summary>
'''MessageBox class to intercept and replace the standard icon when calling MessageBox.Show. Also gives the ability
'''to control the labels on the Yes/No/Cancel buttons.
'''</summary>
Partial Public Class MessageBox

    Protected WithEvents m_cbt As CbtHook
    Protected m_handle As IntPtr = IntPtr.Zero
    Protected Declare Function ExtractIcon Lib "shell32.dll" ( _
      hInst As IntPtr, _
      lpszExeFileName As String, _
      nIconIndex As Integer) As IntPtr
    Protected m_alreadySetup As Boolean = False

    Private m_iconFile As String = ""
    Private Const MB_HELP As Integer = &H4000
    Private m_iconIndex As Integer = 0
    Private m_IsYesAllNoCancel As Boolean

    ''' <summary>
    ''' Instances are made only through Show, so each call gets its own hook and state.
    ''' </summary>
    Private Sub New()
        m_cbt = New CbtHook
    End Sub

    '''<summary>
    '''Displays a MessageBox with no title and OK button.
    '''</summary>
    '''<param name="text">The messagebox text.</param>
    Public Overloads Shared Function Show(ByVal text As String, _
                                          Optional ByVal title As String = "", _
                                          Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                          Optional ByVal icon As MessageBoxIcon = Nothing, _
                                          Optional ByVal IconFile As String = Nothing, _
                                          Optional ByVal IconIndex As Integer = 0 _
                                          ) As DialogResult
        Dim msgbox As New MessageBox()
        ' With no IconFile, the icon comes from res.dll next to the executable. The standard icon
        ' is switched off so only the replacement shows. A supplied IconFile keeps the caller's
        ' icon value and index unchanged.
        If IconFile Is Nothing Then
            msgbox.m_iconFile = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "res.dll")
            ' Here we map standard icon indexes to the RES.DLL File... these are obviously very
            ' dependant on the DLL file and are probably better being set somewhere else... 
            Select Case icon
                ' The default icon argument (Nothing) is None, so it gets index 2. Icon values not
                ' listed here leave the index at 0.
                Case MessageBoxIcon.None
                    msgbox.m_iconIndex = 2
                Case MessageBoxIcon.Error, MessageBoxIcon.Hand, MessageBoxIcon.Stop
                    msgbox.m_iconIndex = 3
                Case MessageBoxIcon.Information, MessageBoxIcon.Asterisk
                    msgbox.m_iconIndex = 4
                Case MessageBoxIcon.Question
                    msgbox.m_iconIndex = 5
                Case MessageBoxIcon.Exclamation, MessageBoxIcon.Warning
                    msgbox.m_iconIndex = 6
            End Select
            ' Disable the in-built icons
            icon = MessageBoxIcon.None
        Else
            msgbox.m_iconFile = IconFile
            msgbox.m_iconIndex = IconIndex
        End If

        Return msgbox.ShowInternal(text, title, buttons, icon)
    End Function

    Private Sub WndCreated(ByVal sender As Object, ByVal e As CbtEventArgs) Handles m_cbt.WindowCreated
        If e.IsDialogWindow Then
            m_alreadySetup = False
            Console.WriteLine("MessageBox created")
            ' Each dialog window created while the hook is alive replaces the stored handle. The
            ' most recently created dialog is therefore the one that gets configured.
            m_handle = e.Handle
        End If
    End Sub

    Private Sub WndDestroyed(ByVal sender As Object, ByVal e As CbtEventArgs) Handles m_cbt.WindowDestroyed
        ' The handle is cleared only when the recorded dialog itself is destroyed. Other windows
        ' closing leave it alone.
        If e.Handle.Equals(m_handle) Then
            m_alreadySetup = False
            m_handle = IntPtr.Zero
        End If
    End Sub

    Private Sub WndActivated(ByVal sender As Object, ByVal e As CbtEventArgs) Handles m_cbt.WindowActivated
        ' Only the dialog recorded by WndCreated is configured. Activation of any other window
        ' seen by the hook is ignored.
        If Not m_handle.Equals(e.Handle) Then Exit Sub
        ' Activation can happen many times for one dialog. This flag makes the icon and label
        ' replacement run only once per dialog, because the original label no longer exists after
        ' the first pass.
        If m_alreadySetup Then
            Console.WriteLine("(Already configured. Not the first time it is activated!)")
            Exit Sub
        End If

        m_alreadySetup = True
        Console.WriteLine("MessageBox activated")
        ' Passing an empty IconFile skips icon replacement entirely.
        If m_iconFile.Length > 0 Then
            ' This is the assumed ID of the icon. This should work for all standard icons
            ' unless they've been messed about with in a resource editor or VB has decided
            ' to change the ID
            ' &H170 = STM_SETICON
            Win32.API.User.SendMessage(Win32.API.User.GetDlgItem(m_handle, 20), &H170, _
                  ExtractIcon(System.IntPtr.Zero, m_iconFile, m_iconIndex), System.IntPtr.Zero)
        End If
        ' Now find the text already in the dialog and make it selectable. This can be done by killing the
        ' built-in text label (identified by GetDlgItem(handle, &HFFFF)) and create a new EDIT box with the correct
        ' text meta-properties...
        Dim hwndText As IntPtr = Win32.API.User.GetDlgItem(m_handle, &HFFFF)
        ' The text and the rectangle are read from the label before it is destroyed further down.
        ' The font is also read before that, because all three are lost once the label is gone.
        Dim strText As String = Win32.API.User.GetWindowText(hwndText)
        ' Get the rectangle and convert it to screen coordinates so we can replicate it. We cannot directly
        ' reusing the edit box in-situ because the edit-box only works if you give it an actual message for
        ' it to display.
        Dim rect As Win32.API.User.Rect = New Win32.API.User.Rect
        Win32.API.User.GetWindowRect(hwndText, rect)
        Dim topLeft As Win32.API.User.PointAPI = New Win32.API.User.PointAPI
        topLeft.x = rect.left
        topLeft.y = rect.top
        ' Only the top-left corner needs converting. Width and height are the same in screen and
        ' client coordinates, so they are taken straight from rect.
        Win32.API.User.ScreenToClient(m_handle, topLeft)
        ' &H50000804 = WS_CHILD Or WS_VISIBLE Or ES_READONLY Or ES_MULTILINE
        Dim hwndNewText As IntPtr = Win32.API.User.CreateWindowEx(0, "edit", "", &H50000804, _
                                               topLeft.x, topLeft.y, _
                                               rect.right - rect.left, rect.bottom - rect.top, _
                                               m_handle, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero)
        ' Read the font of the old text control (&H31 = WM_GETFONT)
        Dim hFont As IntPtr = Win32.API.User.SendMessage(hwndText, &H31, IntPtr.Zero, IntPtr.Zero)
        ' Transfer the font over to the new text control (&H30 = WM_SETFONT)
        Win32.API.User.SendMessage(hwndNewText, &H30, hFont, New IntPtr(1))
        ' Transfer the text over
        Win32.API.User.SetWindowText(hwndNewText, strText)
        ' Kill the old control
        Win32.API.User.DestroyWindow(hwndText)
        If (m_IsYesAllNoCancel) Then
            ' Change labels on yes, no, cancel respectively
            Win32.API.User.SetWindowText(Win32.API.User.GetDlgItem(m_handle, 7), "Yes to All")
            Win32.API.User.SetWindowText(Win32.API.User.GetDlgItem(m_handle, 2), DialogResult.No.ToString())
            Win32.API.User.SetWindowText(Win32.API.User.GetDlgItem(m_handle, 9), DialogResult.Cancel.ToString())
            ' Remap IDs to new controls (see MessageBoxButtons enumeration)
            Win32.API.User.SetWindowLong(Win32.API.User.GetDlgItem(m_handle, 7), Win32.API.User.GWL.ID, 1)
            Win32.API.User.SetWindowLong(Win32.API.User.GetDlgItem(m_handle, 2), Win32.API.User.GWL.ID, 7)
            Win32.API.User.SetWindowLong(Win32.API.User.GetDlgItem(m_handle, 9), Win32.API.User.GWL.ID, 2)
        End If

    End Sub

End Class

Public Class MenuControl
    Inherits Crownwood.DotNetMagic.Menus.MenuControl

    Public Sub New()
    End Sub

    ' NOTE: I really don't like the fact that we're overriding, both here and in menucommand
    Public Overrides Sub OnSelected(ByVal mc As Crownwood.DotNetMagic.Menus.MenuCommand)
        MyBase.OnSelected(mc)
        ' Commands from this namespace show their StatusText. Any other menu command falls back to
        ' its menu text.
        Dim tMenuCommand As Evvono.Windows.Forms.MenuCommand = TryCast(mc, Evvono.Windows.Forms.MenuCommand)
        If tMenuCommand IsNot Nothing Then
            StatusBarTracker.SetStatus(tMenuCommand.StatusText)
        Else
            StatusBarTracker.SetStatus(mc.Text)
        End If
    End Sub

    Public Overrides Sub OnDeselected(ByVal mc As Crownwood.DotNetMagic.Menus.MenuCommand)
        MyBase.OnDeselected(mc)
        ' The status is restored after the tracker's delay, not at once.
        StatusBarTracker.ResetStatus()
    End Sub

End Class

Public Class MenuCommand
    Inherits Crownwood.DotNetMagic.Menus.MenuCommand

    '''<summary>
    '''Summary constructor
    '''</summary>
    Public Sub New( _
        ByVal Text As String, _
        ByVal StatusText As String, _
        Optional ByVal Shortcut As System.Windows.Forms.Shortcut = System.Windows.Forms.Shortcut.None, _
        Optional ByVal ClickHandler As EventHandler = Nothing, _
        Optional ByVal ImgList As ImageList = Nothing, _
        Optional ByVal ImageIndex As Integer = 0, _
        Optional ByVal EnumValue As [Enum] = Nothing _
    )
        'Call base constructor
        MyBase.New(Text, ImgList, ImageIndex, Shortcut, ClickHandler)

        Me.m_StatusText = StatusText
        Me.m_EnumValue = EnumValue
    End Sub

    '''<summary>
    '''Summary constructor
    '''</summary>
    Public Sub New( _
        ByVal Text As String _
    )
        'Call base constructor
        MyBase.New(Text)
        ' Commands built from text alone show an empty status hint.
        Me.m_StatusText = ""
    End Sub

    ''' <summary>
    ''' Suited to toolbars, tabbuttons etc
    ''' Doesn't need a text property or shortcut
    ''' </summary>
    ''' <param name="StatusText"></param>
    ''' <param name="ClickHandler"></param>
    ''' <param name="ImgList"></param>
    ''' <param name="ImageIndex"></param>
    ''' <param name="EnumValue"></param>
    Public Sub New( _
        ByVal StatusText As String, _
            ByVal ClickHandler As EventHandler, _
            ByVal ImgList As ImageList, _
            ByVal ImageIndex As Integer, _
            Optional ByVal EnumValue As [Enum] = Nothing _
)
        'Call base constructor
        MyBase.New("", ImgList, ImageIndex, ClickHandler)

        Me.m_StatusText = StatusText
        Me.m_EnumValue = EnumValue
    End Sub

    Private m_StatusText As String
    Public Property StatusText() As String
        Get
            Return m_StatusText
        End Get
        Set(ByVal Value As String)
            m_StatusText = Value
        End Set
    End Property

    Private m_EnumValue As [Enum]
    Public ReadOnly Property EnumValue() As [Enum]
        Get
            Return m_EnumValue
        End Get
    End Property

End Class

End Namespace
