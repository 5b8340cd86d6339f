Imports System.ComponentModel
Imports DLG
Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.Drawing
Imports Evvono.Windows.Forms

''' <summary>
''' The rules the property jobs rest on: colours written as text and read back, refused names,
''' and where the Dialogs menu's format commands put the selected controls.
''' </summary>
Public Class PropertyRuleTests

    <Fact>
    Public Sub EveryColourTypeIsWrittenAsTextAndReadBack()
        ' The UIColor type converter turns colours into the text the Properties window shows and
        ' parses that text back.
        Dim conv As TypeConverter = TypeDescriptor.GetConverter(GetType(UIColor))
        ' The six colours cover both valued forms, RGB and HSB, and the four types that carry no
        ' colour value.
        Dim colours As UIColor() = {UIColor.FromRGB(255, 128, 0), UIColor.FromHSB(300, 0.5, 0.25), New UIColor(UIColor.eColorType.None), _
                                    New UIColor(UIColor.eColorType.Auto), New UIColor(UIColor.eColorType.Transparent), New UIColor(UIColor.eColorType.UseDefault)}
        For Each c As UIColor In colours
            Dim text As String = conv.ConvertToString(c)
            Dim back As UIColor = CType(conv.ConvertFromString(text), UIColor)
            ' The colour's text serves as the assert message, so a failing round trip names the
            ' form that broke.
            Assert.True(c.Equals(back), text)
        Next
        ' An RGB colour is written as "RGB: " followed by its three components.
        Assert.Equal("RGB: 255, 128, 0", conv.ConvertToString(colours(0)))
        ' The hue row the Properties window shows is in degrees, as typed.
        Assert.Equal(CShort(300), colours(1).HSBHue)
        Assert.Equal("(auto)", conv.ConvertToString(colours(3)))
        ' An empty string reads back as the None type rather than failing.
        Assert.Equal(UIColor.eColorType.None, CType(conv.ConvertFromString(""), UIColor).ColorType)
        ' A component of 300 lies outside the 0 to 255 range of a colour byte, so parsing throws
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() conv.ConvertFromString("RGB: 300, 0, 0"))
    End Sub

    <Fact>
    Public Sub AListBoxScrollBarKeepsTheMaximumTypedAndABarAttachedLaterTakesTheRangeAndPosition()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   Dim list As DLG.Base.ListBox.ClassProperties = CType(d.Add(eBaseTypes.ListBox).Properties, DLG.Base.ListBox.ClassProperties)
                   list.VScrollBar.Maximum = 40
                   Assert.Equal(40, list.VScrollBar.Maximum)
                   ' The maximum set through the list's VScrollBar property reaches the properties
                   ' of the attached bar control, ScrollBarV.
                   Assert.Equal(40, CType(list.ScrollBarV.Properties, DLG.Base.ScrollBar.IClassProperties).Maximum)
                   ' A range and position past a new bar's own 0..100 come onto the bar attached next.
                   list.VScrollBar.Maximum = 200
                   list.VScrollBar.Value = 150
                   list.HScrollBar.Maximum = 300
                   list.HScrollBar.Value = 250
                   ' Assigning each property to itself attaches a new bar, which then has to take
                   ' 200 and 150, and 300 and 250, from the settings kept on the list.
                   list.VScrollBar = list.VScrollBar
                   list.HScrollBar = list.HScrollBar
                   Dim v As DLG.Base.ScrollBar.IClassProperties = CType(list.ScrollBarV.Properties, DLG.Base.ScrollBar.IClassProperties)
                   Dim h As DLG.Base.ScrollBar.IClassProperties = CType(list.ScrollBarH.Properties, DLG.Base.ScrollBar.IClassProperties)
                   Assert.Equal(New Integer() {200, 150, 300, 250}, New Integer() {v.Maximum, v.Value, h.Maximum, h.Value})
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ANameTheDialogRefusesIsShownInThePropertiesWindow()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   Dim button As DLG.Base.Object = d.Add(eBaseTypes.Button)
                   Dim shown As New List(Of String)
                   UI.Answer("OK", shown)
                   ' "1" is typed as the button's name and refused.
                   d.Type("(Name)", "1")
                   ' The message box is titled with the property; Mono draws its text.
                   Assert.Equal("Name", Assert.Single(shown))
                   ' The refused name leaves the button with its old name.
                   Assert.Equal("Button1", button.Properties.Name)
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub SpacingAndCenteringPlaceTheSelectedControls()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   Dim edt As Editor = d.NewDialog()
                   Dim dialog As DLG.Base.Object = d.Add(eBaseTypes.Container)
                   CType(dialog, Control).Size = New Size(400, 300)
                   Dim labels As New List(Of Control)
                   ' Three labels are placed at 16, 56 and 200 on both axes, the third far from
                   ' the spacing the first two set.
                   For Each top As Integer In New Integer() {16, 56, 200}
                       ResizeHandles.SelectObject(dialog)
                       Dim label As DLG.Base.Object = d.Add(eBaseTypes.Label)
                       label.Properties.LocationTop = CStr(top)
                       label.Properties.LocationLeft = CStr(top)
                       labels.Add(CType(label, Control))
                   Next
                   For Each label As Control In labels
                       ' The first label is selected alone and the other two are added to that
                       ' selection.
                       ResizeHandles.SelectObject(CType(label, DLG.Base.Object), label IsNot labels(0))
                   Next
                   Click(edt.AdditionalMenu, "&Vertical Spacing", "&Make Equal")
                   Click(edt.AdditionalMenu, "&Center in Form", "&Horizontally")
                   ResizeHandles.DeselectAll()
                   ' Every gap takes the first one: 56 - (16 + 23) = 17.
                   Assert.Equal(New Integer() {16, 56, 96}, labels.Select(Function(l) l.Top).ToArray())
                   ' Centering gives the space left over to both sides with integer division: a
                   ' label 75 wide would go to (400 - 75) \ 2 = 162.
                   Assert.All(labels, Sub(l) Assert.Equal((400 - l.Width) \ 2, l.Left))
                   d.Close()
               End Sub)
    End Sub

End Class
