' Painting helpers for designer surfaces. PaintBorderResizedImage fills the clip with a background
' color and draws an image split into corners, edges and middle, so the borders keep their size
' while the rest stretches to r. It then overlays a dot grid and a dotted frame as GlobalOptions
' asks. PaintBorderPositionedText draws text inside a rectangle shrunk by border widths, mapping a
' ContentAlignment to StringFormat settings and handling single-line and no-wrap modes.
Namespace DLG
Friend Module ImageLib

    Public Sub PaintBorderResizedImage(ByVal g As Graphics, ByVal Edges As Evvono.Windows.Forms.BorderEdges, ByVal Img As Bitmap, ByVal r As Size, ByVal u As Evvono.Drawing.UIColor)
        Dim UIC As Evvono.Drawing.UIColor
        Dim myBorder As Rectangle
        UIC = u.CloneValue
        ' A color left at its default paints a white background.
        If UIC.ColorType = Evvono.Drawing.UIColor.eColorType.UseDefault Then
            UIC = Evvono.Drawing.UIColor.FromColor(Color.White, Evvono.Drawing.UIColor.eColorType.UseDefined)
        End If
        ' Right and Bottom of myBorder hold the right and bottom border widths, not coordinates.
        ' Example: 4-pixel borders and r of 100 by 50 give Inner from (4,4) to (96,46), 92 by 42.
        myBorder = Rectangle.FromLTRB(Edges.BorderLeft, Edges.BorderTop, Edges.BorderRight, Edges.BorderBottom)
        Dim Inner As Rectangle = Rectangle.FromLTRB(myBorder.Left, myBorder.Top, r.Width - myBorder.Right, r.Height - myBorder.Bottom)

        Dim ImageInner As Rectangle
        If Not Img Is Nothing Then
            ' The same slicing is applied to the source image: a 20 by 20 image with 4-pixel
            ' borders has a middle from (4,4) to (16,16).
            ImageInner = Rectangle.FromLTRB(myBorder.Left, myBorder.Top, Img.Width - myBorder.Right, Img.Height - myBorder.Bottom)
        End If

        ' The whole clip region is filled first, so the color shows where there is no image or
        ' where the image is transparent.
        g.FillRegion(New SolidBrush(UIC.RGBColor), g.Clip)

        If Not Img Is Nothing Then
            ' The four corners are copied at their own size to the matching target corners.
            g.DrawImage(Img, New Rectangle(0, 0, myBorder.Left, myBorder.Top), 0, 0, myBorder.Left, myBorder.Top, GraphicsUnit.Pixel)
            g.DrawImage(Img, New Rectangle(Inner.Right, 0, myBorder.Right, myBorder.Top), ImageInner.Right, 0, myBorder.Right, myBorder.Top, GraphicsUnit.Pixel)
            g.DrawImage(Img, New Rectangle(Inner.Right, Inner.Bottom, myBorder.Right, myBorder.Bottom), ImageInner.Right, ImageInner.Bottom, myBorder.Right, myBorder.Bottom, GraphicsUnit.Pixel)
            g.DrawImage(Img, New Rectangle(0, Inner.Bottom, myBorder.Left, myBorder.Bottom), 0, ImageInner.Bottom, myBorder.Left, myBorder.Bottom, GraphicsUnit.Pixel)

            ' Top and bottom edges stretch the source's middle strip across Inner.Width, taking a
            ' source width one pixel less than ImageInner.Width.
            g.DrawImage(Img, New Rectangle(Inner.Left, 0, Inner.Width, myBorder.Top), ImageInner.Left, 0, ImageInner.Width - 1, myBorder.Top, GraphicsUnit.Pixel)
            g.DrawImage(Img, New Rectangle(Inner.Left, Inner.Bottom, Inner.Width, myBorder.Bottom), ImageInner.Left, ImageInner.Bottom, ImageInner.Width - 1, myBorder.Bottom, GraphicsUnit.Pixel)

            ' Left and right edges stretch vertically; Inner.Top equals ImageInner.Top because
            ' both are BorderTop, so the right edge's source y matches.
            g.DrawImage(Img, New Rectangle(0, Inner.Top, myBorder.Left, Inner.Height), 0, ImageInner.Top, myBorder.Left, ImageInner.Height - 1, GraphicsUnit.Pixel)
            g.DrawImage(Img, New Rectangle(Inner.Right, Inner.Top, myBorder.Right, Inner.Height), ImageInner.Right, Inner.Top, myBorder.Right, ImageInner.Height - 1, GraphicsUnit.Pixel)

            ' The middle of the image is stretched over the whole inner area.
            g.DrawImage(Img, Inner, ImageInner.Left, ImageInner.Top, ImageInner.Width - 1, ImageInner.Height - 1, GraphicsUnit.Pixel)
        End If

        If GlobalOptions.DrawGrid Then
            Dim myPen As New Pen(Color.Black)
            myPen.DashStyle = Drawing2D.DashStyle.Custom
            ' Draws dots, not lines: one pixel on and GridSize.Height - 1 off, down each column
            ' spaced GridSize.Width apart. With an 8 by 8 grid, dots fall at 0, 8, 16 on both
            ' axes.
            myPen.DashPattern = New Single() {1, GlobalOptions.GridSize.Height - 1}
            Dim j As Integer
            For j = 0 To r.Width Step GlobalOptions.GridSize.Width
                g.DrawLine(myPen, j, 0, j, r.Height)
            Next
        End If
        If GlobalOptions.DrawDottedFrame Then
            Dim PenInner As New Pen(Color.DarkGray)
            PenInner.DashStyle = Drawing2D.DashStyle.Custom
            PenInner.DashOffset = 0
            PenInner.DashPattern = New Single() {1, 3}
            PenInner.Width = 1
            ' Width and height are reduced by one so the right and bottom sides of the frame lie
            ' within the size r.
            g.DrawRectangle(PenInner, 0, 0, r.Width - 1, r.Height - 1)
        End If
    End Sub

    Public Sub PaintBorderPositionedText(ByVal g As Graphics, ByVal text As String, ByVal f As Font, ByVal c As Evvono.Drawing.UIColor, ByVal ta As ContentAlignment, ByVal bb As Evvono.Windows.Forms.BorderEdges, ByVal r As Rectangle, ByVal Multiline As Boolean, Optional ByVal WordWrap As Boolean = True)
        ' Nothing or empty text draws nothing.
        If text Is Nothing Or text = "" Then Return
        Dim tf As New StringFormat

        ' Border-Offset
        Dim old As Point = r.Location
        ' The rectangle is shrunk by the border widths in its own coordinates and then moved back
        ' to its location. Example: r at (10,20) sized 100 by 30 with 5-pixel borders becomes
        ' (15,25) to (105,45).
        r = Rectangle.FromLTRB(bb.BorderLeft, bb.BorderTop, r.Width - bb.BorderRight, r.Height - bb.BorderBottom)
        r.Offset(old)
        ' /Border-Offset

        Select Case ta
            ' The row part of the alignment sets the vertical LineAlignment; the next Select sets
            ' the horizontal Alignment from the column part.
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                tf.LineAlignment = StringAlignment.Far
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                tf.LineAlignment = StringAlignment.Center
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                tf.LineAlignment = StringAlignment.Near
        End Select
        Select Case ta
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                tf.Alignment = StringAlignment.Near
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                tf.Alignment = StringAlignment.Center
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                tf.Alignment = StringAlignment.Far
        End Select

        tf.Trimming = StringTrimming.Character
        ' In single-line mode, control characters including line breaks are replaced by null
        ' characters and the text is not wrapped.
        If (Not Multiline) Then
            text = text.Replace(ControlChars.Cr, ControlChars.NullChar)
            text = text.Replace(ControlChars.Tab, ControlChars.NullChar)
            text = text.Replace(ControlChars.VerticalTab, ControlChars.NullChar)
            text = text.Replace(ControlChars.FormFeed, ControlChars.NullChar)
            text = text.Replace(ControlChars.Back, ControlChars.NullChar)
            text = text.Replace(ControlChars.Lf, ControlChars.NullChar)
            tf.FormatFlags = StringFormatFlags.NoFontFallback Or StringFormatFlags.NoWrap
        End If
        tf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None

        Dim neuBrush As New SolidBrush(c.RGBColor)
        If Not WordWrap Then
            ' This replaces the flags set above, so NoFontFallback is dropped whenever WordWrap is
            ' off.
            tf.FormatFlags = StringFormatFlags.NoWrap
            ' Each line is drawn on its own, in a box from its top down to the bottom of r, and
            ' the next line starts 1.3 less than the measured line height below. In single-line
            ' mode the line feeds are already gone, so there is one line.
            Dim lines() As String = text.Split(ControlChars.Lf)
            Dim yy As Single = r.Top
            For Each line As String In lines
                g.DrawString(line, f, neuBrush, New RectangleF(r.Left, yy, r.Width, r.Bottom - yy), tf)
                yy += g.MeasureString(line, f).Height - 1.3!
            Next
        Else
            ' With WordWrap on, a single DrawString call lays out and wraps the whole text within
            ' r.
            g.DrawString(text, f, neuBrush, New RectangleF(r.Left, r.Top, r.Width, r.Height), tf)
        End If
    End Sub

End Module
End Namespace
