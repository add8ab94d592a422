''' <summary>
''' Runs a step-by-step install dialog. The caller passes text and a step kind to UpdateStatus,
''' which resets the controls, adjusts them for that kind, and then pumps window messages until a
''' click on ButYes or ButNo clears the shared waiting flag. It returns False only when No was
''' clicked. The Wait and Execute kinds clear waiting at once, so those calls return without
''' blocking.
''' </summary>
Public Class InstallDialog

    Enum InstallDialogStatusKind
        Msg ' No return type just popup the message
        Ask ' Rechieve the return type (yes / no)
        Finish ' Finish the process
        Wait ' Wait for a update
        Execute
    End Enum


    Friend waiting As Boolean = False
    Private canceled As Boolean = False
    Public Function UpdateStatus(ByVal text As String, ByVal kind As InstallDialogStatusKind) As Boolean

        Info.Text = text
        PBar.Visible = False
        ButNo.Enabled = False
        ButYes.Text = "Next >>"
        ButYes.Enabled = True
        ConsoleTxt.Visible = False
        waiting = True

        Select Case kind
            Case InstallDialogStatusKind.Execute
                waiting = False
                ConsoleTxt.Text = ""
            Case InstallDialogStatusKind.Finish

                ButYes.Text = "Finish"

            Case InstallDialogStatusKind.Ask

                ButNo.Enabled = True

            Case InstallDialogStatusKind.Wait

                PBar.Visible = True
                ButYes.Enabled = False
                waiting = False
                canceled = False

            Case InstallDialogStatusKind.Msg

        End Select

        ' DoEvents lets the button clicks be handled while this loop spins; without it the dialog
        ' would freeze.
        While waiting
            My.Application.DoEvents()
        End While

        ' For example, an Ask step followed by a No click sets canceled to True, so this returns
        ' False.
        Return Not canceled

    End Function

    Private Sub ButYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButYes.Click
        canceled = False
        waiting = False
        ButNo.Enabled = False
        ButYes.Enabled = False
    End Sub

    Private Sub ButNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButNo.Click
        canceled = True
        waiting = False
        ButNo.Enabled = False
        ButYes.Enabled = False
    End Sub

    Public Sub New(ByVal ower As Form, ByVal tittle As String)
        Me.Owner = ower
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont

        ' This call is required by the designer.
        InitializeComponent()
        Me.Owner = ower

        ' Add any initialization after the InitializeComponent() call.
        Header.Text = tittle
        ' ower must not be Nothing, or reading ower.Icon throws.
        Me.Icon = ower.Icon
    End Sub

End Class
