' Defines three controls that each pair a Windows Forms control with a nested ClassProperties
' object holding its editable settings: a vertical scrollbar, a two-state toggle button and a tab
' page. Each constructor creates its ClassProperties, passing itself and a base-type string, and
' keeps it in a properties field that the rest of the framework reads. The tab page is not placed
' or styled by its own properties. It fills its container and hides its layout, picture and color
' settings from the property grid, leaving them out of saving. It takes both its paint color and
' its mouse-down handling from the Tabbed control two parents up.
Option Explicit On 
Option Strict On


Imports Evvono.Drawing.UIColor
Imports Evvono.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Evvono
Imports Evvono.ComponentModel

Namespace DLG.Base
    ''' <summary>
    ''' Vertical variant of the ScrollBar control with a starting size of 17 wide by 100 tall;
    ''' everything else comes from the base class.
    ''' </summary>
    Public Class VScrollbar
        Inherits ScrollBar
        Public Sub New(ByVal BaseType As String)
            MyBase.New()
            _Properties = New ClassProperties(Me, BaseType)
            Size = New Size(17, 100)
        End Sub
        Public Class ClassProperties
            Inherits ScrollBar.IClassProperties
            Friend Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
            End Sub
            ''' <summary>
            ''' Overriding with a constant makes this property object report Vertical whatever the
            ''' base class would otherwise report.
            ''' </summary>
            Public Overrides ReadOnly Property Orientation() As ScrollbarOrientation
                Get
                    Return ScrollbarOrientation.Vertical
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Button variant whose pressed state lives in the base button's Checked flag rather than in a
    ''' field of its own.
    ''' </summary>
    Public Class Toggle
        Inherits ButtonBase

        Public Sub New(ByVal BaseType As String)
            MyBase.New()
            _Properties = New ClassProperties(Me, BaseType)
        End Sub
        Public Class ClassProperties
            Inherits ButtonBase.IClassProperties
            ''' <summary>
            ''' Group number that is only stored and returned here; nothing in this class acts on
            ''' it.
            ''' </summary>
            Private _ToggleGroup As Integer
            Private _ToggledState As Boolean


            Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.new(BaseObject, BaseType)
            End Sub
            Public Property ToggleGroup() As Integer
                Get
                    Return _ToggleGroup
                End Get
                Set(ByVal Value As Integer)
                    _ToggleGroup = Value
                End Set
            End Property
            ''' <summary>
            ''' Reads and writes the Checked flag of the owning control, so the grid value and the
            ''' control's own state cannot drift apart; the cast requires BaseObject to be a
            ''' ButtonBase.
            ''' </summary>
            Public Property ToggledState() As Boolean
                Get
                    Return CType(BaseObject, ButtonBase).Checked
                End Get
                Set(ByVal Value As Boolean)
                    CType(BaseObject, ButtonBase).Checked = Value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Both notifications are overridden with empty bodies and no MyBase call, so the base
        ''' ButtonBase handling of mouse down and up does not run for a toggle.
        ''' </summary>
        Protected Overrides Sub NotifyMouseDown()
        End Sub
        Protected Overrides Sub NotifyMouseUp()
        End Sub
    End Class

    ''' <summary>
    ''' One page of a Tabbed control. It must sit inside a container whose own parent is the Tabbed,
    ''' because both mouse handling and painting cast Parent.Parent to Tabbed.
    ''' </summary>
    Public Class TabPage
        Inherits System.Windows.Forms.Control
        Implements [Object]

        Public Class InheritedProperties
            Inherits [Object].IInheritedProperties
            Public Sub New(ByVal BaseProperties As [Object].IClassProperties)
                MyBase.New(BaseProperties)
            End Sub

        End Class
        ''' <summary>
        ''' Most inherited layout and appearance settings are overridden with Browsable(False) and
        ''' DontSave, so they neither show in the property grid nor are written out.
        ''' </summary>
        Public Class ClassProperties
            Inherits PicturedControl.IClassProperties

            Private _Index As Integer
            Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
                _InheritedProperties = New InheritedProperties(Me)
            End Sub
            ''' <summary>
            ''' Pages cannot be dragged or resized one by one; the constructor docks them to fill
            ''' their container.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides ReadOnly Property Moveable() As Boolean
                Get
                    Return False
                End Get
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides ReadOnly Property Sizeable() As Boolean
                Get
                    Return False
                End Get
            End Property
            ''' <summary>
            ''' Setting the index also renames the control, e.g. Index 3 gives the name Tab3, so
            ''' page names follow position; giving two pages one index gives both the same name.
            ''' </summary>
            <System.ComponentModel.Browsable(False)> _
            Public Property Index() As Integer
                Get
                    Return _Index
                End Get
                Set(ByVal Value As Integer)
                    _Index = Value
                    BaseControl.Name = "Tab" & Value.ToString
                End Set
            End Property

            ''' <summary>
            ''' These layout overrides have empty bodies: the setter discards the value and the
            ''' getter, having no Return, yields the type's default (Nothing for strings, zero for
            ''' enums), since docking decides the page's bounds.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property LocationLeft() As String
                Get
                End Get
                Set(ByVal Value As String)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property LocationTop() As String
                Get
                End Get
                Set(ByVal Value As String)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property SizeWidth() As String
                Get
                End Get
                Set(ByVal Value As String)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property SizeHeight() As String
                Get
                End Get
                Set(ByVal Value As String)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Anchor() As AnchorStyles
                Get
                End Get
                Set(ByVal Value As AnchorStyles)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Relativity() As RelativeDimensions
                Get
                End Get
                Set(ByVal Value As RelativeDimensions)
                End Set
            End Property
            ''' <summary>
            ''' Pictures are ignored the same way: assignments are dropped and reads give 0.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Picture_Normal() As Integer
                Get
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Picture_Disabled() As Integer
                Get
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Picture_AlphaMap() As Integer
                Get
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property

            ''' <summary>
            ''' Unlike the layout ones, the colors still pass through to the base but are hidden and
            ''' not saved; painting uses the Tabbed control's Color_Normal instead.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Color_Normal() As Evvono.Drawing.UIColor
                Get
                    Return MyBase.Color_Normal
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    MyBase.Color_Normal = Value
                End Set
            End Property
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Color_Disabled() As Evvono.Drawing.UIColor
                Get
                    Return MyBase.Color_Disabled
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    MyBase.Color_Disabled = Value
                End Set
            End Property
            ''' <summary>
            ''' Alpha follows the layout pattern and always reads 0.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Alpha() As Byte
                Get
                End Get
                Set(ByVal Value As Byte)
                End Set
            End Property
            ''' <summary>
            ''' Each read returns a new default BorderEdges and writes are dropped, so a page never
            ''' carries borders of its own.
            ''' </summary>
            <System.ComponentModel.Browsable(False), DontSave()> _
            Public Overrides Property Borders() As Evvono.Windows.Forms.BorderEdges
                Get
                    Return New BorderEdges
                End Get
                Set(ByVal Value As Evvono.Windows.Forms.BorderEdges)
                End Set
            End Property

        End Class


#Region "Design-Time Stuff"
#Region "Class Attributes"
        Private _properties As ClassProperties
        ''' <summary>
        ''' Declared to meet the interface; mouse-down is routed to the Tabbed control's properties
        ''' rather than raised from this class.
        ''' </summary>
        Public Event DesignMouseDown(ByVal SendingObject As Object, ByVal e As MouseEventArgs) Implements [Object].DesignMouseDown
        ''' <summary>
        ''' A page may be placed inside a parent and may itself hold child controls.
        ''' </summary>
        Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Empty, so a page does nothing on mouse up.
        ''' </summary>
        Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp


        End Sub
        Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
            Get
                Return _properties
            End Get
        End Property
#End Region
#Region "Mousing"
        ''' <summary>
        ''' The base handler runs first, then the event goes to the Tabbed control's properties with
        ''' this page as sender; if Parent or Parent.Parent is Nothing, or the grandparent is not a
        ''' Tabbed, the call throws.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            CType(Parent.Parent, Tabbed).Properties.OnDesignMouseDown(Me, e)
        End Sub
#End Region
#End Region

        ''' <summary>
        ''' Each page fills its container and starts hidden, so showing a page is left to whatever
        ''' sets Visible.
        ''' </summary>
        Public Sub New(ByVal basetype As String)
            MyBase.New()
            _properties = New ClassProperties(Me, basetype)
            Dock = System.Windows.Forms.DockStyle.Fill

            Visible = False
        End Sub
        ''' <summary>
        ''' Uses the TabPage base-type string and, unlike the other constructor, turns on
        ''' double-buffered user painting.
        ''' </summary>
        Public Sub New()
            Me.New(BaseTypes.BaseType2String(BaseTypes.eBaseTypes.TabPage))
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)


        End Sub

        ''' <summary>
        ''' Fills the client area using the Tabbed control's Color_Normal, with no picture and empty
        ''' borders; MyBase.OnPaint is not called, so Paint event handlers on the page are not
        ''' raised.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim c As Evvono.Drawing.UIColor = CType(CType(Parent.Parent, Tabbed).Properties, PicturedControl.IClassProperties).Color_Normal
            ImageLib.PaintBorderResizedImage(e.Graphics, New BorderEdges, Nothing, Me.ClientSize, c)
        End Sub
    End Class

End Namespace
