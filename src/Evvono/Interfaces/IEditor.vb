' Contract for an editor shown in a TabPage. It reports its title, saved state and which
' Tool.Action values it can run, raises events when these change or when it closes, and takes
' calls about closing, focus and refresh.
Option Strict On
Namespace Interfaces
Public Interface IEditor

    Event TitleChanged(ByVal Editor As IEditor)
    Event HasBeenClosed(ByVal Editor As IEditor)
    Event CapabilitiesChanged(ByVal Editor As IEditor)

    ReadOnly Property Title() As String
    ReadOnly Property Saved() As Boolean

    ReadOnly Property _Tool() As Tool 'identifies our underlying tool object

    Function IsCapableOf(ByVal Action As Tool.Action) As Boolean
    Function DoAction(ByVal Action As Tool.Action) As Boolean

    Sub NotifyClosed()
    Sub NotifyFocus(ByVal HaveFocus As Boolean)

    Sub NeedRefresh()

    ReadOnly Property AdditionalMenu() As Evvono.Windows.Forms.MenuCommand 'for adding custom menus

    Property TabPage() As Crownwood.DotNetMagic.Controls.TabPage

End Interface
End Namespace
