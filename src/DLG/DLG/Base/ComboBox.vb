' Builds a combo control for the design surface out of a Panel that hosts two inner DLG controls,
' an EditBox on the left and a drop Button on the right. The nested ClassProperties creates both
' parts. Its protected EditBox and DropButton setters are the one place that detaches the old
' part, marks the new one read-only, lays it out and adds it to the panel. Edit_Type and
' Button_Type build replacement parts from Defs and route them through those setters. The combo's
' Text lives only in the inner edit box, and a mouse press is passed to the designer as
' DesignMouseDown while click handling is suppressed.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Imports Evvono.Drawing
Imports DLG.Instancer
Imports Evvono.ComponentModel.DisplayNameAttribute
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports Evvono.ComponentModel.BaseTypes

Namespace DLG.Base

''
' Implements the Combo List DLG Control
'
' @see Object.Base
Public Class ComboBox : Inherits Windows.Forms.Panel : Implements DLG.Base.Object

#Region "Main"

    ''' <summary>
    ''' BaseType is handed to ClassProperties, which also builds the inner parts; they are laid out
    ''' against the panel size at that moment, and their anchors keep them aligned through the
    ''' Height of 16 set below and any later resize.
    ''' </summary>
    Public Sub New(ByVal BaseType As String)

        ' Double buffering, painting only in WM_PAINT and redrawing on resize keep the panel from
        ' flickering as it is resized on the design surface.
        Me.SetStyle(Windows.Forms.ControlStyles.DoubleBuffer, True)
        Me.SetStyle(Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.ResizeRedraw, True)
        _Properties = New ClassProperties(Me, BaseType)

        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Height = 16
    End Sub

#Region "ClassProperties"

    ''' <summary>
    ''' Design-time property set for the combo; it owns the inner edit box and drop button and is
    ''' reached through the control's Properties.
    ''' </summary>
    Public Class ClassProperties : Inherits [Object].IClassProperties

#Region "Main"

        ''' <summary>
        ''' Both parts start with the plain Button and EditBox base type names and are initialised
        ''' from their entries in Defs. Field initialisers have already run after MyBase.New, so
        ''' Button_Width is 16 when the setters lay the parts out.
        ''' </summary>
        Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
            Me.DropButton = New Button(BaseType2String(eBaseTypes.Button))
            Instancer.InitObject(_DropButton, Defs(DefaultTypeStr(eBaseTypes.Button)), False, False)
            Me.EditBox = New EditBox(BaseType2String(eBaseTypes.EditBox))
            Instancer.InitObject(_EditBox, Defs(DefaultTypeStr(eBaseTypes.EditBox)), False, False)
            ' Assigning Nothing goes through the List_Type setter, which substitutes a default
            ' ListBox wrapper, so the field holds a wrapper from construction on.
            Me.List_Type = Nothing
        End Sub

#End Region

#Region "Protected Properties"

        Protected Property DropButton() As Button
            Get
                Return _DropButton
            End Get
            Set(ByVal Value As Button)
                ' Removing the previous button first keeps one drop button in the panel when the
                ' type is swapped. The new one is read-only, anchored to the right edge and full
                ' height; in a 100-pixel-wide panel with Button_Width 16 it sits at Left 100-16-1
                ' = 83. Position is computed only here, so a later Button_Width change shows on
                ' the next assignment.
                Me.BaseControl.Controls.Remove(_DropButton)
                _DropButton = Value
                _DropButton.Properties._ReadOnly = True
                _DropButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
                _DropButton.Width = Button_Width
                _DropButton.Left = Me.BaseControl.Width - Button_Width - 1
                _DropButton.Top = 0
                _DropButton.Height = Me.BaseControl.Height
                Me.BaseControl.Controls.Add(_DropButton)
            End Set
        End Property

        Protected Property EditBox() As EditBox
            Get
                Return _EditBox
            End Get
            Set(ByVal Value As EditBox)
                ' Same swap pattern as DropButton: the edit box takes the width left of the
                ' button, e.g. 100-16 = 84 pixels from Left 0, and stretches with the panel
                ' through all four anchors.
                Me.BaseControl.Controls.Remove(_EditBox)
                _EditBox = Value
                _EditBox.Properties._ReadOnly = True
                _EditBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
                _EditBox.Width = Me.BaseControl.Width - Button_Width
                _EditBox.Left = 0
                _EditBox.Top = 0
                _EditBox.Height = Me.BaseControl.Height
                Me.BaseControl.Controls.Add(_EditBox)
            End Set
        End Property

#End Region

#Region "Properties"

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.apData), Evvono.ComponentModel.BaseObjectWanted(eBaseTypes.ListBox), Evvono.ComponentModel.DisplayName("List Type")> _
        Public Property List_Type() As Embedded.ListBox
            Get
                Return _List_Type
            End Get
            Set(ByVal Value As Embedded.ListBox)
                ' Nothing is replaced by a ListBox wrapper built from the default ListBox type
                ' name, so readers of this property get a wrapper rather than Nothing.
                If Value Is Nothing Then Value = New Embedded.ListBox(DefaultTypeStr(eBaseTypes.ListBox))
                _List_Type = Value
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.apData), Evvono.ComponentModel.BaseObjectWanted(eBaseTypes.EditBox), Evvono.ComponentModel.DisplayName("Edit Type")> _
        Public Property Edit_Type() As Embedded.EditBox
            Get
                ' Reports the current inner box's type: its own BaseType name when Defs has an
                ' entry for it, otherwise the default type name of the base type it maps to. With
                ' no BaseType the getter returns Nothing.
                If EditBox.Properties.BaseType IsNot Nothing Then
                    If Defs.Contains(EditBox.Properties.BaseType) Then
                        Return New Embedded.EditBox(EditBox.Properties.BaseType)
                    Else
                        Return New Embedded.EditBox(DefaultTypeStr(String2BaseType(EditBox.Properties.BaseType)))
                    End If
                End If
            End Get
            Set(ByVal Value As Embedded.EditBox)
                ' Nothing selects the plain EditBox base type; otherwise the chosen wrapper's
                ' ToString names the type. The new box is set up from Defs and then assigned
                ' through the EditBox setter, which positions it; a type GetNew can't make leaves
                ' the current box.
                Dim NewType As String
                If Value Is Nothing Then
                    NewType = BaseType2String(eBaseTypes.EditBox)
                Else
                    NewType = Value.ToString
                End If
                Dim NewEditBox As EditBox = GetNew(NewType)
                If NewEditBox IsNot Nothing Then
                    InitObject(NewEditBox, Defs(NewType), False, False)
                    NewEditBox.Visible = True
                    EditBox = NewEditBox
                End If
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.apData), Evvono.ComponentModel.BaseObjectWanted(eBaseTypes.Button), Evvono.ComponentModel.DisplayName("Button Type")> _
        Public Property Button_Type() As Embedded.Button
            Get
                ' Mirrors Edit_Type, reporting the drop button's type instead.
                If DropButton.Properties.BaseType IsNot Nothing Then
                    If Defs.Contains(DropButton.Properties.BaseType) Then
                        Return New Embedded.Button(DropButton.Properties.BaseType)
                    Else
                        Return New Embedded.Button(DefaultTypeStr(String2BaseType(DropButton.Properties.BaseType)))
                    End If
                End If
            End Get
            Set(ByVal Value As Embedded.Button)
                ' Same as Edit_Type: Nothing selects the plain Button base type. The new button is
                ' set up from Defs and placed by the DropButton setter, or the current one stays.
                Dim NewType As String
                If Value Is Nothing Then
                    NewType = BaseType2String(eBaseTypes.Button)
                Else
                    NewType = Value.ToString
                End If
                Dim NewDropButton As Button = GetNew(NewType)
                If NewDropButton IsNot Nothing Then
                    InitObject(NewDropButton, Defs(NewType), False, False)
                    NewDropButton.Visible = True
                    DropButton = NewDropButton
                End If
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Additional), Evvono.ComponentModel.DisplayName("Button Width")> _
        Public Property Button_Width() As Int32
            Get
                Return _Button_Width
            End Get
            Set(ByVal Value As Int32)
                ' Zero or negative widths are rejected with ArgumentException; the value sets the
                ' button width and is also subtracted from the edit box width.
                If Value < 1 Then Throw New ArgumentException("Button Width must be larger than 0")
                _Button_Width = Value
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Additional), Evvono.ComponentModel.DisplayName("Drop Size")> _
        Public Property Drop_Size() As Int32
            Get
                Return _Drop_Size
            End Get
            Set(ByVal Value As Int32)
                _Drop_Size = Value
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), Evvono.ComponentModel.DisplayName("Text")> _
        Public Property Text() As String
            Get
                ' The combo keeps no text of its own; it reads and writes the inner edit box's
                ' Text.
                Return _EditBox.Text
            End Get
            Set(ByVal Value As String)
                _EditBox.Text = Value
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), Evvono.ComponentModel.DisplayName("Locked")> _
        Public Property Locked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal Value As Boolean)
                _Locked = Value
            End Set
        End Property
#End Region

        Private _List_Type As DLG.Embedded.ListBox
        ''' <summary>
        ''' Initialised before the constructor body runs, so the parts are first laid out with this
        ''' width.
        ''' </summary>
        Private _Button_Width As Int32 = 16
        Private _Drop_Size As Int32 = 100
        Private _DropButton As Button
        Private _EditBox As EditBox

        Private _Locked As Boolean
    End Class

#End Region

#End Region

#Region "IDesignable"

    ''' <summary>
    ''' Kept as the concrete ClassProperties type; Properties exposes it through the shared base
    ''' type.
    ''' </summary>
    Private _Properties As ClassProperties

    Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
        Get
            Return _Properties
        End Get
    End Property

    Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
        Get
            Return False
        End Get
    End Property

    Public Event DesignMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements [Object].DesignMouseDown

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Base handling runs first, then the designer is told through DesignMouseDown with this
        ' combo as sender.
        RaiseEvent DesignMouseDown(Me, e)
    End Sub

    ''' <summary>
    ''' Because the base is not called, the panel's MouseUp event is not raised either.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' Does Nothing, overrides possibility for generating a Click event
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Will not generate a Click event
    End Sub

    Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        ' We want this control NOT to notify Mouse_Up appropriately,
        ' we want it to do nothing!
    End Sub

#End Region

End Class

End Namespace
