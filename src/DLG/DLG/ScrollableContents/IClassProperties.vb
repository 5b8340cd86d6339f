' Abstract property layer for a pictured control that hosts up to two embedded scroll bars. It
' implements Provider by keeping each bar's range, value and step sizes in fields, so the settings
' outlive any particular bar. ScrollBarV and ScrollBarH hold the live bars and are hidden and not
' saved. VScrollBar and HScrollBar, which lack those attributes, expose the bars as definitions
' through Helper. Assigning a bar docks it, trims the other bar, and replays the stored fields
' onto it, range first. The VisibleChanged handlers keep the shared corner right when a bar is
' later shown or hidden.
Imports System.ComponentModel, Evvono.ComponentModel

Namespace DLG.ScrollableContents
Public MustInherit Class IClassProperties
    Inherits DLG.PicturedControl.IClassProperties
    Implements Provider

#Region "Properties"

    ' Vertical
    <Browsable(False), DontSave()> Public Overridable Property ScrollBarV() As Base.VScrollbar
        Get
            Return _ScrollBarV
        End Get
        Set(ByVal Value As Base.VScrollbar)
            ' The old bar is taken out of BaseControl's controls first. Overridable lets a
            ' subclass change this layout.
            If _ScrollBarV IsNot Nothing Then Me.BaseControl.Controls.Remove(_ScrollBarV)
            _ScrollBarV = Value

            If Value IsNot Nothing Then
                _ScrollBarV.Parent = Me.BaseControl

                _ScrollBarV.Properties._ReadOnly = True
                _ScrollBarV.Anchor = AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                _ScrollBarV.Left = Me.BaseControl.Width - _ScrollBarV.Width
                _ScrollBarV.Top = 0

                ' Only a visible horizontal bar takes its height off the vertical bar; a hidden
                ' one leaves the vertical bar at full height.
                If _ScrollBarH IsNot Nothing AndAlso _ScrollBarH.Visible Then
                    ' With both bars shown, each is shortened by the other's thickness so they
                    ' don't overlap in the corner. For a 200x150 panel with 17-pixel bars, the
                    ' vertical bar is 133 high and the horizontal bar is 183 wide.
                    _ScrollBarV.Height = Me.BaseControl.Height - _ScrollBarH.Height
                    _ScrollBarH.Width = Me.BaseControl.Width - _ScrollBarV.Width
                Else
                    _ScrollBarV.Height = Me.BaseControl.Height
                End If

                ' These setters forward the stored values to the new bar. Maximum and Minimum are
                ' applied first, so Value and the changes are checked against the stored range.
                VMaximum = _VMaximum
                VMinimum = _VMinimum

                VValue = _VValue
                VLargeChange = _VLargeChange
                VSmallChange = _VSmallChange
            ElseIf _ScrollBarH IsNot Nothing Then
                ' Removing the vertical bar gives the horizontal bar the full width again, for
                ' example 200 instead of 183.
                _ScrollBarH.Width = Me.BaseControl.Width
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new definition on each read through GetDef, or returns Nothing when no
    ''' key is registered. The setter creates a bar from the definition and passes it through
    ''' ScrollBarV, so docking and the replay of stored values apply. Assigning Nothing removes the
    ''' bar.
    ''' </summary>
    <EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), BaseObjectWanted(Evvono.ComponentModel.BaseTypes.eBaseTypes.VScrollbar), Evvono.ComponentModel.DisplayName("Vertical ScrollBar")> Public Property VScrollBar() As Embedded.VScrollbar
        Get
            Return Helper.GetDef(ScrollBarV, Me)
        End Get
        Set(ByVal Value As Embedded.VScrollbar)
            ScrollBarV = Helper.VScrollBarByDef(Value)
        End Set
    End Property

    ' Horizontal
    <Browsable(False), DontSave()> Public Overridable Property ScrollBarH() As Base.HScrollbar
        Get
            Return _ScrollBarH
        End Get
        Set(ByVal Value As Base.HScrollbar)
            ' Same sequence as the vertical setter, applied to the bottom edge; the vertical bar's
            ' height is trimmed instead of the horizontal bar's width.
            If _ScrollBarH IsNot Nothing Then Me.BaseControl.Controls.Remove(_ScrollBarH)
            _ScrollBarH = Value

            If Value IsNot Nothing Then
                _ScrollBarH.Parent = Me.BaseControl

                _ScrollBarH.Properties._ReadOnly = True
                _ScrollBarH.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
                ' For a 150-high panel and a 17-high bar, Top is 133.
                _ScrollBarH.Top = Me.BaseControl.Height - _ScrollBarH.Height
                _ScrollBarH.Left = 0

                ' A hidden vertical bar does not narrow the horizontal bar.
                If _ScrollBarV IsNot Nothing AndAlso _ScrollBarV.Visible Then
                    _ScrollBarH.Width = Me.BaseControl.Width - _ScrollBarV.Width
                    _ScrollBarV.Height = Me.BaseControl.Height - _ScrollBarH.Height
                Else
                    _ScrollBarH.Width = Me.BaseControl.Width
                End If

                HMaximum = _HMaximum
                HMinimum = _HMinimum

                HValue = _HValue
                HLargeChange = _HLargeChange
                HSmallChange = _HSmallChange
            ElseIf _ScrollBarV IsNot Nothing Then
                ' The vertical bar reclaims the bottom strip, for example 150 instead of 133.
                _ScrollBarV.Height = Me.BaseControl.Height
            End If
        End Set
    End Property

    ''' <summary>
    ''' Definition view of ScrollBarH; it works like VScrollBar but routes through HScrollBarByDef
    ''' and the ScrollBarH setter.
    ''' </summary>
    <EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), BaseObjectWanted(Evvono.ComponentModel.BaseTypes.eBaseTypes.HScrollbar), Evvono.ComponentModel.DisplayName("Horizontal ScrollBar")> Public Property HScrollBar() As Embedded.HScrollbar
        Get
            Return Helper.GetDef(ScrollBarH, Me)
        End Get
        Set(ByVal Value As Embedded.HScrollbar)
            ScrollBarH = Helper.HScrollBarByDef(Value)
        End Set
    End Property

#Region "Scroll Properties"

    ''' <summary>
    ''' Private, so it is reachable only through Provider. Reads always return Both, and an assigned
    ''' value is not stored.
    ''' </summary>
    Private Property AlwaysShowScroll() As Provider.eAlwaysShowScroll Implements Provider.AlwaysShowScroll
        Get
            Return Provider.eAlwaysShowScroll.Both
        End Get
        Set(ByVal Value As Provider.eAlwaysShowScroll)

        End Set
    End Property

    ' Horizontal 
    <Browsable(False)> Public Property HLargeChange() As Integer Implements Provider.HLargeChange
        Get
            Return _HLargeChange
        End Get
        Set(ByVal Value As Integer)
            ' Each horizontal setter writes to the live bar's properties when a bar exists, then
            ' stores the field. With no bar, the value waits in the field until a bar is assigned.
            ' If the write to the bar throws, the field keeps its old value, because the store
            ' comes second.
            If _ScrollBarH IsNot Nothing Then CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).LargeChange = Value
            _HLargeChange = Value
        End Set
    End Property

    <Browsable(False)> Public Property HMaximum() As Integer Implements Provider.HMaximum
        Get
            Return _HMaximum
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarH IsNot Nothing Then CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Maximum = Value
            _HMaximum = Value
        End Set
    End Property

    <Browsable(False)> Public Property HMinimum() As Integer Implements Provider.HMinimum
        Get
            Return _HMinimum
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarH IsNot Nothing Then CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Minimum = Value
            _HMinimum = Value
        End Set
    End Property

    <Browsable(False)> Public Property HSmallChange() As Integer Implements Provider.HSmallChange
        Get
            Return _HSmallChange
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarH IsNot Nothing Then CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).SmallChange = Value
            _HSmallChange = Value
        End Set
    End Property

    <Browsable(False)> Public Property HValue() As Integer Implements Provider.HValue
        Get
            Return _HValue
        End Get
        Set(ByVal Value As Integer)
            ' The field keeps the number as assigned; nothing here checks it against HMinimum or
            ' HMaximum.
            If _ScrollBarH IsNot Nothing Then CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Value = Value
            _HValue = Value
        End Set
    End Property

    ' Vertical 
    <Browsable(False)> Public Property VLargeChange() As Integer Implements Provider.VLargeChange
        Get
            Return _VLargeChange
        End Get
        Set(ByVal Value As Integer)
            ' The vertical setters follow the same order: write to _ScrollBarV when present, then
            ' store the field.
            If _ScrollBarV IsNot Nothing Then CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).LargeChange = Value
            _VLargeChange = Value
        End Set
    End Property

    <Browsable(False)> Public Property VMaximum() As Integer Implements Provider.VMaximum
        Get
            Return _VMaximum
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarV IsNot Nothing Then CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Maximum = Value
            _VMaximum = Value
        End Set
    End Property

    <Browsable(False)> Public Property VMinimum() As Integer Implements Provider.VMinimum
        Get
            Return _VMinimum
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarV IsNot Nothing Then CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Minimum = Value
            _VMinimum = Value
        End Set
    End Property

    <Browsable(False)> Public Property VSmallChange() As Integer Implements Provider.VSmallChange
        Get
            Return _VSmallChange
        End Get
        Set(ByVal Value As Integer)
            If _ScrollBarV IsNot Nothing Then CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).SmallChange = Value
            _VSmallChange = Value
        End Set
    End Property

    <Browsable(False)> Public Property VValue() As Integer Implements Provider.VValue
        Get
            Return _VValue
        End Get
        Set(ByVal Value As Integer)
            ' As with HValue, the stored value is not checked against the range here.
            If _ScrollBarV IsNot Nothing Then CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Value = Value
            _VValue = Value
        End Set
    End Property

#End Region

#End Region

#Region "Properties Vars"

    ''' <summary>
    ''' WithEvents moves the VisibleChanged handlers to whichever bar is currently assigned, and
    ''' detaches them when the field is set to Nothing.
    ''' </summary>
    Private WithEvents _ScrollBarH As Base.HScrollbar
    Private WithEvents _ScrollBarV As Base.VScrollbar

    ' Horizontal 
    Private _HLargeChange As Integer = 10
    ''' <summary>
    ''' These defaults give a range of 0 to 100, a small step of 1, a large step of 10 and a value
    ''' of 0. A bar receives them on assignment if they were never changed.
    ''' </summary>
    Private _HMaximum As Integer = 100
    Private _HMinimum As Integer = 0
    Private _HSmallChange As Integer = 1
    Private _HValue As Integer = 0

    ' Vertical 
    Private _VLargeChange As Integer = 10
    ''' <summary>
    ''' The vertical settings are kept apart from the horizontal ones, with the same defaults.
    ''' </summary>
    Private _VMaximum As Integer = 100
    Private _VMinimum As Integer = 0
    Private _VSmallChange As Integer = 1
    Private _VValue As Integer = 0

#End Region

    ''' <summary>
    ''' No bar is created here, so both bars stay Nothing until one is assigned.
    ''' </summary>
    Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
        MyBase.New(BaseObject, BaseType)
    End Sub

    ''' <summary>
    ''' Keeps the corner correct after assignment. For a 150-high panel with 17-high bars, the
    ''' vertical bar is 133 high while the horizontal bar is shown and 150 when it is hidden.
    ''' </summary>
    Private Sub _ScrollBarH_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ScrollBarH.VisibleChanged
        If _ScrollBarV IsNot Nothing Then
            If _ScrollBarH.Visible Then
                _ScrollBarV.Height = BaseControl.Height - _ScrollBarH.Height
            Else
                _ScrollBarV.Height = BaseControl.Height
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a 200-wide panel with 17-wide bars, the horizontal bar is 183 wide while the vertical
    ''' bar is shown and 200 when it is hidden.
    ''' </summary>
    Private Sub _ScrollBarV_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ScrollBarV.VisibleChanged
        If _ScrollBarH IsNot Nothing Then
            If _ScrollBarV.Visible Then
                _ScrollBarH.Width = BaseControl.Width - _ScrollBarV.Width
            Else
                _ScrollBarH.Width = BaseControl.Width
            End If
        End If
    End Sub
End Class
End Namespace
