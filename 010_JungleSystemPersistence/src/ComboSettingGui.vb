Public Class ComboSettingGui
    Implements SettingGui

    ''' <summary>
    ''' Create a new ComboSettingsGui
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private _Setting As Setting
    ''' <summary>
    ''' The linked setting gui
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            ' _Setting is assigned before the items and Text change, because SelectedIndexChanged writes
            ' back into _Setting.
            _Setting = value
            Label1.Text = value.Label
            Combo.Items.Clear()
            ' OptionsList holds the allowed values separated by "|". For example, "Low|High" gives
            ' two items.
            For Each v As String In _Setting.OptionsList.Split("|")
                Combo.Items.Add(v)
            Next

            Combo.Text = _Setting.Value
        End Set
    End Property

#Region " Manage the Events on this control "


    
    Private Sub Combo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo.SelectedIndexChanged
        ' This also runs when the setter selects the stored value, writing that same text back.
        _Setting.Value = Combo.Text
    End Sub

#End Region

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = Combo
    End Sub
End Class
