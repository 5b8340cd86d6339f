Imports System.ComponentModel
Imports Evvono.Drawing

''' <summary>
''' The rules the property jobs rest on: colours written as text and read back.
''' </summary>
Public Class PropertyRuleTests

    <Fact>
    Public Sub EveryColourTypeIsWrittenAsTextAndReadBack()
        Dim conv As TypeConverter = TypeDescriptor.GetConverter(GetType(UIColor))
        Dim colours As UIColor() = {UIColor.FromRGB(255, 128, 0), UIColor.FromHSB(120, 0.5, 0.25), New UIColor(UIColor.eColorType.None), _
                                    New UIColor(UIColor.eColorType.Auto), New UIColor(UIColor.eColorType.Transparent), New UIColor(UIColor.eColorType.UseDefault)}
        For Each c As UIColor In colours
            Dim text As String = conv.ConvertToString(c)
            Dim back As UIColor = CType(conv.ConvertFromString(text), UIColor)
            Assert.True(c.Equals(back), text)
        Next
        Assert.Equal("RGB: 255, 128, 0", conv.ConvertToString(colours(0)))
        Assert.Equal("(auto)", conv.ConvertToString(colours(3)))
        Assert.Equal(UIColor.eColorType.None, CType(conv.ConvertFromString(""), UIColor).ColorType)
        Assert.Throws(Of ArgumentException)(Sub() conv.ConvertFromString("RGB: 300, 0, 0"))
    End Sub

End Class
