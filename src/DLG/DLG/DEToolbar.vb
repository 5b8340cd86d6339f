' Builds a toolbar with one flat button per object base type, separated into groups, and uses the
' editor kind to decide which buttons are enabled. Clicking a button shows a menu with the type's
' default entry followed by its named definitions. Choosing an item creates an object of that
' kind, adds it to Tool.CurrentEditor and selects it. If a definition is registered for the new
' object's base type, that definition is then applied to the object. Setting EditorType raises
' EnabledChanged again, so button states depend on both that setting and the toolbar's own
' Enabled.
Namespace DLG
    Public Class DEToolbar
        Implements Evvono.Interfaces.ToolbarDlg

        Public Enum eEditorType
            NothingYet
            FrameEditor
            LonelyObject
        End Enum
        Private _EditorType As eEditorType

        Public Sub New()
            MyBase.New()
            InitializeComponent()

            Dim ctrls As New ArrayList, cnt As Integer = 0, s As String
            ' Enum.GetNames returns names in ascending value order, so buttons follow the enum's
            ' value order. Marker values become separators or are skipped, and Begin_EndHere ends
            ' the scan.
            For Each s In [Enum].GetNames(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes))
                Select Case CType([Enum].Parse(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes), s), Evvono.ComponentModel.BaseTypes.eBaseTypes)
                    Case Evvono.ComponentModel.BaseTypes.eBaseTypes.Invalid_Type
                    Case Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_ChildObjects, _
                      Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_EmbeddedOnlyObjects
                        ctrls.Add(New Evvono.Windows.Forms.FlatSeparator())
                    Case Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_EndHere
                        Exit For
                    Case Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_ContainerObjects
                    Case Else
                        ' cnt is the image index and goes up only for buttons, so the k-th button
                        ' uses image k and separators use no image slot.
                        ctrls.Add(New Evvono.Windows.Forms.FlatButton(CType([Enum].Parse(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes), s), Evvono.ComponentModel.BaseTypes.eBaseTypes), _
                          AddressOf Me.OnBtnClick, Me.ImgList, cnt))
                        cnt += 1
                End Select
            Next
            ' Controls are added last-created first, so the final control built here becomes the
            ' first entry in Controls.
            cnt = ctrls.Count - 1
            While cnt >= 0
                Me.Controls.Add(ctrls.Item(cnt))
                cnt -= 1
            End While
        End Sub

        'These are ugly bad-named Properties
        Public WriteOnly Property EditorType() As eEditorType
            Set(ByVal Value As eEditorType)
                Me._EditorType = Value
                ' Calls OnEnabledChanged to raise EnabledChanged and rerun _EnabledChanged with
                ' the new editor type. The Nothing argument is unused by that handler.
                Me.OnEnabledChanged(Nothing)
            End Set
        End Property

        Private Sub _EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
            Dim c As System.Windows.Forms.Control
            For Each c In Me.Controls
                If TypeOf c Is Evvono.Windows.Forms.FlatButton Then
                    ' A disabled toolbar turns every button off. When enabled, NothingYet turns
                    ' all buttons on and LonelyObject turns all off. FrameEditor allows only types
                    ' whose value is below Begin_EmbeddedOnlyObjects, meaning buttons before the
                    ' embedded-only separator.
                    If Me.Enabled Then
                        Select Case Me._EditorType
                            Case eEditorType.NothingYet
                                CType(c, Evvono.Windows.Forms.FlatButton).Enabled = True
                            Case eEditorType.LonelyObject
                                CType(c, Evvono.Windows.Forms.FlatButton).Enabled = False
                            Case eEditorType.FrameEditor
                                CType(c, Evvono.Windows.Forms.FlatButton).Enabled = _
                                  CType(c, Evvono.Windows.Forms.FlatButton).BaseType < _
                                  Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_EmbeddedOnlyObjects
                        End Select
                    Else
                        CType(c, Evvono.Windows.Forms.FlatButton).Enabled = False
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' A menu entry that also remembers the base type of the button that opened the menu. Its
        ''' Text is the name handed to Instancer.GetNew.
        ''' </summary>
        Private Class tbMenuItem
            Inherits System.Windows.Forms.MenuItem

            Private _BaseType As Evvono.ComponentModel.BaseTypes.eBaseTypes
            Public ReadOnly Property BaseType() As Evvono.ComponentModel.BaseTypes.eBaseTypes
                Get
                    Return Me._BaseType
                End Get
            End Property

            Public Sub New(ByVal Text As String, ByVal BaseType As Evvono.ComponentModel.BaseTypes.eBaseTypes, _
                    ByVal Handler As EventHandler)

                MyBase.New(Text, Handler)
                Me._BaseType = BaseType
            End Sub
        End Class

        Friend Sub MnuEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim mi As tbMenuItem = CType(sender, tbMenuItem), obj As Base.Object
            Try
                ' The item text is either the type's default string or a definition name, and
                ' Instancer.GetNew builds the object from it.
                obj = Instancer.GetNew(mi.Text)
                Tool.CurrentEditor.Add(obj)
                Evvono.Windows.Forms.ResizeHandles.SelectObject(obj, False)
                ' Relative values are recalculated after the object is added to the editor and
                ' selected, before any definition is applied.
                obj.Properties.RecalcRelativeValues()
                If Instancer.Defs.Contains(obj.Properties.BaseType) Then
                    ' InitObject may change the control's Name, so the name given on creation is
                    ' saved here and restored afterwards.
                    Dim n As String = CType(obj, Control).Name
                    Instancer.InitObject(obj, Instancer.Defs(obj.Properties.BaseType), True, False)
                    CType(obj, Control).Name = n
                End If
            Catch ex As ApplicationException
                ' Only ApplicationException is reported to the user; any other exception
                ' propagates.
                Evvono.Windows.Forms.MessageBox.Show(ex.Message, "", Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.None, Nothing, 0)
            End Try
        End Sub

        Private Sub OnBtnClick(ByVal sender As Object, ByVal e As System.EventArgs)
            ' With no current editor, a click shows nothing.
            If Not Tool.CurrentEditor Is Nothing Then
                Dim m As New ContextMenu, StdVals As ArrayList, b As Evvono.Windows.Forms.FlatButton
                b = CType(sender, Evvono.Windows.Forms.FlatButton)
                m.MenuItems.Add(New tbMenuItem(Evvono.ComponentModel.BaseTypes.DefaultTypeStr(b.BaseType), b.BaseType, AddressOf Me.MnuEventHandler))
                m.MenuItems.Add("-")

                'TypeConverter
                StdVals = Embedded.TypeConverter.GetStandardValues(b.BaseType)
                ' Standard values are sorted alphabetically and placed after the default entry and
                ' a separator. Definitions flagged DontSave are left out.
                StdVals.Sort()
                Dim s As String
                For Each s In StdVals
                    If Not Instancer.Defs(s).DontSave Then
                        m.MenuItems.Add(New tbMenuItem(s, b.BaseType, AddressOf Me.MnuEventHandler))
                    End If
                Next
                ' The menu opens just below the button's left edge.
                m.Show(b, New System.Drawing.Point(0, b.Height))
            End If
        End Sub

        'Icons
        ReadOnly Property TitlebarName() As String Implements Evvono.Interfaces.ToolbarDlg.TitlebarName
            Get
                Return "Dialogs"
            End Get
        End Property

        ReadOnly Property ToolbarIconImageIndex() As Integer Implements Evvono.Interfaces.ToolbarDlg.ToolbarIconImageIndex
            Get
                Return 0
            End Get
        End Property

        ReadOnly Property ToolbarIconImageList() As System.Windows.Forms.ImageList Implements Evvono.Interfaces.ToolbarDlg.ToolbarIconImageList
            Get
                ' Icon index 0 in this dialog's own image list.
                Return Me.imlTb
            End Get
        End Property
    End Class
End Namespace
