Imports DLG
Imports DLG.Base
Imports Evvono.ComponentModel
Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.Drawing
Imports Evvono.Windows.Forms

''' <summary>
''' The property jobs of the Dialog Resource tool: values edited on the selected controls, as the
''' Properties window sets them, saved and read back.
''' </summary>
Public Class PropertyJobTests

    <Fact>
    Public Sub EditedValuesComeBackAfterSaveAndReload()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim label As Label.ClassProperties = CType(d.Add(eBaseTypes.Label).Properties, Label.ClassProperties)
                   label.Text_String = "Hello"
                   label.Color_Normal = UIColor.FromRGB(10, 20, 30)
                   label.CustomProperties = New Evvono.Collections.CustomPropertyCollection(New CustomProperty() {New CustomProperty("Key", "Value")})
                   ResizeHandles.SelectObject(dialog)
                   Dim list As ListBox.ClassProperties = CType(d.Add(eBaseTypes.ListBox).Properties, ListBox.ClassProperties)
                   list.Lines = New String() {"one", "two"}
                   ResizeHandles.SelectObject(dialog)
                   Dim tabs As Tabbed.ClassProperties = CType(d.Add(eBaseTypes.Tabbed).Properties, Tabbed.ClassProperties)
                   tabs.Tabs = 2
                   Dim names As Entry() = {New Entry, New Entry}
                   names(0).Text = "First"
                   names(1).Text = "Second"
                   tabs.TabNamesArray = names
                   Dim labelName As String = label.Name, listName As String = list.Name, tabsName As String = tabs.Name
                   ' The texts are string-table IDs; the string table itself is the String Table tool's file.
                   Dim textID As Integer = label.Text, tabIDs As Integer() = names.Select(Function(e) e.ID).ToArray()
                   Assert.Equal("Hello", STR.Tool.String(textID))
                   Assert.NotEqual(tabIDs(0), tabIDs(1))
                   d.Save()
                   d.Close()

                   Dim again As New Dialogs(d.Folder)
                   Dim loaded As Control = CType(again.Open("Container1").Items(0), Control)
                   label = CType(CType(loaded.Controls(labelName), Base.Object).Properties, Label.ClassProperties)
                   Assert.Equal(textID, label.Text)
                   Assert.True(UIColor.FromRGB(10, 20, 30).Equals(label.Color_Normal))
                   Assert.Equal("Value", label.CustomProperties.ToArray().Single(Function(p) p.Name = "Key").Value)
                   list = CType(CType(loaded.Controls(listName), Base.Object).Properties, ListBox.ClassProperties)
                   Assert.Equal(New String() {"one", "two"}, list.Lines)
                   tabs = CType(CType(loaded.Controls(tabsName), Base.Object).Properties, Tabbed.ClassProperties)
                   Assert.Equal(tabIDs, tabs.TabNamesArray.Select(Function(e) e.ID).ToArray())
                   again.Close()
               End Sub)
    End Sub

End Class
