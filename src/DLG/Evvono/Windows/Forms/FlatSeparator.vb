' Paints a thin horizontal divider that docks to the top at 6 pixels like the FlatButton column,
' takes no focus, and draws a 2-pixel ControlDark line across its middle.
Namespace Evvono.Windows.Forms
    Public Class FlatSeparator

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            MyBase.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            MyBase.Dock = DockStyle.Top
            MyBase.Height = 6
        End Sub

        Public Shadows ReadOnly Property Anchor() As System.Windows.Forms.AnchorStyles
            Get
                Return MyBase.Anchor
            End Get
        End Property

        Public Shadows ReadOnly Property Dock() As System.Windows.Forms.DockStyle
            Get
                Return MyBase.Dock
            End Get
        End Property

        ''' <summary>
        ''' Shadowed to always report True, hiding the base Enabled from code holding a
        ''' FlatSeparator reference.
        ''' </summary>
        Public Shadows ReadOnly Property Enabled() As Boolean
            Get
                Return True
            End Get
        End Property

        Private Sub FlatSeparator_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            e.Graphics.FillRectangle(New SolidBrush(SystemColors.Control), ClientRectangle)
            ' Height \ 2 uses integer division, so at the default height of 6 the line is centred
            ' on y 3.
            e.Graphics.DrawLine(New Pen(SystemColors.ControlDark, 2), 0, Height \ 2, Width, Height \ 2)
        End Sub
    End Class
End Namespace
