Public Class BrowserFind
    Private Sub ButSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSearch.Click
        ' When no tabbed document is active, nb stays Nothing and the handler carries on; the
        ' message appears only when the active document is not a NetBrowser.
        Dim nb As NetBrowser = Nothing
        If StartUp.Padre.DockingEngine.ActiveTabbedDocument IsNot Nothing Then
            nb = TryCast(StartUp.Padre.DockingEngine.ActiveTabbedDocument, NetBrowser)
            If nb Is Nothing Then
                MsgBox("There's no active html browser to search in.")
                Exit Sub
            End If
        End If
        StartUp.Padre.GetCodeControl()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Hiding rather than closing keeps this instance for the next time it is shown.
        Me.Hide()

    End Sub

    Private Sub TxtToFind_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtToFind.KeyPress
        ' Enter (character 13) runs the same path as clicking Search.
        If e.KeyChar = Chr(13) Then
            ButSearch.PerformClick()
        End If
    End Sub

    Private Sub TxtToFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtToFind.TextChanged
    End Sub
End Class
