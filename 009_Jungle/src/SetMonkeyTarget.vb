''' <summary>
''' Dialog that fills TargetsList with the given targets and preselects the one equal to
''' SelectedTarget; if a name repeats, the last match wins. ButClose closes it with OK.
''' </summary>
Public Class SetMonkeyTarget

	Private Sub ButClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButClose.Click
		Me.DialogResult = DialogResult.OK
	End Sub

	Public Sub SetData(ByVal SelectedTarget As String, ByVal AvailableTargets As String())
		Dim i As Integer

		TargetsList.Items.Clear()
		i = 0
		For Each s As String In AvailableTargets
			TargetsList.Items.Add(s)
			If s = SelectedTarget Then TargetsList.SelectedIndex = i
			i += 1
		Next
	End Sub
End Class
