' Shared routines for attaching a scroll bar to an owner's control and for converting between live
' bars and definitions. SetHScrollbar and SetVScrollBar replace a caller's bar field in place
' through ByRef, dock the new bar on the bottom or right edge, trim the other bar so the two share
' the corner, and re-run the provider's setters so its stored settings reach the new bar. GetDef
' turns a live bar into a definition keyed by its registered type or name. VScrollBarByDef and
' HScrollBarByDef go the other way through Instancer.
Imports System.ComponentModel, Evvono

Namespace DLG.ScrollableContents
Public Class Helper
    ''' <summary>
    ''' The previous bar is removed from the owner's controls before the field is overwritten,
    ''' because afterwards the reference to it is gone. Passing Nothing only detaches the bar and
    ''' lets the vertical bar take back the full height.
    ''' </summary>
    Public Shared Sub SetHScrollbar(ByVal value As Base.HScrollbar, ByRef _ScrollBarH As Base.HScrollbar, ByRef _ScrollBarV As Base.VScrollbar, ByVal prov As Provider, ByVal owner As Base.Object.IClassProperties)
        If _ScrollBarH IsNot Nothing Then owner.BaseControl.Controls.Remove(_ScrollBarH)
        _ScrollBarH = value

        If value IsNot Nothing Then
            _ScrollBarH.Parent = owner.BaseControl

            _ScrollBarH.Properties._ReadOnly = True
            _ScrollBarH.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
            ' Docks the bar on the bottom edge; for a 150-high control and a 17-high bar, Top is
            ' 133.
            _ScrollBarH.Top = owner.BaseControl.Height - _ScrollBarH.Height
            _ScrollBarH.Left = 0

            ' Only whether a vertical bar exists is tested here, not whether it is visible.
            If _ScrollBarV IsNot Nothing Then
                _ScrollBarH.Width = owner.BaseControl.Width - _ScrollBarV.Width
                _ScrollBarV.Height = owner.BaseControl.Height - _ScrollBarH.Height
            Else
                _ScrollBarH.Width = owner.BaseControl.Width
            End If

            ' Each value is assigned to itself so that the provider's setter runs again. With
            ' setters like those in IClassProperties, this is what copies the stored settings onto
            ' the new bar, the range first.
            prov.HMaximum = prov.HMaximum
            prov.HMinimum = prov.HMinimum

            prov.HValue = prov.HValue
            prov.HLargeChange = prov.HLargeChange
            prov.HSmallChange = prov.HSmallChange
        ElseIf _ScrollBarV IsNot Nothing Then
            ' With no horizontal bar left, the vertical bar reclaims the bottom strip.
            _ScrollBarV.Height = owner.BaseControl.Height
        End If
    End Sub

    ''' <summary>
    ''' Mirror of SetHScrollbar for the right edge, with the horizontal bar's width trimmed instead.
    ''' </summary>
    Public Shared Sub SetVScrollBar(ByVal value As Base.VScrollbar, ByRef _ScrollBarV As Base.VScrollbar, ByRef _ScrollBarH As Base.HScrollbar, ByVal prov As Provider, ByVal owner As Base.Object.IClassProperties)
        If _ScrollBarV IsNot Nothing Then owner.BaseControl.Controls.Remove(_ScrollBarV)
        _ScrollBarV = value

        If value IsNot Nothing Then
            _ScrollBarV.Parent = owner.BaseControl

            _ScrollBarV.Properties._ReadOnly = True
            _ScrollBarV.Anchor = AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            ' For a 200-wide control and a 17-wide bar, Left is 183.
            _ScrollBarV.Left = owner.BaseControl.Width - _ScrollBarV.Width
            _ScrollBarV.Top = 0

            If _ScrollBarH IsNot Nothing Then
                _ScrollBarV.Height = owner.BaseControl.Height - _ScrollBarH.Height
                _ScrollBarH.Width = owner.BaseControl.Width - _ScrollBarV.Width
            Else
                _ScrollBarV.Height = owner.BaseControl.Height
            End If

            prov.VMaximum = prov.VMaximum
            prov.VMinimum = prov.VMinimum

            prov.VValue = prov.VValue
            prov.VLargeChange = prov.VLargeChange
            prov.VSmallChange = prov.VSmallChange
        ElseIf _ScrollBarH IsNot Nothing Then
            _ScrollBarH.Width = owner.BaseControl.Width
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing if bar is Nothing, if its BaseType is Nothing, if neither key is registered,
    ''' or if bar is not a scroll bar.
    ''' </summary>
    Public Shared Function GetDef(ByVal bar As Base.Object, ByVal prov As Provider) As Embedded.ScrollBar
        If bar IsNot Nothing Then
            Dim key As String = bar.Properties.BaseType
            ' The bar's BaseType is tried first as the registry key; the bar's Name is used only
            ' when BaseType is not a registered definition.
            If Not Instancer.Defs.Contains(key) Then key = bar.Properties.Name
            ' A bar whose BaseType is Nothing yields no definition, even when its Name is
            ' registered.
            If bar.Properties.BaseType IsNot Nothing AndAlso Instancer.Defs.Contains(key) Then
                If TypeOf bar Is Base.VScrollbar Then
                    Return New Embedded.VScrollbar(key, prov)
                ElseIf TypeOf bar Is Base.HScrollbar Then
                    Return New Embedded.HScrollbar(key, prov)
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' def.ToString is the key both for creating the bar and for finding the definition that
    ''' initializes it. A Nothing definition gives Nothing, so the caller's setter removes the bar.
    ''' </summary>
    Public Shared Function VScrollBarByDef(ByVal def As Embedded.VScrollbar) As Base.VScrollbar
        If def Is Nothing Then Return Nothing
        Dim bar As Base.VScrollbar = Instancer.GetNew(def.ToString)
        Instancer.InitObject(bar, Instancer.Defs(def.ToString))
        Return bar
    End Function

    ''' <summary>
    ''' Horizontal counterpart of VScrollBarByDef, using the same key for creation and
    ''' initialization.
    ''' </summary>
    Public Shared Function HScrollBarByDef(ByVal def As Embedded.HScrollbar) As Base.HScrollbar
        If def Is Nothing Then Return Nothing
        Dim bar As Base.HScrollbar = Instancer.GetNew(def.ToString)
        Instancer.InitObject(bar, Instancer.Defs(def.ToString))
        Return bar
    End Function
End Class
End Namespace
