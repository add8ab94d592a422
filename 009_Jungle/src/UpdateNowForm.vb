''' <summary>Asks whether to download and install a newer build now.</summary>
Public Class UpdateNowForm

    ''' <summary>
    ''' Lite is the conversion of a Lite copy to the full build; otherwise it is an update to the
    ''' official version. Yes only when the user chose to update.
    ''' </summary>
    Public Shared Function AskUpdate(ByVal lite As Boolean) As MsgBoxResult
        Using f As New UpdateNowForm
            f.Text = StartUp.AppName & " update"
            If lite Then
                f.LblQuestion.Text = "The full version of " & StartUp.AppName & " is ready to be downloaded." & vbCrLf & "Download and install it now?"
            Else
                f.LblQuestion.Text = "A new version of " & StartUp.AppName & " is available" &
                    If(StartUp.OfficialVersion <> "", " (" & StartUp.OfficialVersion & ")", "") & "." & vbCrLf &
                    "Your version is " & JungleCore.Persistence.version & ". Download and install the update now?"
            End If
            Return If(f.ShowDialog(StartUp.Padre) = DialogResult.Yes, MsgBoxResult.Yes, MsgBoxResult.No)
        End Using
    End Function

End Class
