' Adds scroll bars to the text control properties and acts as the ScrollableContents.Provider for
' them. The actual bar objects are held in ScrollBarV and ScrollBarH. These accept a bar only
' while Multiline is on, and turning Multiline off clears both. The designer edits the bars
' through VScrollBar and HScrollBar, which convert to and from embedded definitions via
' ScrollableContents.Helper. Range, step and position values for each direction are kept in local
' fields and also pushed to any attached bar, so they persist even when no bar is present.
Imports Evvono.Windows.Forms
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports System.Windows.Forms
Imports Evvono.ComponentModel
Imports Microsoft.VisualBasic

Namespace DLG.ScrollableTextControl
    ''' <summary>
    ''' Each scroll setting is mirrored between this object and the attached bar's own properties.
    ''' </summary>
    Public MustInherit Class IClassProperties
        Inherits TextControl.IClassProperties
        Implements ScrollableContents.Provider

        Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
        End Sub

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Behaviour)> _
        Public Overrides Property Multiline() As Boolean
            Get
                Return MyBase.Multiline
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Multiline = Value
                ' The flag is stored before the bars are cleared. The ScrollBarV and ScrollBarH
                ' setters accept Nothing whatever Multiline is, so the removal always reaches the
                ' helper. Turning Multiline on attaches no bar by itself; bars must be assigned
                ' again.
                If Value = False Then
                    ScrollBarV = Nothing
                    ScrollBarH = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' The attached vertical bar; it is passed to the helper and read by the V* setters to push
        ''' values to it.
        ''' </summary>
        Private _ScrollBarV As Base.VScrollbar
        <DontSave(), System.ComponentModel.Browsable(False)> _
        Public Property ScrollBarV() As Base.VScrollbar
            Get
                Return _ScrollBarV
            End Get
            Set(ByVal Value As Base.VScrollbar)
                ' A non-Nothing bar is ignored while Multiline is False, but Nothing always
                ' passes, so a bar can be removed at any time. Example: with Multiline False,
                ' assigning a bar leaves _ScrollBarV unchanged and raises no error.
                If Value Is Nothing Or Multiline Then
                    ' The helper receives the new bar, both current bars and this object in two
                    ' parameter positions; the field is not assigned directly here.
                    ScrollableContents.Helper.SetVScrollBar(Value, _ScrollBarV, _ScrollBarH, Me, Me)
                End If
            End Set
        End Property

        Private _ScrollBarH As Base.HScrollbar
        <DontSave(), System.ComponentModel.Browsable(False)> _
        Public Property ScrollBarH() As Base.HScrollbar
            Get
                Return _ScrollBarH
            End Get
            Set(ByVal Value As Base.HScrollbar)
                ' Same rule as ScrollBarV: only Nothing is accepted unless Multiline is True.
                If Value Is Nothing Or Multiline Then
                    ScrollableContents.Helper.SetHScrollbar(Value, _ScrollBarH, _ScrollBarV, Me, Me)
                End If
            End Set
        End Property

        <DisplayName("Vertical ScrollBar"), _
         BaseObjectWanted(BaseTypes.eBaseTypes.VScrollbar), _
         EnumCategory(EnumCategoryAttribute.eCategories.ScrollBars)> _
        Public Property VScrollBar() As Embedded.VScrollbar
            Get
                ' The designer sees Helper.GetDef of the attached bar rather than the bar itself.
                Return ScrollableContents.Helper.GetDef(ScrollBarV, Me)
            End Get
            Set(ByVal Value As Embedded.VScrollbar)
                ' Converts the edited definition into a bar and routes it through ScrollBarV, so
                ' designer edits also obey the Multiline rule.
                ScrollBarV = ScrollableContents.Helper.VScrollBarByDef(Value)
            End Set
        End Property

        <DisplayName("Horizontal ScrollBar"), _
         BaseObjectWanted(BaseTypes.eBaseTypes.HScrollbar), _
         EnumCategory(EnumCategoryAttribute.eCategories.ScrollBars)> _
        Public Property HScrollBar() As Embedded.HScrollbar
            Get
                Return ScrollableContents.Helper.GetDef(ScrollBarH, Me)
            End Get
            Set(ByVal Value As Embedded.HScrollbar)
                ' Horizontal counterpart of VScrollBar, routed through ScrollBarH for the same
                ' reason.
                ScrollBarH = ScrollableContents.Helper.HScrollBarByDef(Value)
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Scrolling)> _
        Public Property AlwaysShowScroll() As ScrollableContents.Provider.eAlwaysShowScroll Implements ScrollableContents.Provider.AlwaysShowScroll
            Get
                Return _AlwaysShowScroll
            End Get
            Set(ByVal Value As ScrollableContents.Provider.eAlwaysShowScroll)
                ' Stored only; nothing in this class acts on the value.
                _AlwaysShowScroll = Value
            End Set
        End Property

        Private _AlwaysShowScroll As ScrollableContents.Provider.eAlwaysShowScroll

        ''' <summary>
        ''' Starting scroll settings for each direction: large step 10, range 0 to 100, small step
        ''' 1, position 0. Because the fields live here, values set before any bar exists are kept.
        ''' </summary>
        Private _HLargeChange As Integer = 10
        Private _HMaximum As Integer = 100
        Private _HMinimum As Integer = 0
        Private _HSmallChange As Integer = 1
        Private _HValue As Integer = 0
        Private _VLargeChange As Integer = 10
        Private _VMaximum As Integer = 100
        Private _VMinimum As Integer = 0
        Private _VSmallChange As Integer = 1
        Private _VValue As Integer = 0

        Private _VScrollBar As Embedded.VScrollbar
        Private _HScrollBar As Embedded.HScrollbar

        <System.ComponentModel.Browsable(False)> _
        Public Property HLargeChange() As Integer Implements ScrollableContents.Provider.HLargeChange
            Get
                Return _HLargeChange
            End Get
            Set(ByVal Value As Integer)
                ' The value is pushed to the attached bar before it is stored locally, so if the
                ' bar's property setter throws, the local value stays unchanged. The cast requires
                ' the bar's Properties to be a Base.ScrollBar.IClassProperties. Example:
                ' HLargeChange = 20 with no horizontal bar only sets _HLargeChange to 20.
                If Not _ScrollBarH Is Nothing Then
                    CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).LargeChange = Value
                End If
                _HLargeChange = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property HMaximum() As Integer Implements ScrollableContents.Provider.HMaximum
            Get
                Return _HMaximum
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarH Is Nothing Then
                    CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Maximum = Value
                End If
                _HMaximum = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property HMinimum() As Integer Implements ScrollableContents.Provider.HMinimum
            Get
                Return _HMinimum
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarH Is Nothing Then
                    CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Minimum = Value
                End If
                _HMinimum = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property HSmallChange() As Integer Implements ScrollableContents.Provider.HSmallChange
            Get
                Return _HSmallChange
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarH Is Nothing Then
                    CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).SmallChange = Value
                End If
                _HSmallChange = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property HValue() As Integer Implements ScrollableContents.Provider.HValue
            Get
                Return _HValue
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarH Is Nothing Then
                    ' This class makes no range check, so a position outside HMinimum to HMaximum
                    ' is stored locally as given.
                    CType(_ScrollBarH.Properties, Base.ScrollBar.IClassProperties).Value = Value
                End If
                _HValue = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property VLargeChange() As Integer Implements ScrollableContents.Provider.VLargeChange
            Get
                Return _VLargeChange
            End Get
            Set(ByVal Value As Integer)
                ' The vertical setters follow the same push-then-store order as the horizontal
                ' ones, using _ScrollBarV.
                If Not _ScrollBarV Is Nothing Then
                    CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).LargeChange = Value
                End If
                _VLargeChange = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property VMaximum() As Integer Implements ScrollableContents.Provider.VMaximum
            Get
                Return _VMaximum
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarV Is Nothing Then
                    CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Maximum = Value
                End If
                _VMaximum = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property VMinimum() As Integer Implements ScrollableContents.Provider.VMinimum
            Get
                Return _VMinimum
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarV Is Nothing Then
                    CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Minimum = Value
                End If
                _VMinimum = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property VSmallChange() As Integer Implements ScrollableContents.Provider.VSmallChange
            Get
                Return _VSmallChange
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarV Is Nothing Then
                    CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).SmallChange = Value
                End If
                _VSmallChange = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property VValue() As Integer Implements ScrollableContents.Provider.VValue
            Get
                Return _VValue
            End Get
            Set(ByVal Value As Integer)
                If Not _ScrollBarV Is Nothing Then
                    ' No range check here either; when no vertical bar is attached, only _VValue
                    ' changes.
                    CType(_ScrollBarV.Properties, Base.ScrollBar.IClassProperties).Value = Value
                End If
                _VValue = Value
            End Set
        End Property
    End Class
End Namespace
