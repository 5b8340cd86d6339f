''' <summary>
''' The rules of the shared library's pieces (006) that the Database Table tool's editors go
''' through.
''' </summary>
Public Class EvvonoRuleTests

    <Fact>
    Public Sub ParenthesesAndBracesTypedInTheSchemaEditorsListLeaveItWorking()
        UI.Run(Sub()
                   Dim edt As DB.Editor = OpenTable(StartTools(ItemsMod()), "ITEMS")
                   Dim titles As New List(Of String)
                   Answers(titles, Sub(f)
                                      UI.FocusWindow(f)
                                      Dim list As ListBox = UI.Find(Of ListBox)(f, "MembersList")
                                      ' Bare, SendKeys reads ( as the start of a group and { as that
                                      ' of a key name.
                                      For Each key As String In New String() {"(", "{"}
                                          list.Focus()
                                          UI.SendText(list, key)
                                      Next
                                      UI.Find(Of Button)(f, "BtnOk").PerformClick()
                                  End Sub)
                   Click(edt.AdditionalMenu, "Edit Table schema...")
                   Assert.Equal(New String() {"Table ""ITEMS"" schema editor"}, titles.ToArray())
               End Sub)
    End Sub

End Class
