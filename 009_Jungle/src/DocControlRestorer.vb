' Keeps a dock control and its close action from Save, so Restore can reopen it as an on-screen
' selected document and reapply that action; Save must come first.
Imports TD.SandDock

Public Class DocControlRestorer

    Private internalControl As DockControl
    Private CloseAction As DockControlCloseAction

    Public Sub New()

    End Sub

    Public Sub Save(ByVal Control As DockControl)
        internalControl = Control
        CloseAction = Control.CloseAction
    End Sub

    Public Sub Restore()
        internalControl.OpenDocument(WindowOpenMethod.OnScreenSelect)
        internalControl.CloseAction = CloseAction
    End Sub

    Friend Function Control() As DockControl
        Return internalControl
    End Function

End Class
