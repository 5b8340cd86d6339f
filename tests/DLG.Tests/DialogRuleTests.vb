Imports System.Xml
Imports DLG
Imports Evvono.ComponentModel.BaseTypes

''' <summary>
''' The rules the dialog jobs rest on: the order definitions are written in, unique names, and which
''' children a dialog refuses.
''' </summary>
Public Class DialogRuleTests

    <Fact>
    Public Sub DefinitionsAreWrittenAfterTheDefinitionsTheyUse()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Frame)
                   ' Items(0) is the top object, so this names the definition written at the next
                   ' Save.
                   CType(d.Editor.Items(0), Base.Object).Properties.Name = "Zeta"
                   d.Save()
                   d.NewDialog()
                   ' Alpha is built on Zeta, and Beta, a container holding an Alpha, is built
                   ' after both.
                   d.Add(eBaseTypes.Frame, "Zeta")
                   CType(d.Editor.Items(0), Base.Object).Properties.Name = "Alpha"
                   d.Save()
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   d.Add(eBaseTypes.Frame, "Alpha")
                   CType(d.Editor.Items(0), Base.Object).Properties.Name = "Beta"
                   d.Save()
                   Dim doc As New XmlDocument
                   doc.Load(d.File)
                   ' Each definition is written after those it uses, so the file reads Zeta,
                   ' Alpha, Beta whatever the names' alphabetical order.
                   Assert.Equal(New String() {"Zeta", "Alpha", "Beta"}, doc.SelectNodes("/RESOURCES/OBJECT/NAME").Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray())
                   ' The first user is given as a dotted path: the dialog's name in lower case,
                   ' then the child's own name as it stands, here the instance named Alpha1 after
                   ' its type.
                   Assert.Equal("beta.Alpha1", DefinitionDependenciesSorter.FindFirstDependentOf(Instancer.Defs, "Alpha"))
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ADefinitionUsedInsideAChildOrByAChildsPropertyHasItsUserFound()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Frame)
                   d.Save()
                   d.NewDialog()
                   d.Add(eBaseTypes.Label)
                   d.Save()
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim frame As Base.Object = d.Add(eBaseTypes.Frame)
                   ' A frame of type Frame1 nested in the dialog's own frame, so the use of Frame1
                   ' sits two levels down.
                   Dim inner As Base.Object = d.Add(eBaseTypes.Frame, "Frame1")
                   ' Reselecting the dialog makes it the target, so the list goes into the dialog
                   ' and not into the inner frame.
                   Evvono.Windows.Forms.ResizeHandles.SelectObject(dialog)
                   Dim list As Base.Object = d.Add(eBaseTypes.ListBox)
                   ' The list's Item Type property refers to the Label1 definition, a use through
                   ' a property rather than through a child.
                   d.Type("Item Type", "Label1")
                   d.Save()
                   ' Outer segments are lower-cased and the last keeps its case.
                   Assert.Equal("container1." & frame.Properties.Name.ToLower & "." & inner.Properties.Name, DefinitionDependenciesSorter.FindFirstDependentOf(Instancer.Defs, "Frame1"))
                   ' A use through a property ends the path with the property's label, its space
                   ' replaced by an underscore.
                   Assert.Equal("container1." & list.Properties.Name.ToLower & ".Item_Type", DefinitionDependenciesSorter.FindFirstDependentOf(Instancer.Defs, "Label1"))
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub NamesAreMadeUniqueIgnoringCaseByTheirTrailingNumber()
        Dim name As String = "Button1"
        ' Names clash ignoring case, and the trailing number is raised past every taken one:
        ' button1 and BUTTON2 are taken, so Button1 becomes Button3.
        Instancer.UniqueName(name, New String() {"button1", "BUTTON2"})
        Assert.Equal("Button3", name)
        name = "Label9"
        ' The number grows past its width: Label9 becomes Label10.
        Instancer.UniqueName(name, New String() {"label9"})
        Assert.Equal("Label10", name)
        name = "Other"
        ' A name that clashes with nothing comes back unchanged.
        Instancer.UniqueName(name, New String() {"label9"})
        Assert.Equal("Other", name)
    End Sub

    <Fact>
    Public Sub ChildNamesStayUniqueInTheirContainerAndDialogNamesAmongDialogs()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   d.Save()
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   ' Container1 is already a saved dialog, so the new dialog takes the next
                   ' number.
                   Assert.Equal("Container2", dialog.Properties.Name)
                   Dim a As Base.Object = d.Add(eBaseTypes.Button)
                   ' Reselecting the dialog makes b a sibling of a, the case where the names must
                   ' differ.
                   Evvono.Windows.Forms.ResizeHandles.SelectObject(dialog)
                   Dim b As Base.Object = d.Add(eBaseTypes.Button)
                   Assert.Equal("Button1", a.Properties.Name)
                   Assert.Equal("Button2", b.Properties.Name)
                   Dim shown As New List(Of String)
                   UI.Answer("OK", shown)
                   ' A name differing only in case clashes with a sibling; a message comes,
                   ' answered OK, the name stays Button2 and no exception is thrown.
                   b.Properties.Name = "BUTTON1"
                   Assert.Single(shown)
                   Assert.Equal("Button2", b.Properties.Name)
                   ' Dialog names are compared with other dialogs ignoring case, and here a clash
                   ' throws.
                   Assert.Throws(Of ArgumentException)(Sub() dialog.Properties.Name = "container1")
                   ' Names beginning with a digit are refused with an exception.
                   Assert.Throws(Of ArgumentException)(Sub() dialog.Properties.Name = "1")
                   Assert.Throws(Of ArgumentException)(Sub() b.Properties.Name = "2nd button")
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ADialogRefusesAChildOfItsOwnType()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   d.Save()
                   Dim shown As New List(Of String)
                   UI.Answer("OK", shown)
                   ' Container1 is open in this editor, so adding a Container1 into it is refused
                   ' with one message, and the editor still holds only the dialog.
                   d.Add(eBaseTypes.Container, "Container1")
                   Assert.Single(shown)
                   Assert.Single(d.Editor.Items)
                   ' A dialog derived from it may hold one: that nests nothing in itself.
                   d.NewDialog()
                   d.Add(eBaseTypes.Container, "Container1")
                   d.Add(eBaseTypes.Container, "Container1")
                   ' Both the derived dialog and the instance inside it have Container1 as their
                   ' base type.
                   Assert.Equal(2, d.Editor.Items.Count(Function(o) o.Properties.BaseType = "Container1"))
                   ' Nor one holding it, which would nest it in itself through the other.
                   d.NewDialog()
                   Dim holder As Base.Object = d.Add(eBaseTypes.Container)
                   d.Add(eBaseTypes.Container, "Container1")
                   d.Save()
                   d.Close()
                   Dim again As New Dialogs(d.Folder)
                   again.Open("Container1")
                   UI.Answer("OK", shown)
                   ' Adding the holder into Container1 is refused; the count reaches two because
                   ' shown still holds the first refusal's message.
                   again.Add(eBaseTypes.Container, holder.Properties.Name)
                   Assert.Equal(2, shown.Count)
                   Assert.Single(again.Editor.Items)
                   again.Close()
               End Sub)
    End Sub

End Class
