Imports System.ComponentModel

Namespace Windows.Forms
Public Enum MessageBoxButtons
    OK
    OKCancel
    AbortRetryIgnore
    YesNoCancel
    YesNo
    RetryCancel
    YesAllNoCancel
End Enum

''' <summary>
''' Values 0 to 7 match System.Windows.Forms.DialogResult.
''' </summary>
Public Enum DialogResult
    Abort = 3
    Cancel = 2
    Ignore = 5
    No = 7
    None = 0
    OK = 1
    Retry = 4
    Yes = 6
    ''' <summary>
    ''' Help and All share the value 9, so they compare equal and a stored 9 cannot tell them apart.
    ''' </summary>
    Help = 9
    All = 9
End Enum

<Flags(), Editor(GetType(Design.RelativeDimensionsEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Enum RelativeDimensions
    None = 0
    ''' <summary>
    ''' The bits are Top 1, Height 2, Left 4 and Width 8, so Left Or Width gives 12.
    ''' </summary>
    Left = 1 << 2
    Top = 1 << 0
    Width = 1 << 3
    Height = 1 << 1
End Enum
End Namespace
