''' <summary>
''' Shows progress and an overlay icon on the application's taskbar button through the Windows API
''' Code Pack taskbar manager. Each public method first checks IsPlatformSupported, so on
''' unsupported systems it does nothing, and it discards any exception from the taskbar call. The
''' module-level flag links two of the methods: once setting a progress value fails, later
''' SetProgress calls are skipped until SetProgressState is called again.
''' </summary>
Public Module JungleTaskBar
    ''' <summary>
    ''' Set to True when SetProgressValue throws. While it is True, SetProgress makes no taskbar
    ''' call. Only SetProgressState clears it.
    ''' </summary>
    Private Ignoreme As Boolean = False 'reduce errors
    ''' <summary>
    ''' * Requires Windows 7 or later, check with Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported * 
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="Maximum"></param>
    ''' <remarks></remarks>
    Public Sub SetProgress(Value As Integer, Maximum As Integer)
        If Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported Then
            Try
                ' Value and Maximum go straight to the taskbar manager; no range check is done
                ' here.
                If Ignoreme = False Then Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.Instance.SetProgressValue(Value, Maximum)
            Catch
                ' Later progress updates are muted so a failing call is not repeated on every
                ' update.
                Ignoreme = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' * Requires Windows 7 or later, check with Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported * 
    ''' </summary>
    ''' <param name="State">JungleCore.TaskBarStatus. Describes the state of the progress.</param>
    ''' <remarks></remarks>
    Public Sub SetProgressState(State As TaskBarStatus)
        If Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported Then
            ' Clearing the flag here means any state change lets SetProgress try the taskbar
            ' again.
            Ignoreme = False
            Dim rlState As Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState
            ' Maps each of the five TaskBarStatus values to its Code Pack equivalent. A value not
            ' listed leaves rlState at its enum default.
            Select Case State
                Case TaskBarStatus.Error
                    rlState = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Error
                Case TaskBarStatus.Indeterminate
                    rlState = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Indeterminate
                Case TaskBarStatus.NoProgress
                    rlState = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.NoProgress
                Case TaskBarStatus.Normal
                    rlState = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Normal
                Case TaskBarStatus.Pause
                    rlState = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Paused
            End Select
            Try
                ' Failures are discarded here without setting the flag, so the next call tries
                ' again.
                Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.Instance.SetProgressState(rlState)
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' * Requires Windows 7 or later, check with Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported * 
    ''' </summary>
    ''' <param name="Icon"></param>
    ''' <param name="AccesibilityText"></param>
    ''' <remarks></remarks>
    Public Sub SetOverlyIcon(Icon As Drawing.Icon, AccesibilityText As String)
        If Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported Then
            Try
                ' Exceptions from the overlay call are discarded and no flag is set.
                Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.Instance.SetOverlayIcon(Icon, AccesibilityText)
            Catch
            End Try
        End If
    End Sub
End Module
