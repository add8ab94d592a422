' Shows a modal wait dialog while an Action runs on a background Task, with a text and an optional
' image. The constructor scales the form's size by the screen DPI relative to 96 and shifts the
' form so its centre stays in place. ProcessWaiter starts the task and then blocks in ShowDialog.
' A timer tick closes the dialog once the task has finished. A fault in the task is rethrown to
' the caller after the dialog has been disposed.
Imports System.Windows.Forms

Public Class RunTimeMessage

    Public DPIScaling As System.Drawing.SizeF

    Private waitTask As System.Threading.Tasks.Task

    Public Sub New(ByVal FormOwner As Form)
        MyBase.New()
        InitializeComponent()
        Me.Font = Drawing.SystemFonts.MessageBoxFont 'so fonts look more in place.

        Owner = FormOwner

        Static f As Boolean = False

        If Not f Then
            Dim g As System.Drawing.Graphics = CreateGraphics()
            ' The scale is DPI divided by 96. For example, 144 DPI gives a factor of 1.5.
            DPIScaling = New SizeF(g.DpiX / 96, g.DpiY / 96)
            g.Dispose()
            f = True
        End If

        Dim OldSize As System.Drawing.Size = Me.Size()
        ' At a factor of 1.5, a 400x200 form becomes 600x300.
        Me.Size() = New Size(Me.Size.Width * DPIScaling.Width, Me.Size.Height * DPIScaling.Height)

        FootPanel.Height *= DPIScaling.Height

        Dim HeightDifference As Integer = Me.Size.Height - OldSize.Height
        ' Moving the form up by half the growth keeps its centre in place. For example, 100 pixels
        ' of growth moves it up 50.
        Me.Top -= HeightDifference / 2

        Dim WidthResult As Integer = Me.Size.Width - OldSize.Width
        Me.Left -= WidthResult / 2


        Try
            If Owner IsNot Nothing Then
                Me.Icon = Owner.Icon
            End If
        Catch
        End Try
    End Sub
    Public Shared Sub ProcessWaiter(parent As System.Windows.Forms.Form,
                                          text As String,
                                          myAction As Action,
                                          Optional image As System.Drawing.Image = Nothing)
        Dim rt As New RunTimeMessage(parent)
        rt.Info.Text = text
        ' The task is started before ShowDialog so the action runs while the modal loop keeps the
        ' dialog responsive.
        rt.waitTask = New System.Threading.Tasks.Task(myAction)
        rt.waitTask.Start()
        If image IsNot Nothing Then
            rt.Image.Image = image
        End If
        Try
            rt.ShowDialog()
        Finally
            ' The timer is stopped before disposal so no tick reaches a disposed form.
            rt.ModalTimerChecker.Stop()
            rt.Dispose()
        End Try
        If rt.waitTask.IsFaulted Then
            ' Task.Exception is an AggregateException that wraps the action's original error.
            Throw rt.waitTask.Exception
        End If
    End Sub

    Private Sub ModalTimerChecker_Tick(sender As System.Object, e As System.EventArgs) Handles ModalTimerChecker.Tick
        ' The dialog closes once the task has ended, whether it ran to completion or faulted.
        If waitTask IsNot Nothing AndAlso (waitTask.IsCompleted Or waitTask.IsFaulted Or waitTask.IsFaulted) Then
            Close()
        End If
    End Sub
End Class
