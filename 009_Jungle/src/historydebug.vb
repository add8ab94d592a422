''' <summary>
''' Each BulkTimer tick passes this form to Target.BulkDebug, and ticks are ignored while Target is
''' unset.
''' </summary>
Public Class historydebug

    Public Property Target As JumpManager

    Private Sub BulkTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BulkTimer.Tick
        If Target Is Nothing Then
            Return
        End If
        Target.BulkDebug(Me)
    End Sub


End Class
