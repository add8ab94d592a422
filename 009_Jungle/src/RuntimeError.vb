''' <summary>Pops up an error the compiler or the running program reported.</summary>
Public Module RuntimeError

    Public Sub RuntimeError(ByVal text As String, ByVal caption As String)
        MessageBox.Show(StartUp.Padre, text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Module
