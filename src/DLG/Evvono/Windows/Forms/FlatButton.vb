' Draws a flat, owner-painted button tied to one eBaseTypes value. The constructor sets the
' caption from the enum name, wires the click handler and docks the button to the top at 23
' pixels, so several stack in a column. The mouse overrides keep hover and pressed flags and
' repaint at once. The Paint handler reads those flags together with Enabled, ImageList and
' ImageIndex to draw the border, icon and caption.
Namespace Evvono.Windows.Forms
    Public Class FlatButton
        Const Spacer As Integer = 7

        Public Sub New()
            ' The default form uses Invalid_Type, so the caption reads Invalid_Type, with no
            ' handler, no image list and image index 0.
            Me.New(Evvono.ComponentModel.BaseTypes.eBaseTypes.Invalid_Type, Nothing, Nothing, 0)
        End Sub


        Public Sub New(ByVal mBaseType As Evvono.ComponentModel.BaseTypes.eBaseTypes, ByVal ClickHandler As System.EventHandler, ByVal ImgList As ImageList, ByVal ImgIndex As Integer)
            _BaseType = mBaseType
            If ClickHandler IsNot Nothing Then AddHandler Click, ClickHandler
            ' The caption is the enum member name, so eBaseTypes.Button shows Button and the
            ' control is named tbButton.
            MyBase.Text = System.Enum.GetName(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes), mBaseType)
            Me.Name = "tb" & MyBase.Text
            ImageList = ImgList
            ImageIndex = ImgIndex
            Enabled = True
            MyBase.Visible = True
            ' Not selectable, so clicking never moves focus to the button; user painting with
            ' double buffering lets the Paint handler draw everything without flicker.
            SetStyle(ControlStyles.Selectable, False)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            MyBase.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            MyBase.Dock = DockStyle.Top
            MyBase.FontHeight = 8
            MyBase.Height = 23
        End Sub

        Public ReadOnly Property BaseType() As Evvono.ComponentModel.BaseTypes.eBaseTypes
            Get
                Return _BaseType
            End Get
        End Property

        ''' <summary>
        ''' Anchor and Dock are re-exposed read-only, so code holding a FlatButton reference cannot
        ''' change the layout set in the constructor.
        ''' </summary>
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

        Public Shadows Property Enabled() As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal Value As Boolean)
                ' The base property is written only on a real change.
                If MyBase.Enabled <> Value Then
                    MyBase.Enabled = Value
                End If
            End Set
        End Property


        Private _BaseType As Evvono.ComponentModel.BaseTypes.eBaseTypes
        Private _ImageList As ImageList

        ''' <summary>
        ''' Setting ImageList or ImageIndex stores the value without repainting; the new image
        ''' appears at the next paint.
        ''' </summary>
        Public Property ImageList() As ImageList
            Get
                Return _ImageList
            End Get
            Set(ByVal Value As ImageList)
                _ImageList = Value
            End Set
        End Property

        Private _ImageIndex As Integer

        Public Property ImageIndex() As Integer
            Get
                Return _ImageIndex
            End Get
            Set(ByVal Value As Integer)
                _ImageIndex = Value
            End Set
        End Property

        Private Sub FlatButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            Dim img As Image
            Dim h As Integer = 4

            If ImageList Is Nothing OrElse ImageList.Images.Count = 0 OrElse ImageIndex < 0 Then
                ' Without an image list, or an image to show, a 1x1 bitmap stands in, so the drawing
                ' calls below never receive Nothing.
                img = New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
            Else
                Dim idx As Integer = ImageIndex
                ' An index past the end is clamped to the last image, so index 7 with three images
                ' draws image 2.
                If idx >= ImageList.Images.Count Then idx = ImageList.Images.Count - 1
                img = ImageList.Images(idx)
            End If

            If Enabled Then
                If IsMouseDown Then
                    e.Graphics.FillRectangle(New SolidBrush(SystemColors.ControlLightLight), ClientRectangle)
                    ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.SunkenOuter)
                Else
                    e.Graphics.FillRectangle(New SolidBrush(SystemColors.Control), ClientRectangle)
                    If IsMouseIn Then ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.RaisedOuter)
                End If


                ' Pressing moves the image and caption from offset 4 to 5, placing the icon at
                ' (5,5) and the caption at x 25 instead of (4,4) and 24.
                If IsMouseDown Then h += 1
                e.Graphics.DrawImage(img, New Point(h, h))

                e.Graphics.DrawString(Text, Me.Font, New SolidBrush(Me.ForeColor), 20 + h, h)
            Else
                e.Graphics.FillRectangle(New SolidBrush(SystemColors.Control), ClientRectangle)
                ' The disabled state draws greyed text clipped to the area right of the icon,
                ' without wrapping, and a greyed image over BackColor.
                ControlPaint.DrawStringDisabled(e.Graphics, Text, Font, SystemColors.Window, New RectangleF(20 + h, h, Me.Width - 20 - h, Me.Height - h), New StringFormat(StringFormatFlags.NoWrap))
                ControlPaint.DrawImageDisabled(e.Graphics, img, h, h, Me.BackColor)
            End If
        End Sub

        Dim IsMouseIn As Boolean = False
        ''' <summary>
        ''' Each mouse override updates its flag and calls Refresh, which repaints synchronously,
        ''' before passing the event on to the base.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            IsMouseIn = True
            Refresh()
            MyBase.OnMouseEnter(e)
        End Sub
        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            IsMouseIn = False
            Refresh()
            MyBase.OnMouseLeave(e)
        End Sub

        Dim IsMouseDown As Boolean = False

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            IsMouseDown = True
            Refresh()
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            IsMouseDown = False
            Refresh()
            MyBase.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Base handling runs first, so Enabled already holds the new value when the repaint reads
        ''' it.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
            MyBase.OnEnabledChanged(e)
            Refresh()
        End Sub
    End Class
End Namespace
