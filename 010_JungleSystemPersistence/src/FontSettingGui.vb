Imports System.Drawing.Text

''' <summary>
''' Font family editor: a list of the installed families, or with ShowEditorCompatible only the
''' fixed-pitch ones the code editor can use. The value is the family name.
''' </summary>
Public Class FontSettingGui
    Inherits UserControl
    Implements SettingGui

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Left, .Size = New Size(123, 22), .Text = "Label:"}
    Friend WithEvents Combo As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New()
        Controls.AddRange({Combo, Label1})
        Padding = New Padding(0, 0, 0, 3)
        Size = New Size(462, 25)
    End Sub

    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            _Setting = value
            Label1.Text = value.Label
            FillFonts()
        End Set
    End Property

    Private _ShowEditorCompatible As Boolean
    Public Property ShowEditorCompatible As Boolean
        Get
            Return _ShowEditorCompatible
        End Get
        Set(value As Boolean)
            _ShowEditorCompatible = value
            If _Setting IsNot Nothing Then FillFonts()
        End Set
    End Property

    ''' <summary>
    ''' Lists the families and selects the stored one; a stored name not installed stays listed
    ''' so it is not lost.
    ''' </summary>
    Private Sub FillFonts()
        Dim current As String = _Setting.Value
        Combo.Items.Clear()
        Using fonts As New InstalledFontCollection
            For Each f As FontFamily In fonts.Families
                If Not ShowEditorCompatible OrElse IsFixedPitch(f) Then Combo.Items.Add(f.Name)
            Next
        End Using
        If Not Combo.Items.Contains(current) Then Combo.Items.Add(current)
        Combo.SelectedItem = current
    End Sub

    Private Shared Function IsFixedPitch(f As FontFamily) As Boolean
        If Not f.IsStyleAvailable(FontStyle.Regular) Then Return False
        Using fo As New Font(f, 10)
            Return TextRenderer.MeasureText("iiii", fo).Width = TextRenderer.MeasureText("WWWW", fo).Width
        End Using
    End Function

    Private Sub Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Combo.SelectedIndexChanged
        _Setting.Value = Combo.Text
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = Combo
    End Sub
End Class
