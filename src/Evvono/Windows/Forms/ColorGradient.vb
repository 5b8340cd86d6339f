' Draws a horizontal gradient of one colour component, with the other components held fixed; it
' also holds a type converter and structure for four border widths. For each pixel column, OnPaint
' builds a UIColor from the stored RGB or HSB values. It then sets the selected component to the
' column's fraction of the width by reflection and draws a one-pixel vertical line. Setters clamp
' values to 0..1 and repaint. BorderEdgesConverter parses the same "(l, t)-(r, b)" text that
' BorderEdges.ToString writes, so values round-trip through the property grid.
Imports System.ComponentModel
Imports System.Text
Imports System.Reflection

Namespace Windows.Forms
	Public Class ColorGradient
		Inherits Label

        ''' <summary>
        ''' Names the component that varies across the width. The six Double fields hold the fixed
        ''' values, each kept in 0..1 by the property setters.
        ''' </summary>
        Dim _ColorComponent As eColorComponent
        Dim _Red As Double
        Dim _Green As Double
        Dim _Blue As Double
        Dim _Hue As Double
        Dim _Saturation As Double
        Dim _Brightness As Double

        ''' <summary>
        ''' User painting with double buffering lets OnPaint draw every column itself without
        ''' flicker.
        ''' </summary>
        Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            InitializeComponent()
        End Sub

		''' <summary>
		''' Takes its argument ByRef so setters can clamp their Value in place. For example, 1.3
		''' becomes 1.0 and -0.2 becomes 0.0.
		''' </summary>
		Private Sub Clamp(ByRef val As Double)
			If val < 0.0# Then val = 0.0#
			If val > 1.0# Then val = 1.0#
		End Sub

		Public Property ColorComponent As eColorComponent
			Get
				Return _ColorComponent
			End Get
			Set
				_ColorComponent = Value
				' Repaint because the gradient now runs along a different component.
				Refresh()
			End Set
		End Property

		Public Property Red As Double
			Get
				Return _Red
			End Get
			Set
				Clamp(Value)
				_Red = Value
				' No repaint when this component is the one on display, because OnPaint overwrites
				' it in every column anyway.
				If _ColorComponent <> eColorComponent.Red Then Refresh()
			End Set
		End Property

		Public Property Green As Double
			Get
				Return _Green
			End Get
			Set
				Clamp(Value)
				_Green = Value
				If _ColorComponent <> eColorComponent.Green Then Refresh()
			End Set
		End Property

		Public Property Blue As Double
			Get
				Return _Blue
			End Get
			Set
				Clamp(Value)
				_Blue = Value
				If _ColorComponent <> eColorComponent.Blue Then Refresh()
			End Set
		End Property

		Public Property Hue As Double
			Get
				Return _Hue
			End Get
			Set
				Clamp(Value)
				_Hue = Value
				If _ColorComponent <> eColorComponent.Hue Then Refresh()
			End Set
		End Property

		Public Property Saturation As Double
			Get
				Return _Saturation
			End Get
			Set
				Clamp(Value)
				_Saturation = Value
				If _ColorComponent <> eColorComponent.Saturation Then Refresh()
			End Set
		End Property

		Public Property Brightness As Double
			Get
				Return _Brightness
			End Get
			Set
				Clamp(Value)
				_Brightness = Value
				If _ColorComponent <> eColorComponent.Brightness Then Refresh()
			End Set
		End Property

		''' <summary>
		''' Writes val into the named component of the caller's UIColor through ByRef. A prop
		''' outside the enum leaves c unchanged.
		''' </summary>
		Public Sub SetValue(ByRef c As Evvono.Drawing.UIColor, ByVal prop As ColorGradient.eColorComponent, ByVal val As Double)
			Select Case prop
				Case eColorComponent.Blue : c.Blue = val
				Case eColorComponent.Brightness : c.Brightness = val
				Case eColorComponent.Green : c.Green = val
				Case eColorComponent.Hue : c.Hue = val
				Case eColorComponent.Red : c.Red = val
				Case eColorComponent.Saturation : c.Saturation = val
			End Select
		End Sub

		''' <summary>
		''' The order matters: OnPaint treats members before Hue as RGB and the rest as HSB. Each
		''' name must also match a settable Double property of UIColor, because OnPaint looks the
		''' property up by ToString.
		''' </summary>
		Public Enum eColorComponent
			Red
			Green
			Blue
			Hue
			Saturation
			Brightness
		End Enum

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			Dim w As Integer = ClientSize.Width
			Dim h As Integer = ClientSize.Height

			Dim c As Evvono.Drawing.UIColor

			' Red, Green and Blue start from the RGB fields; Hue, Saturation and Brightness start
			' from the HSB fields.
			If ColorComponent < eColorComponent.Hue Then
				c = Evvono.Drawing.UIColor.FromRGB(Red, Green, Blue)
			Else
				c = Evvono.Drawing.UIColor.FromHSB(Hue, Saturation, Brightness)
			End If

			' Finds the UIColor property whose name equals the enum member's name. For example,
			' eColorComponent.Saturation selects UIColor.Saturation.
			Dim p As PropertyInfo = GetType(Evvono.Drawing.UIColor).GetProperty(ColorComponent.ToString)
			' Runs from 0 to w inclusive, so the last column gets exactly 1.0. With w=200, column
			' 50 gets 50/200 = 0.25.
			For i As Integer = 0 To w
				p.SetValue(c, i / w, Nothing)

				e.Graphics.DrawLine(New Pen(c.RGBColor), i, 0, i, h)
			Next
		End Sub

		Protected Overrides Sub OnSizeChanged(e As EventArgs)
			MyBase.OnSizeChanged(e)
			' The column-to-fraction mapping depends on the width, so the whole gradient must be
			' redrawn.
			Refresh()
		End Sub
	End Class

    ''' <summary>
    ''' Expandable in the property grid, so BorderEdges' sub-properties show beneath its text form.
    ''' </summary>
    Public Class BorderEdgesConverter
        Inherits System.ComponentModel.ExpandableObjectConverter

        Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As Type) As Boolean
            ' Accepts string and BorderEdges sources and defers every other type to the base
            ' converter.
            Return If(sourceType Is GetType(System.String), True, If(sourceType Is GetType(BorderEdges), True, MyBase.CanConvertFrom(context, sourceType)))
        End Function

        Public Overrides Function CanConvertTo(context As System.ComponentModel.ITypeDescriptorContext, destType As Type) As Boolean
            Return If(destType Is GetType(System.String), True, If(destType Is GetType(BorderEdges), True, MyBase.CanConvertTo(context, destType)))
        End Function

        Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destType As Type) As Object
            ' Strings come from BorderEdges.ToString. A BorderEdges destination returns the value
            ' unchanged.
            Return If(destType Is GetType(System.String), DirectCast(value, BorderEdges).ToString, If(destType Is GetType(BorderEdges), value, MyBase.ConvertTo(context, culture, value, destType)))
        End Function

        Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
            If TypeOf value Is String Then
                ' Matches two bracketed pairs joined by ";", "," or "-", with ";" or "," inside
                ' each pair and optional spaces. The pattern is not anchored, so surrounding text
                ' is ignored. For example, "(1, 2)-(3, 4)" gives left 1, top 2, right 3 and bottom
                ' 4.
                Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(value.ToString, "\((\d*) *[;,] *(\d*) *\)[;,-]\((\d*) *[;,] *(\d*) *\)")

                ' A string that doesn't match skips this block and reaches the end of the
                ' function, which returns Nothing.
                If m.Success() Then
                    Dim e As BorderEdges
                    ' The digit groups may be empty, and Val of an empty string gives 0. For
                    ' example, "(,5)-(1,1)" gives left 0.
                    e.BorderLeft = Val(m.Groups(1).Value)
                    e.BorderTop = Val(m.Groups(2).Value)

                    e.BorderRight = Val(m.Groups(3).Value)
                    e.BorderBottom = Val(m.Groups(4).Value)

                    Return e
                End If

            ElseIf TypeOf value Is BorderEdges Then
                Return value

            Else

                Return MyBase.ConvertFrom(context, culture, value)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Ties the structure to BorderEdgesConverter, so designers and the property grid read and
    ''' write it as text.
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(BorderEdgesConverter))> _
    Public Structure BorderEdges
        Private _Left As Integer
        Private _Top As Integer
        Private _Bottom As Integer
        Private _Right As Integer

        Public Property BorderLeft() As Integer
            Get
                Return _Left
            End Get
            Set(value As Integer)
                _Left = value
            End Set
        End Property

        Public Property BorderTop As Integer
            Get
                Return _Top
            End Get
            Set(value As Integer)
                _Top = value
            End Set
        End Property

        Public Property BorderRight As Integer
            Get
                Return _Right
            End Get
            Set(value As Integer)
                _Right = value
            End Set
        End Property

        Public Property BorderBottom As Integer
            Get
                Return _Bottom
            End Get
            Set(value As Integer)
                _Bottom = value
            End Set
        End Property

        ''' <summary>
        ''' Reads as the common width when all four sides are equal and as "" otherwise. Setting it
        ''' assigns the same parsed number to every side.
        ''' </summary>
        Public Property All As String
            Get
                If _Right = _Left AndAlso _Right = _Top AndAlso _Right = _Bottom Then
                    Return _Right.ToString()
                Else
                    Return ""
                End If
            End Get
            Set(value As String)
                ' Val reads leading digits and stops at the first character it cannot use. For
                ' example, "5px" sets every side to 5, and "abc" sets every side to 0.
                _Right = Val(value)
                _Top = Val(value)
                _Bottom = Val(value)
                _Left = Val(value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Uses the same layout the converter's pattern parses, so output read back yields the
            ' same four values.
            Return String.Format("({0}, {1})-({2}, {3})", _Left, _Top, _Right, _Bottom)
        End Function
    End Structure
End Namespace
