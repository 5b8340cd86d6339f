' Edits a UIColor in a drop-down through RGB and HSB track sliders, numeric boxes, a hex box, and
' tabs for no colour and the system types. The constructor seeds the RGB tracks from a copy of the
' incoming colour, removes the tabs the flags do not allow, and selects the tab that matches the
' colour's type. Track and box changes flow into SetSampleColor, which updates all six tracks, the
' swatch and the hex box, then writes into ColorValue and closes and reopens its update block.
' ColorValue stays inside an update block while the control is open, and the Leave handler closes
' it. When several objects are selected, the ColorChanged handler copies the colour to the same
' property on each of them.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel

Imports System.Reflection

Imports Evvono.Windows.Forms

Namespace Drawing.Design
    Friend Class UIColorEditorUI : Inherits UserControl

        ''' <summary>
        ''' While this is Nothing, SetSampleColor and the tab handlers change only the controls and
        ''' leave ColorValue alone.
        ''' </summary>
        Private Context As ITypeDescriptorContext
        ''' <summary>
        ''' The constructor replaces this with the caller's own instance, not a copy, so every edit
        ''' changes that object; EditValue returns a clone of it.
        ''' </summary>
        Public ColorValue As New UIColor(UIColor.eColorType.None)
        ''' <summary>
        ''' The colour types of the System tab, in the order of its list.
        ''' </summary>
        Private Shared ReadOnly SystemColorTypes As UIColor.eColorType() = {UIColor.eColorType.UseDefault, UIColor.eColorType.Auto, UIColor.eColorType.Transparent}

        ''' <summary>
        ''' Prop is the property named after the sender's component, so a red change also sets the
        ''' Red property of the green and blue tracks. The write happens only when that track's
        ''' value differs.
        ''' </summary>
        Private Sub Assign(ByRef Prop As System.Reflection.PropertyInfo, ByVal Track As ColorTrack, ByVal value As Double)
            If CType(Prop.GetValue(Track, Nothing), Double) <> value Then
                Prop.SetValue(Track, value, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Callers pass track Value properties as Target. Visual Basic passes a property ByRef by
        ''' reading it into a temporary and writing the temporary back after the call.
        ''' </summary>
        Private Shared Sub SetDouble(ByRef Target As Double, ByVal val As Double)
            If Target <> val Then
                Target = val
            End If
        End Sub

        Public Sub New(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal Color As UIColor, ByVal ColorFlags As UIColorEditor.eColorTypeFlags)
            Me.InitializeComponent()

            ' A Nothing value is edited as a None colour, and the edits go to that new instance.
            If Color Is Nothing Then Color = New UIColor(UIColor.eColorType.None)

            ' The copy supplies the starting track values, the system list index and the tab to
            ' select.
            Dim OldColor As UIColor = Color.CloneValue

            ColorValue = Color

            ColorValue.BeginUpdate()

            ' Removing the handler before adding it keeps this control from subscribing twice to
            ' the same colour.
            RemoveHandler ColorValue.ColorChanged, AddressOf Me.ColorValue_ColorChanged
            AddHandler ColorValue.ColorChanged, AddressOf Me.ColorValue_ColorChanged

            ' Track values are fractions from 0 to 1. Each assignment raises CTRGB_ValueChanged,
            ' which spreads the value to the other tracks and fills the numeric boxes.
            CTRed.Value = OldColor.Red
            CTGreen.Value = OldColor.Green
            CTBlue.Value = OldColor.Blue

            ' A tab is kept only when all the bits of its flag are set, which is why the If
            ' branches are empty.
            If (ColorFlags And UIColorEditor.eColorTypeFlags.HSB) = UIColorEditor.eColorTypeFlags.HSB Then
            Else
                ColorTab.TabPages.Remove(HSB)
            End If
            If (ColorFlags And UIColorEditor.eColorTypeFlags.RGB) = UIColorEditor.eColorTypeFlags.RGB Then
            Else
                ColorTab.TabPages.Remove(RGB)
            End If
            If (ColorFlags And UIColorEditor.eColorTypeFlags.None) = UIColorEditor.eColorTypeFlags.None Then
            Else
                ColorTab.TabPages.Remove(NONE)
            End If
            ' EditValue passes All when the property has no attribute. All is 1 Or 2 Or 4 = 7, and
            ' 7 And 8 = 0, so the System tab is removed.
            If (ColorFlags And UIColorEditor.eColorTypeFlags.System) = UIColorEditor.eColorTypeFlags.System Then
                ' IndexOf gives -1 when the colour is not a system type, which leaves no item
                ' selected.
                SystemTypes.SelectedIndex = Array.IndexOf(SystemColorTypes, OldColor.ColorType)
            Else
                ColorTab.TabPages.Remove(SYSCOLOR)
            End If

            ' Context is assigned only here, so the tab removals and track changes above cannot
            ' change ColorValue's type.
            Me.Context = context

            ' If the tab for the colour's type was removed, the selection stays on whichever tab
            ' the removals left.
            Select Case OldColor.ColorType
                Case UIColor.eColorType.HSB
                    If ColorTab.TabPages.Contains(HSB) Then
                        ColorTab.SelectedTab = HSB
                    End If
                Case UIColor.eColorType.RGB
                    If ColorTab.TabPages.Contains(RGB) Then
                        ColorTab.SelectedTab = RGB
                    End If
                Case UIColor.eColorType.None
                    If ColorTab.TabPages.Contains(NONE) Then
                        ColorTab.SelectedTab = NONE
                    End If
                Case UIColor.eColorType.UseDefault, UIColor.eColorType.Auto, UIColor.eColorType.Transparent
                    If ColorTab.TabPages.Contains(SYSCOLOR) Then
                        ColorTab.SelectedTab = SYSCOLOR
                    End If
            End Select

            ' Closing and reopening the update block flushes the setup and keeps the block open
            ' while the drop-down is shown.
            ColorValue.EndUpdate()

            ColorValue.BeginUpdate()

        End Sub

        Private Sub CTRGB_ValueChanged(ByVal sender As ColorTrack, ByVal value As Double) Handles CTBlue.ValueChanged, CTGreen.ValueChanged, CTRed.ValueChanged
            Dim Prop As System.Reflection.PropertyInfo = GetType(ColorTrack).GetProperty(sender.ColorComponent.ToString), ValueBox As TextBox
            Assign(Prop, CTRed, value)
            Assign(Prop, CTGreen, value)
            Assign(Prop, CTBlue, value)

            ' The swatch is updated only from the active tab. When SetSampleColor sets the RGB
            ' tracks from the HSB tab, it does not loop back through here.
            If ColorTab.SelectedTab Is RGB Then
                Me.SetSampleColor(UIColor.FromRGB(CTRed.Red, CTGreen.Green, CTBlue.Blue))
            End If

            Select Case sender.ColorComponent
                Case ColorGradient.eColorComponent.Blue
                    ValueBox = BlueValue
                Case ColorGradient.eColorComponent.Red
                    ValueBox = RedValue
                Case ColorGradient.eColorComponent.Green
                    ValueBox = GreenValue
                ' Only the three RGB components have a numeric box.
                Case Else
                    Exit Sub
            End Select
            ' This converts the fraction to the 0 to 255 scale, so 1.0 shows 255.
            ValueBox.Text = CInt(value * 255).ToString
            ValueBox.Refresh()
        End Sub

        Private Sub CTHSB_ValueChanged(ByVal sender As ColorTrack, ByVal value As Double) Handles CTBright.ValueChanged, CTSat.ValueChanged, CTHue.ValueChanged
            Dim Prop As System.Reflection.PropertyInfo = GetType(ColorTrack).GetProperty(sender.ColorComponent.ToString)
            Assign(Prop, CTHue, value)
            Assign(Prop, CTSat, value)
            Assign(Prop, CTBright, value)

            ' The HSB tracks also feed the swatch only while their own tab is active.
            If ColorTab.SelectedTab Is HSB Then
                Me.SetSampleColor(UIColor.FromHSB(CTHue.Hue, CTSat.Saturation, CTBright.Brightness))
            End If

            ' Hue is shown on a 0 to 360 scale and saturation and brightness on 0 to 240. For
            ' example, a hue of 0.5 shows 180 and a saturation of 0.25 shows 60.
            Select Case sender.ColorComponent
                Case ColorGradient.eColorComponent.Hue
                    HueValue.Text = CInt(value * 360).ToString
                    HueValue.Refresh()
                Case ColorGradient.eColorComponent.Saturation
                    SatValue.Text = CInt(value * 240).ToString
                    SatValue.Refresh()
                Case ColorGradient.eColorComponent.Brightness
                    BrightValue.Text = CInt(value * 240).ToString
                    BrightValue.Refresh()
            End Select
        End Sub

        ''' <summary>
        ''' Runs when the box loses focus, not per keystroke. The clamp must come before the Byte
        ''' conversion, which cannot hold less than 0 or more than 255.
        ''' </summary>
        Private Sub TxRGB_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles BlueValue.Leave, RedValue.Leave, GreenValue.Leave
            Dim Box As TextBox = sender
            If Val(Box.Text) > 255 Then
                Box.Text() = "255"
            End If
            If Val(Box.Text) < 0 Then Box.Text() = "0"

            Dim value As Byte = Val(Box.Text)

            ' The component is the name before "Value", so "RedValue" gives "Red". The boxes must
            ' keep this naming.
            Dim Component As String = Box.Name.Substring(0, Box.Name.IndexOf("Value"))

            Dim ColorObj As ColorTrack
            Select Case Component
                Case "Blue"
                    ColorObj = Me.CTBlue
                Case "Red"
                    ColorObj = Me.CTRed
                Case "Green"
                    ColorObj = Me.CTGreen
                Case Else
                    Exit Sub
            End Select

            ' Compared as the box shows the track, so leaving the box as shown leaves the track
            ' alone. A track at 0.5 shows CInt(127.5) = 128.
            If CInt(ColorObj.Value * 255) <> value Then
                ' Dividing a Byte by an integer with / gives a Double, so 128 becomes about 0.502.
                ColorObj.Value = value / 255
            End If

        End Sub

        ''' <summary>
        ''' This handler clamps each box to its own range, then rescales it to the track's 0 to 1
        ''' fraction.
        ''' </summary>
        Private Sub TxHSB_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles BrightValue.Leave, HueValue.Leave, SatValue.Leave
            Dim Box As TextBox = sender
            ' "HueValue", "SatValue" and "BrightValue" give "Hue", "Sat" and "Bright".
            Dim Component As String = Box.Name.Substring(0, Box.Name.IndexOf("Value"))

            Dim value As Integer
            Dim Range As Double
            Dim ColorObj As ColorTrack
            Select Case Component
                Case "Hue"
                    ColorObj = Me.CTHue
                    Range = 360
                    If Val(Box.Text) > 360 Then Box.Text() = "360"
                Case "Sat"
                    ColorObj = Me.CTSat
                    Range = 240
                    If Val(Box.Text) > 240 Then Box.Text() = "240"
                Case "Bright"
                    ColorObj = Me.CTBright
                    Range = 240
                    If Val(Box.Text) > 240 Then Box.Text() = "240"
                Case Else
                    Exit Sub
            End Select
            If Val(Box.Text) < 0 Then Box.Text() = "0"

            ' Val returns a Double, and assigning it to an Integer rounds it.
            value = Val(Box.Text())

            ' A box showing 180 with the hue track at 0.5 gives CInt(180) = 180, so the track is
            ' left unchanged.
            If CInt(ColorObj.Value * Range) <> value Then
                ColorObj.Value = value / Range
            End If

        End Sub
        Private Sub TxCOL_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim Box As TextBox = sender
            If Val(Box.Text) > 255 Then
                Box.Text() = "255"
            End If

            Dim Component As String = Box.Name.Substring(0, Box.Name.IndexOf("Value"))

            Dim value As Byte
            Dim ColorObj As ColorTrack
            Select Case Component
                Case "Hue"
                    ColorObj = Me.CTHue
                    If Val(Box.Text) > 360 Then Box.Text() = "360"
                Case "Sat"
                    ColorObj = Me.CTSat
                    If Val(Box.Text) > 240 Then Box.Text() = "240"
                Case Else
                    Exit Sub
            End Select

            value = Val(Box.Text())

            If Int(ColorObj.Value * 255) <> value Then
                ColorObj.Value = value / 255
            End If

        End Sub

        Private Overloads Sub SetSampleColor(ByVal c As UIColor)
            ' Setting the tracks below raises their handlers, which call back in here. The Static
            ' flag ends those nested calls at once.
            Static InSetSampleColor As Boolean = False
            If InSetSampleColor Then Exit Sub
            InSetSampleColor = True

            ColorSample.BackColor = c.RGBColor
            ColorSample.Refresh()

            ' All six tracks are set from c, so the RGB and HSB tabs stay in agreement whichever
            ' tab made the change.
            SetDouble(CTRed.Value, c.Red)
            SetDouble(CTGreen.Value, c.Green)
            SetDouble(CTBlue.Value, c.Blue)

            SetDouble(CTHue.Value, c.Hue)
            SetDouble(CTSat.Value, c.Saturation)
            SetDouble(CTBright.Value, c.Brightness)

            ' The hex box is written as RRGGBB. For example, red 1, green 0.5 and blue 0 give
            ' FF8000, because CInt(127.5) is 128, or hex 80.
            Me.HTMLValue.Text = String.Format("{0:X2}{1:X2}{2:X2}", CInt(c.Red * 255), CInt(c.Green * 255), CInt(c.Blue * 255))
            Me.HTMLValue.Refresh()

            ' Without a context, such as in standalone use, only the controls change.
            If Not Context Is Nothing Then

                ' The tab handlers pass ColorValue itself, and then there is nothing to copy.
                If Not c Is ColorValue Then
                    ColorValue.RGBColor = c.RGBColor
                End If

                ' This pushes the change out of the update block and opens a new one for later
                ' edits.
                ColorValue.EndUpdate()
                ColorValue.BeginUpdate()

            End If

            InSetSampleColor = False

        End Sub

        ''' <summary>
        ''' The last six characters are read as RRGGBB pairs from the right, so a leading "#" is
        ''' ignored.
        ''' </summary>
        Private Sub HTMLValue_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles HTMLValue.LostFocus
            Dim HTML As String = Me.HTMLValue.Text, B As Integer, G As Integer, R As Integer
            Try
                ' If parsing fails, Catch keeps the pairs read so far and the rest stay 0. For
                ' "12", B becomes 0x12 and the next Substring gets a start of -2 and throws, which
                ' leaves R and G at 0.
                B = CInt("&h" & HTML.Substring(HTML.Length - 2, 2))
                G = CInt("&h" & HTML.Substring(HTML.Length - 4, 2))
                R = CInt("&h" & HTML.Substring(HTML.Length - 6, 2))
            Catch
            End Try
            Dim c As UIColor = UIColor.FromRGB(R, G, B)
            ' Only the active tab's tracks are set, and their handlers then call SetSampleColor,
            ' which updates the rest. On the other two tabs the box is read-only.
            If Me.ColorTab.SelectedTab Is Me.RGB Then
                Me.CTRed.Value = c.Red
                Me.CTGreen.Value = c.Green
                Me.CTBlue.Value = c.Blue
            ElseIf Me.ColorTab.SelectedTab Is Me.HSB Then
                Me.CTHue.Value = c.Hue
                Me.CTSat.Value = c.Saturation
                Me.CTBright.Value = c.Brightness
            End If
        End Sub

        Private Sub ColorTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ColorTab.SelectedIndexChanged
            If Me.ColorTab.SelectedTab Is Me.RGB Then
                If Not Context Is Nothing Then Me.ColorValue.ColorType = UIColor.eColorType.RGB
                Me.HTMLValue.ReadOnly = False
            ElseIf Me.ColorTab.SelectedTab Is Me.HSB Then
                If Not Context Is Nothing Then Me.ColorValue.ColorType = UIColor.eColorType.HSB
                Me.HTMLValue.ReadOnly = False
            ElseIf Me.ColorTab.SelectedTab Is Me.NONE Then
                If Not Context Is Nothing Then Me.ColorValue.ColorType = UIColor.eColorType.None
                Me.HTMLValue.ReadOnly = True
            ElseIf Me.ColorTab.SelectedTab Is Me.SYSCOLOR Then
                ' The tab opens on its first type when the colour is of none of them.
                If SystemTypes.SelectedIndex < 0 Then SystemTypes.SelectedIndex = 0
                ' Because the index was forced to 0 or above on the line before, this array read
                ' is always in range.
                If Not Context Is Nothing Then Me.ColorValue.ColorType = SystemColorTypes(SystemTypes.SelectedIndex)
                Me.HTMLValue.ReadOnly = True
            End If

            ' Passing ColorValue repaints the controls from the colour under its new type.
            SetSampleColor(ColorValue)

        End Sub

        ''' <summary>
        ''' The chosen type keeps the colour's components, which are what it paints with.
        ''' </summary>
        Private Sub SystemTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SystemTypes.SelectedIndexChanged
            ' A selection of -1, which happens when the list is cleared, is ignored.
            If Not Context Is Nothing AndAlso SystemTypes.SelectedIndex >= 0 Then
                Me.ColorValue.ColorType = SystemColorTypes(SystemTypes.SelectedIndex)
                SetSampleColor(ColorValue)
            End If
        End Sub

        Private Sub UIColorEditorUI_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
            ' This closes the update block that the constructor and SetSampleColor leave open.
            ColorValue.EndUpdate()
        End Sub

        Private Sub ColorValue_ColorChanged(ByVal sender As UIColor)
            ' With a single selection, Instance is not an array and nothing is copied.
            If Not Me.Context.Instance Is Nothing AndAlso Me.Context.Instance.GetType.IsArray Then
                'get all the selected objects
                Dim NowObj As Object, ColorObj As Object
                'for each selected objects ...
                For Each NowObj In CType(Me.Context.Instance, Object())
                    'Don't update for the object being changed
                    If NowObj IsNot ColorValue Then
                        'Get the value of the property on the now object
                        ColorObj = NowObj.GetType.GetProperty(Context.PropertyDescriptor.Name).GetValue(NowObj, New Object() {})
                        'Assign the ColorValue
                        If TypeOf ColorObj Is UIColor Then
                            ' Each other object's colour takes the RGB value and then the type
                            ' inside its own update block. Property values that are not UIColor
                            ' are skipped.
                            Dim Color As UIColor = CType(ColorObj, UIColor)
                            Color.BeginUpdate()
                            Color.RGBColor = Me.ColorValue.RGBColor
                            Color.ColorType = ColorValue.ColorType
                            Color.EndUpdate()
                        End If
                    End If
                Next NowObj
            End If
        End Sub

    End Class
End Namespace
