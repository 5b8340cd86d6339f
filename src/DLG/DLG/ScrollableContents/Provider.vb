' Describes the scroll settings of a scrollable content area: which scrollbars always show, and
' each bar's range, position and step sizes, vertical and horizontal alike.
Namespace DLG.ScrollableContents
    Public Interface Provider
        'Get/Set properties
        Property AlwaysShowScroll() As eAlwaysShowScroll

        'Get/Set from ScrollBars
        Property VMinimum() As Integer
        Property VMaximum() As Integer
        Property VValue() As Integer

        Property VSmallChange() As Integer
        Property VLargeChange() As Integer

        Property HMinimum() As Integer
        Property HMaximum() As Integer
        Property HValue() As Integer

        Property HSmallChange() As Integer
        Property HLargeChange() As Integer

        ''' <summary>
        ''' Each member takes its value from System.Windows.Forms.ScrollBars, so a plain cast
        ''' converts either way; Both equals Horizontal Or Vertical.
        ''' </summary>
        Enum eAlwaysShowScroll
            None = System.Windows.Forms.ScrollBars.None
            Horizontal = System.Windows.Forms.ScrollBars.Horizontal
            Vertical = System.Windows.Forms.ScrollBars.Vertical
            Both = System.Windows.Forms.ScrollBars.Both
        End Enum

    End Interface
End Namespace
