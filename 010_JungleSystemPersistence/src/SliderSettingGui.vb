' Slider editor for an integer Setting that writes each scroll position straight back into the
' setting's string Value.
Imports System.Windows.Forms

Public Class SliderSettingGui
    Implements JungleSystemPersistence.SettingGui
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub Slider_Scroll(sender As Object, e As EventArgs) Handles Slider.Scroll
        Me.LblValue.Text = CStr(Me.Slider.Value)
        ' The bound setting changes while the user drags, with no separate commit step.
        Me._Setting.Value = CStr(Me.Slider.Value)
    End Sub
    Private _Setting As Setting
    Public Property Setting As Setting Implements JungleSystemPersistence.SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(value As Setting)
            _Setting = value
            ' The range is set before Value because a TrackBar rejects a value outside Minimum to
            ' Maximum, and the stored string must parse as an integer.
            Slider.Minimum = _Setting.MinValue
            Slider.Maximum = _Setting.MaxValue
            Slider.Value = CInt(_Setting.Value)
            Label1.Text = _Setting.Label
            LblValue.Text = CStr(Slider.Value)

        End Set
    End Property

    Public Sub RequestActivation() Implements JungleSystemPersistence.SettingGui.RequestActivation
        Me.ActiveControl = Me.Slider

    End Sub
End Class
