' Serves as the base user control for document editors shown in tab pages, holding the owning
' Tool, a title and a saved flag. Derived editors set _Title and _Saved. Each change rewrites the
' tab caption, adding " *" while unsaved, and raises TitleChanged and CapabilitiesChanged so the
' host can update. Overridable members supply capabilities, actions and an extra menu.
Imports Crownwood.DotNetMagic.Controls
Imports Evvono.Windows.Forms

Namespace Interfaces
#Region "Actual Code"
Public Class Editor
	Inherits System.Windows.Forms.UserControl
	Implements IEditor

	Private ReadOnly l_Tool As Tool
	Private l_Title As String
	Private l_Saved As Boolean
	Private l_Document As TabPage

	Public Event HasBeenClosed(ByVal Editor As IEditor) Implements IEditor.HasBeenClosed
	Public Event CapabilitiesChanged(ByVal Editor As IEditor) Implements IEditor.CapabilitiesChanged
	Public Event TitleChanged(ByVal Editor As IEditor) Implements IEditor.TitleChanged

	Public Overridable Function IsCapableOf(ByVal Action As Tool.Action) As Boolean Implements IEditor.IsCapableOf
	End Function

	Public Overridable ReadOnly Property Saved() As Boolean Implements IEditor.Saved
		Get

		End Get
	End Property

	Public Overridable Function DoAction(ByVal Action As Tool.Action) As Boolean Implements IEditor.DoAction
	End Function

	Public Overridable Sub NotifyFocus(ByVal HaveFocus As Boolean) Implements IEditor.NotifyFocus
	End Sub

	Friend Sub New()
    End Sub

	''' <summary>
	''' Direct instances are refused outside design mode, so only subclasses pass a Tool here.
	''' </summary>
	Protected Friend Sub New(ByVal Tool As Tool)
        If Not DesignMode And Me.GetType Is GetType(Editor) Then _
        Throw New TypeLoadException("Class is considered as abstract")

        l_Tool = Tool
    End Sub


	''' <summary>
	''' Contain the name of the opened file or a explicit title
	''' </summary>
	Protected Property _Title() As String
		Get
			Return Me.l_Title
		End Get
		Set(ByVal Value As String)
			l_Title = Value
			' The marker follows the overridable Saved property, not the l_Saved field, so the
			' asterisk reflects whatever a derived editor's Saved reports.
			If Not TabPage Is Nothing Then TabPage.Text = l_Title & CType(IIf(Saved, "", " *"), String)
            RaiseEvent TitleChanged(Me)
		End Set
	End Property

	''' <summary>
	''' Retun the saved state of the current file
	''' </summary>
	Protected Property _Saved() As Boolean
		Get
			Return l_Saved
		End Get
		Set(ByVal Value As Boolean)
			l_Saved = Value
			' Reassigning the title rebuilds the tab caption with the new saved marker and raises
			' TitleChanged.
			_Title = l_Title
			InvokeCapabilitiesChanged()
		End Set
	End Property

	Protected Sub InvokeCapabilitiesChanged()
		RaiseEvent CapabilitiesChanged(Me)
	End Sub

    Public ReadOnly Property Title() As String Implements IEditor.Title
        Get
            Return l_Title
        End Get
    End Property


    Public Overridable Sub NotifyClosed() Implements IEditor.NotifyClosed
        RaiseEvent HasBeenClosed(Me)
    End Sub

    Public Sub NeedRefresh() Implements IEditor.NeedRefresh
        ' Needs the Tool given to the protected constructor; the parameterless one leaves it
        ' unset.
        _Tool.PleaseRefresh(Me)
    End Sub

    Public ReadOnly Property _Tool() As Tool Implements IEditor._Tool
        Get
            Return l_Tool
        End Get
    End Property

    Public Property TabPage() As TabPage Implements IEditor.TabPage
        Get
            Return l_Document
        End Get
        Set(ByVal Value As TabPage)
            l_Document = Value
        End Set
    End Property

	Public Overridable ReadOnly Property AdditionalMenu() As MenuCommand Implements IEditor.AdditionalMenu
		Get
            ' By default an editor adds no menu.
            Return Nothing
		End Get
	End Property
End Class
#End Region
End Namespace
