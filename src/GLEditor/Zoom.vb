Imports Evvono.Interfaces

''' <summary>
''' The docked Zoom window, shown and hidden from the View menu.
''' </summary>
Public Class Zoom
    Inherits UserControl
    Implements ToolbarDlg

    Public ReadOnly Property TitlebarName() As String Implements ToolbarDlg.TitlebarName
        Get
            Return "Zoom"
        End Get
    End Property

    Public ReadOnly Property ToolbarIconImageList() As ImageList Implements ToolbarDlg.ToolbarIconImageList
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ToolbarIconImageIndex() As Integer Implements ToolbarDlg.ToolbarIconImageIndex
        Get
            Return -1
        End Get
    End Property

End Class
