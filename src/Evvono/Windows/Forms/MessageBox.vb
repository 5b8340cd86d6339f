Namespace Windows.Forms
Partial Public Class MessageBox

    ''' <summary>
    ''' Shows the standard message box while the CBT hook watches, so that WndActivated can restyle
    ''' it. YesAllNoCancel shows Yes, No, Cancel and Help, which WndActivated relabels "Yes", "Yes to
    ''' All", "No" and "Cancel", giving the "Yes to All" button the result 1, that is All.
    ''' </summary>
    Private Function ShowInternal(ByVal text As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As System.Windows.Forms.MessageBoxIcon) As DialogResult
        m_IsYesAllNoCancel = (buttons = MessageBoxButtons.YesAllNoCancel)
        If m_IsYesAllNoCancel Then buttons = MessageBoxButtons.YesNoCancel
        Dim result As DialogResult = CType(System.Windows.Forms.MessageBox.Show(text, title, CType(buttons, System.Windows.Forms.MessageBoxButtons), icon, MessageBoxDefaultButton.Button1, 0, m_IsYesAllNoCancel), DialogResult)
        If m_IsYesAllNoCancel And result = DialogResult.OK Then Return DialogResult.All
        Return result
    End Function

End Class
End Namespace
