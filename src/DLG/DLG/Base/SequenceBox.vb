' A designer placeholder Panel for an animation sequence: instead of content, it paints a
' khaki-on-white diagonal hatch inside a one-pixel black border. Its ClassProperties adds only an
' AnimationFile path, chosen in the property grid through the SequenceFileName editor. Mouse-down
' goes to the designer as DesignMouseDown, while mouse-up and click are overridden with empty
' bodies.
Imports Evvono.ComponentModel

Imports IClassProperties = DLG.Base.[Object].IClassProperties

Namespace DLG.Base
    Public Class SequenceBox
        Inherits Panel
        Implements [Object]

        Sub New(ByVal BaseType As String)
            MyBase.New()
            ' The three styles are combined with Or into one flag set, so OnPaint alone draws the
            ' control, into an off-screen buffer.
            SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.DoubleBuffer Or _
                     ControlStyles.UserPaint, True)
            _Properties = New ClassProperties(Me, BaseType)
        End Sub

        ''' <summary>
        ''' Adds AnimationFile to the base property set; the path is only stored here, with no
        ''' checks.
        ''' </summary>
        Public Class ClassProperties
            Inherits IClassProperties
            Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
            End Sub
            <DisplayName("AnimationFile")> _
            <System.ComponentModel.Editor(GetType(SequenceFileName), _
                                   GetType(System.Drawing.Design.UITypeEditor))> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Behaviour)> _
            Public Property AnimationFile() As String
                Get
                    Return _AnimationFile
                End Get
                Set(ByVal Value As String)
                    _AnimationFile = Value
                End Set
            End Property
            Private _AnimationFile As String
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

        ''' <summary>
        ''' Base handling runs first, then the designer gets the same arguments through
        ''' DesignMouseDown.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub
        ''' <summary>
        ''' No MyBase call, so MouseUp and Click are not raised for this control.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub
        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        End Sub
        Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        End Sub
        Public Event DesignMouseDown As [Object].DesignMouseDownEventHandler Implements [Object].DesignMouseDown

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            e.Graphics.FillRectangle(New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.ForwardDiagonal, Color.DarkKhaki, Color.White), ClientRectangle)
            Dim p As Pen = New Pen(Color.Black)
            ' Width - 1 and Height - 1 keep the right and bottom border lines inside the control.
            e.Graphics.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
        End Sub

    End Class
End Namespace
