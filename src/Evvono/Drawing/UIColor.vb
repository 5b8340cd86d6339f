' Holds a colour that is edited either as red, green and blue or as hue, saturation and
' brightness. Both forms are kept in private structures, and the other one is recomputed whenever
' a component changes. ColorType decides which set of components may be written. The Double
' properties take values from 0 to 1, while the RGB* and HSB* properties show them as bytes or
' degrees for property grids. Every write that changes a value raises ColorChanged, unless it
' happens inside BeginUpdate/EndUpdate, which raises at most one event at the outermost EndUpdate
' if the type or the resulting ARGB differs.
Imports Evvono.ComponentModel
Imports Evvono.Drawing.Design

Namespace Drawing
    <System.ComponentModel.Editor(GetType(UIColorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.TypeConverter(GetType(UIColorConverter))> _
    Partial Public Class UIColor : Implements ICloneable
        ''' <summary>
        ''' Channel values on a 0..1 scale.
        ''' </summary>
        Private Structure RGB
            Dim R, G, B As Double
            Public Sub New(ByVal R As Double, ByVal G As Double, ByVal B As Double)
                Me.R = R
                Me.B = B
                Me.G = G
            End Sub
        End Structure

        ''' <summary>
        ''' H, S and B on a 0..1 scale; H is a fraction of a full turn, so 0.5 means 180 degrees.
        ''' </summary>
        Private Structure HSB
            Dim H, S, B As Double
            Public Sub New(ByVal H As Double, ByVal S As Double, ByVal B As Double)
                Me.H = H
                Me.B = B
                Me.S = S
            End Sub
        End Structure

        ''' <summary>
        ''' Only RGB and HSB allow their component setters; None resets the colour to white, and the
        ''' remaining values keep whatever components are already stored.
        ''' </summary>
        Public Enum eColorType
            None
            RGB
            HSB
            Auto
            Transparent
            UseDefault
            UseDefined
        End Enum

        Private Enum eValueType
            [Red]
            [Green]
            [Blue]
            [Hue]
            [Saturation]
            [Brightness]
        End Enum

        Public Event ColorChanged(ByVal sender As UIColor)

        ''' <summary>
        ''' Builds the exception thrown when a component setter does not match the current
        ''' ColorType, naming the rejected component.
        ''' </summary>
        Private Shared Function Err(ByVal ValueType As eValueType) As ArgumentException
            Return New ArgumentException("Can't specify " & ValueType.ToString & " value on this type of color")
        End Function

        ''' <summary>
        ''' Goes through the RGB factory first, so components are set while writes are allowed, then
        ''' switches the type; asking for None therefore discards the colour and leaves white.
        ''' </summary>
        Public Shared Function FromColor(ByVal col As System.Drawing.Color, Optional ByVal ColType As eColorType = eColorType.RGB) As UIColor
            FromColor = FromRGB(col.R, col.G, col.B)
            FromColor.ColorType = ColType
        End Function

        ''' <summary>
        ''' Byte-scale channels: 255 becomes 1.0 and 128 about 0.502, since / on Integers yields a
        ''' Double.
        ''' </summary>
        Public Shared Function FromRGB(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer) As UIColor
            FromRGB = FromRGB(Red / 255, Green / 255, Blue / 255)
        End Function

        ''' <summary>
        ''' Values outside 0..1 are clamped by the setters.
        ''' </summary>
        Public Shared Function FromRGB(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As UIColor
            FromRGB = New UIColor(eColorType.RGB)
            With FromRGB
                .Red = Red
                .Green = Green
                .Blue = Blue
            End With
        End Function

        ''' <summary>
        ''' Hue in whole degrees; 90 becomes 0.25 of a turn.
        ''' </summary>
        Public Shared Function FromHSB(ByVal Hue As Integer, ByVal Saturation As Double, ByVal Brightness As Double) As UIColor
            Return FromHSB(Hue / 360, Saturation, Brightness)
        End Function

        ''' <summary>
        ''' Each setter recomputes the RGB copy, so the stored RGB reflects all three values once
        ''' the last one is set.
        ''' </summary>
        Public Shared Function FromHSB(ByVal Hue As Double, ByVal Saturation As Double, ByVal Brightness As Double) As UIColor
            FromHSB = New UIColor(eColorType.HSB)
            With FromHSB
                .Hue = Hue
                .Brightness = Brightness
                .Saturation = Saturation
            End With
        End Function

        ''' <summary>
        ''' Limits a value to 0..1 in place; used for channel, saturation and brightness inputs.
        ''' </summary>
        Private Shared Sub Clamp01(ByRef val As Double)
            If val < 0 Then val = 0
            If val > 1 Then val = 1
        End Sub

        ''' <summary>
        ''' Wraps a hue into 0..1 by whole turns, e.g. -0.25 becomes 0.75 and 1.4 becomes about 0.4;
        ''' exactly 1 stays 1, which HueToRGB treats the same as 0.
        ''' </summary>
        Private Shared Sub Norm01(ByRef val As Double)
            Do While val < 0
                val += 1
            Loop
            Do While val > 1
                val -= 1
            Loop
        End Sub

        ''' <summary>
        ''' Piecewise-linear channel level for a hue offset: rises from n1 to n2 over the first
        ''' sixth, stays at n2 up to one half, falls back over the next sixth and stays at n1 after
        ''' two thirds.
        ''' </summary>
        Private Shared Function HueToRGB(ByVal n1 As Double, ByVal n2 As Double, ByVal Hue As Double) As Double
            Norm01(Hue)
            If Hue < 1 / 6 Then Return n1 + (n2 - n1) * Hue * 6
            If Hue < 1 / 2 Then Return n2
            If Hue < 2 / 3 Then Return n1 + (n2 - n1) * (4 - 6 * Hue)
            Return n1
        End Function

        ''' <summary>
        ''' Brightness is a midpoint lightness: 0 is black, 0.5 the full hue, 1 white. Example H=0,
        ''' S=1, B=0.5: M2=1 and M1=0; red samples the curve at 1/3 and gets 1, green at 0 gets 0,
        ''' blue at -1/3 wraps to 2/3 and gets 0, giving pure red.
        ''' </summary>
        Private Shared Function HSB2RGB(ByVal HSB As HSB) As RGB
            Dim M2, M1 As Double
            ' Without saturation the hue has no effect and every channel equals the brightness.
            If HSB.S = 0 Then
                HSB2RGB.R = HSB.B
                HSB2RGB.B = HSB.B
                HSB2RGB.G = HSB.B
                Return HSB2RGB

            End If
            ' M2 is the top channel level and M1 the bottom one, placed symmetrically around B;
            ' above 0.5 the spread shrinks toward white.
            M2 = CDbl(IIf(HSB.B > 0.5, 1 - HSB.B, HSB.B)) * HSB.S + HSB.B
            M1 = 2 * HSB.B - M2

            ' The three channels read the same curve a third of a turn apart.
            HSB2RGB.R = HueToRGB(M1, M2, HSB.H + 1 / 3)
            HSB2RGB.G = HueToRGB(M1, M2, HSB.H)
            HSB2RGB.B = HueToRGB(M1, M2, HSB.H - 1 / 3)
        End Function

        ''' <summary>
        ''' Inverse of HSB2RGB. Example (1, 0.5, 0): max 1, min 0, B=0.5, S=1/(2-1)=1; red is the
        ''' max, so H=(0.5-0)/1=0.5, and dividing by 6 gives 1/12, i.e. 30 degrees.
        ''' </summary>
        Private Shared Function RGB2HSB(ByVal rgb As RGB) As HSB
            Dim Sum, vMax, vMin, delta As Double

            ' Clamps only the local copy, since the structure is passed by value.
            Clamp01(rgb.R)
            Clamp01(rgb.G)
            Clamp01(rgb.B)

            vMax = System.Math.Max(System.Math.Max(rgb.R, rgb.G), rgb.B)
            vMin = System.Math.Min(System.Math.Min(rgb.R, rgb.G), rgb.B)
            delta = vMax - vMin

            Sum = vMax + vMin

            RGB2HSB.B = Sum / 2
            ' Grey has no hue or saturation; storing zeros also avoids dividing by a zero delta.
            If vMax = vMin Then
                RGB2HSB.S = 0
                RGB2HSB.H = 0
            Else
                ' The divisor is the range available at this brightness: max+min below the
                ' midpoint, 2-(max+min) from it upward.
                RGB2HSB.S = delta / CDbl(IIf(RGB2HSB.B < 0.5, Sum, 2 - Sum))
                ' When two channels tie for the maximum the later test wins, but the formulas
                ' agree, e.g. (1,1,0) gives 1 from both the red and the green line.
                If rgb.R = vMax Then RGB2HSB.H = 0 + (rgb.G - rgb.B) / delta
                If rgb.G = vMax Then RGB2HSB.H = 2 + (rgb.B - rgb.R) / delta
                If rgb.B = vMax Then RGB2HSB.H = 4 + (rgb.R - rgb.G) / delta
                ' Sector 0..6 scaled to a 0..1 turn; a negative result such as -0.5 for (1,0,0.5)
                ' becomes -1/12 and wraps to 11/12, i.e. 330 degrees.
                RGB2HSB.H /= 6
                Norm01(RGB2HSB.H)
            End If
        End Function

        Private _ColorType As eColorType

        ''' <summary>
        ''' The type is set directly, not through ColorType, so FromRGB and FromHSB can set the
        ''' components right after. A None colour holds white, as the ColorType setter gives it.
        ''' </summary>
        Public Sub New(Optional ByVal t As eColorType = eColorType.None)
            _ColorType = t
            If t = eColorType.None Then
                _HSB = New HSB(0, 1, 1)
                _RGB = HSB2RGB(_HSB)
            End If
        End Sub

        ''' <summary>
        ''' Snapshots type and ARGB only on the outermost call; nested calls just increase the
        ''' depth, so EndUpdate compares against the state before the first one.
        ''' </summary>
        Public Sub BeginUpdate()
            If _NoRaiseEvent <= 0 Then
                _Oldtype = Me.ColorType
                _OldArgb = Me.RGBColor.ToArgb
            End If
            _NoRaiseEvent += 1
        End Sub

        Public Sub EndUpdate()
            ' Resetting a negative depth to zero means an unmatched EndUpdate does not stop the
            ' next BeginUpdate from holding events.
            _NoRaiseEvent -= 1
            If _NoRaiseEvent <= 0 Then
                _NoRaiseEvent = 0
                ' Compares through the byte ARGB, so changes smaller than one step per channel, or
                ' HSB changes that round to the same RGB, raise nothing.
                If _Oldtype <> Me.ColorType OrElse _OldArgb <> Me.RGBColor.ToArgb Then
                    RaiseEvent ColorChanged(Me)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Depth of nested BeginUpdate calls; events are held while it is above zero.
        ''' </summary>
        Private _NoRaiseEvent As Integer = 0
        Private _OldArgb As Integer
        Private _Oldtype As eColorType
        Private Sub RaiseChangedEvent()
            If _NoRaiseEvent <= 0 Then
                RaiseEvent ColorChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' Both forms are kept side by side; the one being written is the source, and the other is
        ''' rebuilt after each change.
        ''' </summary>
        Private _HSB As HSB
        Private _RGB As RGB

        ''' <summary>
        ''' Guard for the scaled getters: throws when the colour is in the other editable model or
        ''' None, and passes the value through for the matching model and for Auto, Transparent,
        ''' UseDefault and UseDefined. The exception message holds only the value.
        ''' </summary>
        Private Function ReturnCol(ByVal value As Short, ByVal restric As eColorType) As Short
            Select Case Me.ColorType
                Case eColorType.HSB
                    If restric <> eColorType.HSB Then Throw New ArgumentException(value.ToString)
                Case eColorType.RGB
                    If restric <> eColorType.RGB Then Throw New ArgumentException(value.ToString)
                Case eColorType.None
                    Throw New ArgumentException(value.ToString)
            End Select
            Return value
        End Function

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
        Public Property RGBRed() As Byte
            Get
                ' Scaled to 0..255 through Short; the implicit conversion rounds any fraction.
                Return ReturnCol(Me._RGB.R * 255, eColorType.RGB)
            End Get
            Set(ByVal Value As Byte)
                ' Byte divided by 255 gives the 0..1 channel; the Red setter applies the type
                ' check.
                Me.Red = Value / 255
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
       Public Property RGBGreen() As Byte
            Get
                Return ReturnCol(Me._RGB.G * 255, eColorType.RGB)
            End Get
            Set(ByVal Value As Byte)
                Me.Green = Value / 255
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
       Public Property RGBBlue() As Byte
            Get
                Return ReturnCol(Me._RGB.B * 255, eColorType.RGB)
            End Get
            Set(ByVal Value As Byte)
                Me.Blue = Value / 255
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
       Public Property HSBHue() As Short
            Get
                ' Hue in degrees 0..360; 0.5 reads as 180.
                Return ReturnCol(Me._HSB.H * 360, eColorType.HSB)
            End Get
            Set(ByVal Value As Short)
                Me.Hue = Value / 360
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
       Public Property HSBSaturation() As Byte
            Get
                ' Saturation on a 0..240 scale, so 0.5 reads as 120; brightness below uses the
                ' same scale.
                Return ReturnCol(Me._HSB.S * 240, eColorType.HSB)
            End Get
            Set(ByVal Value As Byte)
                Me.Saturation = Val(Value) / 240
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
       Public Property HSBBrightness() As Byte
            Get
                Return ReturnCol(Me._HSB.B * 240, eColorType.HSB)
            End Get
            Set(ByVal Value As Byte)
                Me.Brightness = Val(Value) / 240
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
        Public Property ColorType() As eColorType
            Get
                Return Me._ColorType
            End Get
            Set(ByVal Value As eColorType)
                ' Only a real change raises ColorChanged; switching to None also overwrites both
                ' forms with white, so the previous components are lost.
                If Me._ColorType <> Value Then
                    Me._ColorType = Value
                    If Value = eColorType.None Then
                        Me._HSB = New HSB(0, 1, 1)
                        Me._RGB = HSB2RGB(Me._HSB)
                    End If
                    Me.RaiseChangedEvent()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Called with a field of _RGB passed by reference, so the assignment updates the stored
        ''' channel before HSB is rebuilt from it. Values outside 0..1 are clamped.
        ''' </summary>
        Public Sub ChangeRGB(ByRef Component As Double, ByVal Value As Double)
            If Component <> Value Then
                Clamp01(Value)
                Component = Value
                Me._HSB = RGB2HSB(Me._RGB)
                Me.RaiseChangedEvent()
            End If
        End Sub

        ''' <summary>
        ''' Same pattern for _HSB; hue is clamped rather than wrapped, so 1.2 is stored as 1, the
        ''' same colour as 0.
        ''' </summary>
        Public Sub ChangeHSB(ByRef Component As Double, ByVal Value As Double)
            If Component <> Value Then
                Clamp01(Value)
                Component = Value
                Me._RGB = HSB2RGB(Me._HSB)
                Me.RaiseChangedEvent()
            End If
        End Sub

        <System.ComponentModel.Browsable(False)> _
        Public Property Red() As Double
            Get
                Return Me._RGB.R
            End Get
            Set(ByVal Value As Double)
                ' Channel writes are rejected unless the colour is in RGB mode, None included.
                If Me.ColorType <> eColorType.RGB Then Throw Err(eValueType.Red)
                Me.ChangeRGB(Me._RGB.R, Value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public Property Green() As Double
            Get
                Return Me._RGB.G
            End Get
            Set(ByVal Value As Double)
                If Me.ColorType <> eColorType.RGB Then Throw Err(eValueType.Green)
                Me.ChangeRGB(Me._RGB.G, Value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public Property Blue() As Double
            Get
                Return Me._RGB.B
            End Get
            Set(ByVal Value As Double)
                If Me.ColorType <> eColorType.RGB Then Throw Err(eValueType.Blue)
                Me.ChangeRGB(Me._RGB.B, Value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public Property Hue() As Double
            Get
                Return Me._HSB.H
            End Get
            Set(ByVal Value As Double)
                ' Only HSB colours accept writes through these three setters.
                If Me.ColorType <> eColorType.HSB Then Throw Err(eValueType.Hue)
                Me.ChangeHSB(Me._HSB.H, Value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public Property Saturation() As Double
            Get
                Return Me._HSB.S
            End Get
            Set(ByVal Value As Double)
                If Me.ColorType <> eColorType.HSB Then Throw Err(eValueType.Saturation)
                Me.ChangeHSB(Me._HSB.S, Value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public Property Brightness() As Double
            Get
                Return Me._HSB.B
            End Get
            Set(ByVal Value As Double)
                If Me.ColorType <> eColorType.HSB Then Throw Err(eValueType.Brightness)
                Me.ChangeHSB(Me._HSB.B, Value)
            End Set
        End Property

        <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
        Public Property RGBColor() As System.Drawing.Color
            Get
                ' Alpha is always opaque; channels are rounded to the nearest byte.
                Return System.Drawing.Color.FromArgb(255, CInt(Me._RGB.R * 255), CInt(Me._RGB.G * 255), CInt(Me._RGB.B * 255))
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' Wrapping the writes means the three component changes raise at most one
                ' ColorChanged.
                BeginUpdate()
                ' None is promoted to RGB so the incoming colour can be stored; for Auto,
                ' Transparent, UseDefault and UseDefined neither branch runs and the value is
                ' ignored.
                If Me.ColorType = eColorType.None Then Me.ColorType = eColorType.RGB
                Select Case Me.ColorType
                    Case eColorType.HSB
                        ' System.Drawing gives hue in degrees and saturation and brightness on
                        ' 0..1 with the same max/min midpoint model, so they map straight onto
                        ' this class's fields.
                        Me.Hue = Value.GetHue / 360
                        Me.Saturation = Value.GetSaturation
                        Me.Brightness = Value.GetBrightness
                    Case eColorType.RGB
                        Me.Red = Value.R / 255
                        Me.Green = Value.G / 255
                        Me.Blue = Value.B / 255
                End Select
                EndUpdate()
            End Set
        End Property

        Public Overrides Function ToString() As String
            Select Case Me._ColorType
                Case eColorType.RGB, eColorType.UseDefined
                    ' UseDefined shows its stored RGB components; HSB shows degrees and
                    ' percentages.
                    Return String.Format("RGB: {0}, {1}, {2}", CInt(Me._RGB.R * 255), CInt(Me._RGB.G * 255), CInt(Me._RGB.B * 255))
                Case eColorType.HSB
                    Return String.Format("HSB: {0}, {1}%, {2}%", CInt(Me._HSB.H * 360), CInt(Me._HSB.S * 100), CInt(Me._HSB.B * 100))
                Case eColorType.None
                    Return "(none)"
                Case eColorType.Auto
                    Return "(auto)"
                Case eColorType.Transparent
                    Return "(transparent)"
                Case eColorType.UseDefault
                    Return "(default)"
            End Select
        End Function

        ''' <summary>
        ''' Structures are value types, so the clone gets its own copies; the type is set last
        ''' through the property, which keeps the copied components because the reset only happens
        ''' when switching to None. Event handlers are not copied.
        ''' </summary>
        Public Function CloneValue() As UIColor
            CloneValue = New UIColor(eColorType.None)
            CloneValue._RGB = Me._RGB
            CloneValue._HSB = Me._HSB
            CloneValue.ColorType = Me.ColorType
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CloneValue()
        End Function

        ''' <summary>
        ''' Colours compare by type and opaque ARGB, so two colours are equal when their
        ''' byte-rounded RGB match, even if their HSB values differ slightly; a None colour never
        ''' equals a System.Drawing.Color.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Me Then Return True

            If TypeOf obj Is System.Drawing.Color Then
                If ColorType = eColorType.None Then Return False
                Dim col As System.Drawing.Color = CType(obj, System.Drawing.Color)
                Return (Me.RGBColor.ToArgb = col.ToArgb)
            End If

            If TypeOf obj Is UIColor Then
                Dim c As UIColor = CType(obj, UIColor)
                If Me.ColorType = c.ColorType Then
                    If Me.RGBColor.ToArgb = c.RGBColor.ToArgb Then Return True
                End If
                Return False
            End If

            Return False
        End Function

    End Class
End Namespace
