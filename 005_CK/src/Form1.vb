''' <summary>
''' Copies the track bar's position into the progress bar on every scroll.
''' </summary>
Public Class Form1

    Private Sub TrackBar1_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar1.Scroll
        CkProgressBar1.Value = TrackBar1.Value
    End Sub
End Class
