Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.Drawing

''' <summary>
''' The rules of the shared library's colour pieces (006) that the Properties window of the Dialog
''' Resource tool goes through: the colour's drop-down editor.
''' </summary>
Public Class EvvonoRuleTests

    ''' <summary>
    ''' A label inside a container is the control whose Disabled Color row is edited, and typing
    ''' "RGB: 10, 20, 30" first gives the editor a known colour to start from.
    ''' </summary>
    <Fact>
    Public Sub TheColourEditorBoxesTakeOnlyTheirRange()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   d.Add(eBaseTypes.Label)
                   d.Type("Disabled Color", "RGB: 10, 20, 30")
                   Dim shown As New List(Of String)
                   d.DropDown("Disabled Color", Sub(editor)
                                                    ' A number below 0 left in a box reads as 0.
                                                    For Each name As String In New String() {"RedValue", "HueValue"}
                                                        Dim box As Control = UI.Find(Of Control)(editor, name)
                                                        box.Text = ""
                                                        UI.SendText(box, "-5")
                                                        ' Invoking the protected Control.OnLeave raises
                                                        ' Leave without moving focus, which is when the -5
                                                        ' left in the box is expected to turn into 0.
                                                        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, New Object() {EventArgs.Empty})
                                                        shown.Add(box.Text)
                                                    Next
                                                    Dim html As Control = UI.Find(Of Control)(editor, "HTMLValue")
                                                    html.Text = ""
                                                    ' The HTML box gets "0aGzf" and is expected to show
                                                    ' "0af": the G and z are dropped and the hex digits
                                                    ' are kept as they were sent.
                                                    UI.SendText(html, "0aGzf")
                                                    shown.Add(html.Text)
                                                End Sub)
                   Assert.Equal(New String() {"0", "0", "0af"}, shown.ToArray())
                   ' Red was 10 before the editor opened; afterwards the row's value, written as
                   ' text, reads red 0 while green and blue keep 20 and 30.
                   Assert.Equal("RGB: 0, 20, 30", ComponentModel.TypeDescriptor.GetConverter(GetType(UIColor)).ConvertToString(d.Row("Disabled Color").Value))
                   d.Close()
               End Sub)
    End Sub

End Class
