' A Panel-based designer object that paints one picture through ImageLib.PaintBorderResizedImage,
' tinted with the normal or disabled color according to the Enabled flag of its property set. The
' constructor builds a ClassProperties bound to this control and its base type, and that object
' creates the matching InheritedProperties. Properties exposes the set, and OnPaint reads the
' borders, image and colors from it on every repaint. Mouse-down goes to the designer as
' DesignMouseDown, while mouse-up and click are overridden with empty bodies.
Imports Evvono.ComponentModel

Imports IClassProperties = DLG.Base.[Object].IClassProperties

Namespace DLG.Base


    Public Class PictureBox
        Inherits Panel
        Implements [Object]

        ''' <summary>
        ''' The three styles make OnPaint the only painter, drawing into an off-screen buffer; the
        ''' property set is built last because it takes this control as its base object.
        ''' </summary>
        Sub New(ByVal BaseType As String)
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)
            _Properties = New ClassProperties(Me, BaseType)
        End Sub

#Region "IInheritedProperties"
        Public Class InheritedProperties
            Inherits DLG.PicturedControl.InheritedProperties
            Public Sub New(ByVal BaseProperties As ClassProperties)
                MyBase.New(BaseProperties)
            End Sub
            <System.ComponentModel.Browsable(False)> _
            <DontSave()> _
            Public Overrides ReadOnly Property Color_Disabled() As String
                Get
                End Get
            End Property
            <System.ComponentModel.Browsable(False)> _
            <DontSave()> _
            Public Overrides ReadOnly Property Color_Normal() As String
                Get
                End Get
            End Property
        End Class
#End Region

        ''' <summary>
        ''' Its constructor creates the InheritedProperties after the base set is initialized,
        ''' passing itself as their base properties.
        ''' </summary>
        Public Class ClassProperties
            Inherits DLG.ScrollableContents.IClassProperties
            Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
                _InheritedProperties = New PictureBox.InheritedProperties(Me)
            End Sub
            ''' <summary>
            ''' Hidden from the property grid and marked DontSave, as is Color_Disabled below.
            ''' </summary>
            <DontSave()> _
            <System.ComponentModel.Browsable(False)> _
            Public Overrides Property Picture_Disabled() As Integer
                Get
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property
            <System.ComponentModel.Browsable(False)> _
            <DontSave()> _
            Public Overrides Property Color_Disabled() As Evvono.Drawing.UIColor
                Get
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                End Set
            End Property

        End Class
        Private _Properties As ClassProperties

        '//////////////////////////////////////////
        '/////////////// PROPERTIES ///////////////
        '//////////////////////////////////////////
        Public ReadOnly Property Properties() As IClassProperties Implements [Object].Properties
            Get
                Return _Properties
            End Get
        End Property

        ''' <summary>
        ''' A picture box can be placed inside other objects but never accepts children.
        ''' </summary>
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


        '//////////////////////////////////////////
        '/////////////// EVENTS ///////////////////
        '//////////////////////////////////////////
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Base handling runs first, then the designer gets the same arguments through
            ' DesignMouseDown.
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub
        ''' <summary>
        ''' These overrides don't call MyBase, so the MouseUp and Click events are not raised for
        ''' this control.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub
        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        End Sub
        Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        End Sub
        Public Event DesignMouseDown As [Object].DesignMouseDownEventHandler Implements [Object].DesignMouseDown

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' IIf evaluates both color arguments before choosing: Color_Normal when Enabled, else
            ' Color_Disabled.
            ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _Properties.Picture_Normal_Img, ClientSize, IIf(_Properties.Enabled, _Properties.Color_Normal, _Properties.Color_Disabled))
        End Sub

    End Class
End Namespace
