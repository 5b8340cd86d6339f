' Pairs a slider (Tracker) with a ColorGradient so that one color component, chosen by
' ColorComponent, can be read and set as a Double scaled to the slider's range. Value reaches the
' chosen component by reflection through _DefProp, which has to be refreshed whenever the
' component changes. Slider moves flow back into Value, which updates the gradient and raises
' ValueChanged only when the number differs. The per-component properties write the gradient
' directly and move the slider only when they are the selected component.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection

Namespace Windows.Forms
Public Class ColorTrack

    Public Event ValueChanged(ByVal sender As ColorTrack, ByVal value As Double)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because Gradient exists only from then on; the enum name
        ' must match a ColorGradient property, or GetProperty yields Nothing and every use of
        ' Value fails.
        _DefProp = GetType(ColorGradient).GetProperty(Gradient.ColorComponent.ToString)

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            ' The child controls are set explicitly so their background follows the control's own.
            Me.Tracker.BackColor = Value
            Me.Padder.BackColor = Value
        End Set
    End Property

    Public Property ColorComponent() As Windows.Forms.ColorGradient.eColorComponent
        Get
            Return Gradient.ColorComponent
        End Get
        Set(ByVal Value As Windows.Forms.ColorGradient.eColorComponent)
            Gradient.ColorComponent = Value
            ' _DefProp is refreshed before the next line reads Me.Value, so the slider is placed
            ' for the new component rather than the old one.
            _DefProp = GetType(ColorGradient).GetProperty(Gradient.ColorComponent.ToString)
            Me.Tracker.Value = Me.Tracker.Maximum * Me.Value
        End Set
    End Property

    Public Property Red() As Double
        Get
            Return Gradient.Red
        End Get
        Set(ByVal Value As Double)
            Gradient.Red = Value
            ' Only the selected component drives the slider; e.g. with Maximum 100, setting Red to
            ' 0.25 while Red is selected moves it to 25.
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Red Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property

    Public Property Green() As Double
        Get
            Return Gradient.Green
        End Get
        Set(ByVal Value As Double)
            Gradient.Green = Value
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Green Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property

    Public Property Blue() As Double
        Get
            Return Gradient.Blue
        End Get
        Set(ByVal Value As Double)
            Gradient.Blue = Value
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Blue Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property

    Public Property Hue() As Double
        Get
            Return Gradient.Hue
        End Get
        Set(ByVal Value As Double)
            Gradient.Hue = Value
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Hue Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property

    Public Property Saturation() As Double
        Get
            Return Gradient.Saturation
        End Get
        Set(ByVal Value As Double)
            Gradient.Saturation = Value
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Saturation Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property

    Public Property Brightness() As Double
        Get
            Return Gradient.Brightness
        End Get
        Set(ByVal Value As Double)
            Gradient.Brightness = Value
            If Gradient.ColorComponent = ColorGradient.eColorComponent.Brightness Then Tracker.Value = Tracker.Maximum * Value
        End Set
    End Property


    ''' <summary>
    ''' Cached PropertyInfo of the ColorGradient property named after the current ColorComponent;
    ''' Value reads and writes the gradient through it.
    ''' </summary>
    Private _DefProp As PropertyInfo
    Public Property Value() As Double
        Get
            'Selects the property to modify, based on the ColorComponent
            Return _DefProp.GetValue(Gradient, Nothing)
        End Get
        Set(ByVal Value As Double)
            ' If setting Tracker.Value re-enters this setter through Tracker_ValueChanged, the
            ' value already matches here, so the loop ends and the event is raised once.
            If Me.Value <> Value Then
                _DefProp.SetValue(Gradient, Value, Nothing)
                Tracker.Value = Value * Tracker.Maximum
                RaiseEvent ValueChanged(Me, Me.Value)
            End If
        End Set
    End Property

    Private Sub Tracker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tracker.ValueChanged
        ' Turns the slider position into a fraction of its maximum, e.g. 50 of 100 gives 0.5.
        Me.Value = Tracker.Value / Tracker.Maximum
    End Sub

End Class
End Namespace
