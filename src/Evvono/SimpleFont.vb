' Describes a font as a name, a pixel size and a style, all fixed at construction, so it can be
' edited and compared apart from the unit a Font was created in. Converting from a Font measures
' the height of "A" in the font's own unit and in pixels on a temporary control's graphics, then
' uses the ratio to turn its size into pixels. ToFont does the reverse toward points. Results
' therefore depend on the resolution of that control's graphics.
Imports Evvono.ComponentModel
Imports Evvono.Drawing.Design

<System.ComponentModel.Editor(GetType(SimpleFontEditor), GetType(System.Drawing.Design.UITypeEditor))> _
<System.ComponentModel.TypeConverter(GetType(SimpleFontConverter))> _
Public Class SimpleFont
    Private ReadOnly _Style As System.Drawing.FontStyle
    Private ReadOnly _Size As Integer
    Private ReadOnly _Name As String

    ''' <summary>
    ''' A Font argument is first converted to pixels, so a 12 point font equals a 16 pixel
    ''' SimpleFont on a 96 dpi display.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal b As Object) As Boolean
        If TypeOf b Is System.Drawing.Font Then b = New SimpleFont(CType(b, System.Drawing.Font))
        If Not TypeOf b Is SimpleFont Then Return False

        Dim fb As SimpleFont = CType(b, SimpleFont)
        If Not (fb._Name = Me._Name AndAlso fb._Size = Me._Size AndAlso fb._Style = Me._Style) Then Return False

        Return True
    End Function

    Public Sub New(ByVal FontName As String, ByVal Size As Integer, ByVal Style As System.Drawing.FontStyle)
        ' Builds a pixel-unit Font, so the measured ratio is 1 and the size is kept.
        Me.New(New System.Drawing.Font(FontName, CType(Size, Single), Style, System.Drawing.GraphicsUnit.Pixel))
    End Sub

    Public Sub New(ByVal f As System.Drawing.Font)
        Dim ctrl As New System.Windows.Forms.Control, gr As System.Drawing.Graphics, UnitHeight, PixelHeight As Single
        gr = ctrl.CreateGraphics()
        gr.PageUnit = f.Unit
        UnitHeight = gr.MeasureString("A", f).Height
        gr.PageUnit = System.Drawing.GraphicsUnit.Pixel
        PixelHeight = gr.MeasureString("A", f).Height
        gr.Dispose()
        ctrl.Dispose()

        Me._Name = f.Name
        ' Scales by the pixel-to-unit height ratio; for a 12 point font at 96 dpi the heights are
        ' in a 96/72 ratio, giving CInt(12 * 1.333) = 16.
        Me._Size = CInt(f.Size * PixelHeight / UnitHeight)
        Me._Style = f.Style
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Style() As System.Drawing.FontStyle
        Get
            Style = Me._Style
        End Get
    End Property

    <Evvono.ComponentModel.DisplayName("Size (Pixels)")> _
    Public ReadOnly Property Size() As Integer
        Get
            Size = Me._Size
        End Get
    End Property

    <System.ComponentModel.Editor(GetType(System.Drawing.Design.FontNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.TypeConverter(GetType(System.Drawing.FontConverter.FontNameConverter))> _
    Public ReadOnly Property Name() As String
        Get
            Name = Me._Name
        End Get
    End Property

    Public ReadOnly Property Bold() As Boolean
        Get
            ' Bit test on the style flags; the other three properties do the same for their own
            ' flag.
            Bold = ((CInt(Me._Style) And System.Drawing.FontStyle.Bold) = System.Drawing.FontStyle.Bold)
        End Get
    End Property

    Public ReadOnly Property Italic() As Boolean
        Get
            Italic = ((CInt(Me._Style) And System.Drawing.FontStyle.Italic) = System.Drawing.FontStyle.Italic)
        End Get
    End Property

    Public ReadOnly Property Strikeout() As Boolean
        Get
            Strikeout = ((CInt(Me._Style) And System.Drawing.FontStyle.Strikeout) = System.Drawing.FontStyle.Strikeout)
        End Get
    End Property

    Public ReadOnly Property Underline() As Boolean
        Get
            Underline = ((CInt(Me._Style) And System.Drawing.FontStyle.Underline) = System.Drawing.FontStyle.Underline)
        End Get
    End Property

    Public Function ToFont() As System.Drawing.Font
        Dim ctrl As New System.Windows.Forms.Control, gr As System.Drawing.Graphics, PixelHeight, PointHeight As Single
        ' The reference font at 8.25 only serves to measure the point-to-pixel ratio for this
        ' typeface.
        Dim rf As System.Drawing.Font = New System.Drawing.Font(Me.Name, 8.25)
        gr = ctrl.CreateGraphics()
        gr.PageUnit = System.Drawing.GraphicsUnit.Pixel
        PixelHeight = gr.MeasureString("A", rf).Height
        gr.PageUnit = System.Drawing.GraphicsUnit.Point
        PointHeight = gr.MeasureString("A", rf).Height
        gr.Dispose()
        ctrl.Dispose()
        rf.Dispose()

        ' Size is rounded to whole points, e.g. 14 pixels at 96 dpi gives 10.5, which CInt rounds
        ' to 10, so a round trip can change the pixel size.
        Return New System.Drawing.Font(Me.Name, CInt(Me._Size * PointHeight / PixelHeight), Me.Style, System.Drawing.GraphicsUnit.Point)
    End Function

    Public Overrides Function ToString() As String
        ' Delegates to a newly built Font, so the text matches Font.ToString for the equivalent
        ' point size.
        ToString = Me.ToFont.ToString
    End Function
End Class
