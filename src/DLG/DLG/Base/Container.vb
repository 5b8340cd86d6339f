' Provides a bordered panel for the design surface that, unlike the edit and combo controls,
' reports that it can hold other controls as well as be placed inside one. Its ClassProperties
' replaces the inherited-properties slot with this type's InheritedProperties. A mouse press is
' forwarded as DesignMouseDown, while mouse-up and click handling are suppressed.
Option Explicit
Option Strict

Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Imports Evvono.Drawing
Imports DLG.Instancer
Imports Evvono.ComponentModel.DisplayNameAttribute
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports Evvono.ComponentModel.BaseTypes

Namespace DLG.Base

''
' Implements the base Container DLG Control
' 
' @see Object.Base
Public Class Container : Inherits Windows.Forms.Panel : Implements DLG.Base.Object

#Region "Main"

    Public Sub New(ByVal BaseType As String)
        MyBase.New()
        _Properties = New ClassProperties(Me, BaseType)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        ' The background bitmap is read from the resources embedded for the Container type under
        ' the key $this.BackgroundImage.
        Me.BackgroundImage = CType(New System.Resources.ResourceManager(GetType(Container)).GetObject("$this.BackgroundImage"), System.Drawing.Bitmap)
    End Sub

#Region "InheritedProperties"

    ''' <summary>
    ''' Adds nothing of its own; it only passes the owning ClassProperties to the base.
    ''' </summary>
    Public Class InheritedProperties : Inherits [Object].IInheritedProperties

        Public Sub New(ByVal BaseProperties As ClassProperties)
            MyBase.New(BaseProperties)
        End Sub

    End Class

#End Region

#Region "ClassProperties"

    Public Class ClassProperties : Inherits [Object].IClassProperties

        Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
            ' Set after the base constructor so the InheritedProperties wrapper is bound to this
            ' property set.
            MyBase._InheritedProperties = New InheritedProperties(Me)
        End Sub

    End Class

#End Region

#End Region

#Region "IDesignable"

    Private _Properties As ClassProperties

    Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
        Get
            Return _Properties
        End Get
    End Property

    Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
        Get
            ' True lets the designer place other DLG controls inside this panel.
            Return True
        End Get
    End Property

    Public Event DesignMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements [Object].DesignMouseDown

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        RaiseEvent DesignMouseDown(Me, e)
    End Sub

    ''' <summary>
    ''' Declared Protected, so callers reach it only through the Object interface.
    ''' </summary>
    Protected Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        ' We want this control NOT to notify Mouse_Up appropriately,
        ' we want it to do nothing!
    End Sub


    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' Does Nothing, overrides possibility for generating a Click event
    End Sub
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Will not generate a Click event
    End Sub

#End Region

End Class

End Namespace
