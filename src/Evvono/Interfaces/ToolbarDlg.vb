' Supplies a titlebar name and a toolbar icon, given as an ImageList plus an index into it.
Imports System.Windows.Forms

Namespace Interfaces
Public Interface ToolbarDlg
    ReadOnly Property TitlebarName() As String
    ReadOnly Property ToolbarIconImageList() As System.Windows.Forms.ImageList
    ReadOnly Property ToolbarIconImageIndex() As Integer
End Interface
End Namespace
