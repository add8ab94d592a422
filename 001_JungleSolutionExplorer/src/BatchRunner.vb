' Runs a project's enabled pre-build commands one after another on a background thread and reports
' each command's output, errors and exit code as events. AsyncExecute first publishes project
' values as process environment variables, then starts ThreadedProcessList, which calls
' RunACommand for each command and polls the returned TReader until it stops reading. RunACommand
' expands %NAME% placeholders from the environment and launches the command either as a process or
' through cmd. Every event is raised through TReader.SyncControl.Invoke, so handlers run on that
' control's thread.
Imports System.Threading
Imports System.Diagnostics
Imports JungleCore

Public Class BatchRunner

    Public Event NewOutput(sender As BatchRunner, e As BatchEventWithText)
    Public Event NewError(sender As BatchRunner, e As BatchEventWithText)
    Public Event BatchEnded(sender As BatchRunner, e As BatchExectionEnded)
    Public Event BatchStarted(sender As BatchRunner, e As BatchEvent)
    Public Event ListProcessed(sender As BatchRunner, e As EventArgs)
    Public Event BatchNotStarted(sender As BatchRunner, e As BatchEventWithText)

    Class BatchEvent
        Inherits EventArgs
        Public command As JiProj.JIProBatch
        Public reader As TReader
    End Class
    Class BatchExectionEnded
        Inherits BatchEvent
        Public ErrorLevel As Integer
    End Class
    Class BatchEventWithText
        Inherits BatchEvent
        Public text As String
    End Class

    ''' <summary>
    ''' Set by RunACommand and read by the reader handlers, so every event carries the most recently
    ''' started command, not necessarily the one whose reader fired.
    ''' </summary>
    Private currentCommand As JiProj.JIProBatch

    Public Sub AsyncExecute(project As JiProj)
        Dim lista = project.PreBuildCommands
        If lista Is Nothing Then Return

        ' Variables are set before the thread starts, so placeholder expansion in RunACommand and
        ' the launched child processes both see them.
        SetEnvironmentVars(project)
        Dim pts As New ParameterizedThreadStart(AddressOf ThreadedProcessList)
        Dim t As New Thread(pts)
        t.IsBackground = True
        t.Start(project)
    End Sub

    Public Sub ThreadedProcessList(listaObj As Object)
        Dim project = TryCast(listaObj, JiProj)
        If project Is Nothing Then Return
        Dim lista = project.PreBuildCommands
        If lista Is Nothing Then Return
        Dim cancel As Boolean = False
        ' Sets cancel when a command with Check_Errorlevel ends with a nonzero exit code; the loop
        ' checks it after each command and stops without raising ListProcessed.
        Dim onEnded As BatchEndedEventHandler =
            Sub(sender As BatchRunner, e As BatchExectionEnded)
                If e.ErrorLevel <> 0 And e.command.Check_Errorlevel Then
                    cancel = True
                End If
            End Sub
        AddHandler BatchEnded, onEnded
        For Each command As JiProj.JIProBatch In lista
            If command.Enabled Then
                Dim reader = RunACommand(command)
                ' Waits by polling Reading; ShellNoWait commands are not waited for and the next
                ' command starts at once.
                If command.Mode <> BatchRunMode.ShellNoWait Then
                    While reader.Reading
                        Thread.Sleep(1)
                    End While
                End If
                If cancel Then
                    RemoveHandler BatchEnded, onEnded
                    Return
                End If
            End If
        Next
        RemoveHandler BatchEnded, onEnded
        ' Reached only when the whole list ran without cancellation.
        TReader.SyncControl.Invoke(Sub()
                                       RaiseEvent ListProcessed(Me, New EventArgs)
                                   End Sub)
    End Sub
    Private Function RunACommand(command As JiProj.JIProBatch) As TReader
        currentCommand = command
        Dim reader As New TReader()
        AddHandler reader.NewErrorByte, AddressOf NewErrorHandler
        AddHandler reader.NewOutputData, AddressOf NewOutputHandler
        AddHandler reader.EndStandardOutput, AddressOf ReadEnded

        Dim args As New BatchEvent
        args.command = currentCommand
        args.reader = reader

        TReader.SyncControl.Invoke(Sub() RaiseEvent BatchStarted(Me, args))

        Try
            Dim completeCmd = command.Parameters
            ' Each %KEY% in Parameters becomes that variable's value, for example %PROJECT_NAME%
            ' becomes the name set by SetEnvironmentVars; Command itself is not expanded.
            Dim variables As IDictionary = System.Environment.GetEnvironmentVariables()
            For Each key As String In variables.Keys
                completeCmd = completeCmd.Replace("%" & key & "%", variables(key).ToString)
            Next

            Select Case command.Mode
                Case BatchRunMode.Process
                    ' Runs Command directly, using the folder returned by UltraStrings.GetFolder
                    ' for the command path as the working folder.
                    reader.EmpezarLectura(command.Command, JungleCore.UltraStrings.GetFolder(command.Command), completeCmd, ProcessPriorityClass.Normal, "")

                Case BatchRunMode.Shell, BatchRunMode.ShellNoWait
                    Dim mode As AppWinStyle = AppWinStyle.NormalFocus
                    ' Only Shell mode blocks until cmd finishes; Command and the expanded
                    ' parameters are joined into one cmd /C line.
                    Dim waitTillEnd As Boolean = command.Mode = BatchRunMode.Shell
                    Shell("cmd /C " & command.Command & " " & completeCmd, mode, waitTillEnd)
            End Select

        Catch ex As Exception
            ' A launch failure is reported as BatchNotStarted with the exception message, and the
            ' reader is still returned to the caller.
            Dim ea2 As New BatchEventWithText
            ea2.command = currentCommand
            ea2.reader = reader
            ea2.text = ex.Message
            TReader.SyncControl.Invoke(Sub() RaiseEvent BatchNotStarted(Me, ea2))
        End Try
        Return reader
    End Function

    Public Sub SetEnvironmentVars(proj As JiProj)
        Dim entryPoint = My.Computer.FileSystem.CombinePath(proj.OriginalDiskLocation, proj.MainFile)
        Dim dataFolder As String = entryPoint
        ' For example, "Game.Monkey" gives a DATA_FOLDER of "Game.data"; with any other extension,
        ' DATA_FOLDER equals the entry point.
        If dataFolder.EndsWith(".Monkey", StringComparison.OrdinalIgnoreCase) Then
            dataFolder = Left(dataFolder, Len(dataFolder) - Len(".Monkey")) & ".data"
        End If
        ' Both paths are wrapped in double quotes so they survive spaces when substituted into
        ' command lines.
        System.Environment.SetEnvironmentVariable("ENTRY_POINT", Chr(34) & entryPoint & Chr(34))
        System.Environment.SetEnvironmentVariable("DATA_FOLDER", Chr(34) & dataFolder & Chr(34))
        System.Environment.SetEnvironmentVariable("TRANS_BUILD_MODE", proj.CompilerConfig.BuildMode)
        System.Environment.SetEnvironmentVariable("TRANS_CONFIG", proj.CompilerConfig.Configuration)
        System.Environment.SetEnvironmentVariable("TRANS_TARGET", proj.CompilerConfig.TargetName)
        System.Environment.SetEnvironmentVariable("PROJECT_FOLDER", proj.OriginalDiskLocation)
        System.Environment.SetEnvironmentVariable("PROJECT_NAME", proj.ProjectName)
        ' Formatted as Major.Minor.Revision-Build, so version parts 1, 2, 3 and 4 give "1.2.3-4".
        System.Environment.SetEnvironmentVariable("PROJECT_VERSION", proj.Version.MajorVersion & "." & proj.Version.MinorVersion & "." & proj.Version.Revision & "-" & proj.Version.Build.ToString)
        System.Environment.SetEnvironmentVariable("PRODUCT_NAME", proj.Version.ProductName)
    End Sub

    Private Sub NewOutputHandler(sender As TReader, text As String)
        Dim args As New BatchEventWithText()
        args.command = currentCommand
        args.reader = sender
        args.text = text
        TReader.SyncControl.Invoke(Sub() RaiseEvent NewOutput(Me, args))
    End Sub

    Private Sub NewErrorHandler(sender As TReader, text As String)
        Dim args As New BatchEventWithText()
        args.command = currentCommand
        args.reader = sender
        args.text = text

        TReader.SyncControl.Invoke(Sub() RaiseEvent NewError(Me, args))
    End Sub

    Private Sub ReadEnded(sender As TReader)
        Dim args As New BatchExectionEnded()
        args.command = currentCommand
        args.reader = sender
        ' The exit code becomes ErrorLevel, which the cancel handler in ThreadedProcessList tests.
        args.ErrorLevel = sender.Process.ExitCode
        TReader.SyncControl.Invoke(Sub() RaiseEvent BatchEnded(Me, args))
        ' Detaching after BatchEnded stops this reader from forwarding any later output to the
        ' runner.
        RemoveHandler sender.EndStandardOutput, AddressOf ReadEnded
        RemoveHandler sender.NewOutputData, AddressOf NewOutputHandler
        RemoveHandler sender.NewErrorByte, AddressOf NewErrorHandler
    End Sub

End Class
