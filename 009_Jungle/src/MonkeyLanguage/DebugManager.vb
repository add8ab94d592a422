' Keeps one debugger front end per connection. GetDebugger creates it on the first request, set to
' hide rather than dispose when closed, and returns that same instance afterwards. RemoveDebugger
' disposes it and drops the entry.
#Region "Imports"

Imports Jungle.Debug

#End Region

Namespace MonkeyLanguage
    Friend Class DebugManager


        Friend DebuggersList As New Dictionary(Of JungleConnection, DebugFrontEnd)

        Public Function GetDebugger(Connection As JungleConnection) As DebugFrontEnd
            If DebuggersList.ContainsKey(Connection) Then
                Return DebuggersList(Connection)
            End If
            Dim debugger = New DebugFrontEnd(Connection)
            DebuggersList.Add(Connection, debugger)
            debugger.CloseAction = TD.SandDock.DockControlCloseAction.HideDockControl

            Return debugger
        End Function

        Public Sub RemoveDebugger(connection As JungleConnection)
            If DebuggersList.ContainsKey(connection) Then
                With CType(DebuggersList(connection), TD.SandDock.DockControl)
                    ' This must be set before Close; otherwise the hide action set at creation
                    ' would keep the control alive.
                    .CloseAction = TD.SandDock.DockControlCloseAction.Dispose
                    .Close()
                End With
                DebuggersList.Remove(connection)
            End If
        End Sub

    End Class

End Namespace
