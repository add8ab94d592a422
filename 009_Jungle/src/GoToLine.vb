''' <summary>
''' Dialog that asks for a line number and hands it back through the public Result field, which the
''' caller reads after the form closes. When shown, it focuses the numeric box, selects its text and
''' records its value in initial. OK stores the box's value in Result; Escape puts initial back into
''' Result and closes.
''' </summary>
Public Class GoToLine

    Private Sub ButOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOk.Click
        Result = Convert.ToInt32(LineNum.Value)
        Me.Close()
    End Sub

    Private Sub GoToLine_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape only marks the key handled here; the actual cancel happens in the KeyUp handler.
        If e.KeyChar = Chr(Keys.Escape) Then e.Handled = True
    End Sub

    Private Sub GoToLine_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.ActiveControl = LineNum
        initial = Convert.ToInt32(LineNum.Value) 'assuming that non-buggy numeric updown control ( always keeps its value within its min & max )
        LineNum.Select(0, LineNum.Text.Length)

    End Sub

    Public initial As Int32
    Public Result As Int32

    Private Sub GoToLine_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub GoToLine_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Result = initial
            Me.Close()
        End If
    End Sub
End Class
