Imports JungleCore
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Management.ManagementObject

''' <summary>
''' One output panel per run. It keeps the last compiler, parameters and caption so the same run can
''' be started again.
''' </summary>
Class JungleConnection
	Public WithEvents Reader As JungleCore.TReader
	Private _ParentLanguage As BaseLanguage
	Public ReadOnly Property ParentLangauge() As BaseLanguage
		Get
			Return _ParentLanguage
		End Get
	End Property

	Public Event EndOutput(ByVal sender As JungleConnection)
	Public Event NewOutputByte(ByVal sender As JungleConnection, ByVal text As String)
	Public Event NewErrorByte(ByVal sender As JungleConnection, ByVal Text As String)
	Public Event ConnectionStarted(ByVal sender As JungleConnection)
	Public Event RequestDebuger(ByVal sender As JungleConnection)

	Dim LastCompiler, LastParams, LastInfo As String
	Dim FlagCheckProtection As Boolean = False

	''' <summary>
	''' The parent language must be stored before InitializeComponent, and the toolbar renderer
	''' replaced after it, or the designer's renderer stays.
	''' </summary>
	Public Sub New(ByVal ParentLangauge As BaseLanguage)
		' This call is required by the Windows Form Designer.
		_ParentLanguage = ParentLangauge
		InitializeComponent()

		ToolBar1.Renderer = Padre.ToolbarEngine.Renderer
		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' Drops the child controls and references so the panel can be released once it is removed.
	''' </summary>
	Friend Sub CleanResources()
		Me.Controls.Clear()
		Me._ParentLanguage = Nothing
		Me.Reader = Nothing
	End Sub

	Enum CurrentStatus
		Running
		Stopped
	End Enum

	Friend Sub CompileAndRun(ByVal Compiler As String, ByVal Params As String, ByVal InfoLabel As String)
		LastCompiler = Compiler
		LastParams = Params
		LastInfo = InfoLabel
		Me.InfoLabel.Text = InfoLabel
		Me.InfoLabel.Invalidate()
		OutputStringBuilder = New Text.StringBuilder()
		Padre.RefreshCompilerToolbar()
		' A new reader is made for every run. Assigning it to the WithEvents Reader also hooks
		' Reader_EndDebug and Reader_EndStandardOutput to this reader.
		Dim newReader As New TReader
		Reader = newReader
		newReader.AsyncEvents = False


		AddHandler newReader.NewOutputData, AddressOf Ev_NewOutputByte
		AddHandler newReader.NewErrorByte, AddressOf Ev_NewErrorByte
		AddHandler newReader.EndStandardOutput, AddressOf Ev_EndOutPut


		AddWarning(Compiler & " " & Params)

		' If the compiler file is missing, the run ends here. Status, the ended flag and the tab
		' caption stay as they were.
		If IO.File.Exists(Compiler) Then
			SetStatus(CurrentStatus.Running)
			' The memory guard setting is read again on each run and defaults to off.
			FlagCheckProtection = CType(Preferences.Prefs.Page("General").Value("ConnectionsMemProtection", False), Boolean)
			newReader.EmpezarLectura(Compiler, UltraStrings.GetFolder(Compiler), Params, ProcessPriorityClass.Normal, "")
			' Set after the reader has started; IsRunning depends on this flag once a process
			' exists.
			ended = False
			RaiseEvent ConnectionStarted(Me)
		Else
			AddError("Compiler " & Compiler & " can't be found on the system")
			Return
		End If
		Dim tb As TD.SandDock.TabPage = Nothing

		tb = TryCast(Me.Parent, TD.SandDock.TabPage)

		If tb IsNot Nothing Then
			tb.Text = UltraStrings.GetShortFileName(Me.ParentLangauge.FileName)
		End If
	End Sub


	''' <summary>
	''' Shows the panel as stopped with a fixed caption and text, without starting a process.
	''' </summary>
	Friend Sub SetByPassText(ByVal Caption As String, ByVal BypassText As String)
		SetStatus(CurrentStatus.Stopped)
		Me.InfoLabel.Text = BypassText
		Dim Page As TD.SandDock.TabPage = TryCast(Me.Parent, TD.SandDock.TabPage)
		If Page IsNot Nothing Then
			Page.Text = Caption
		End If
	End Sub


	Sub SetStatus(ByVal Status As CurrentStatus)
		Dim MyPage As TD.SandDock.TabPage = TryCast(Me.Parent, TD.SandDock.TabPage)
		Select Case Status

			Case CurrentStatus.Running
				ButStopExecution.Enabled = True
				ButExecuteAgain.Enabled = False
				ButLowPriority.Enabled = True
				ButHighPriority.Enabled = True
				ButStandardPriority.Enabled = True
                If MyPage IsNot Nothing Then
                    MyPage.TabImage = ImageRunning.Image
                End If
				' Debug menus are shared by all panels, so only the active connection may change
				' them.
				If Padre.DCConsole.GetActiveConnection Is Me Then
					EnableDebugMenus(True)
				End If


			Case CurrentStatus.Stopped
				ButStopExecution.Enabled = False
				ButExecuteAgain.Enabled = True
				ButLowPriority.Enabled = False
				ButHighPriority.Enabled = False
				ButStandardPriority.Enabled = False

                If MyPage IsNot Nothing Then
                    MyPage.TabImage = ImageStopped.Image
                    MyPage.Invalidate(True)
                End If

                If Padre.DCConsole.GetActiveConnection Is Me Then
                    EnableDebugMenus(False)
                End If
        End Select
	End Sub

	Friend Sub UpdateMenus()
		If Padre.DCConsole.GetActiveConnection Is Me Then
			EnableDebugMenus(IsRunning)
		End If
	End Sub

	''' <summary>
	''' MnuDebug is made visible even when its items are disabled.
	''' </summary>
	Public Shared Sub EnableDebugMenus(ByVal value As Boolean)
        If Padre Is Nothing = False Then

            Padre.MnuDebugContinue.Enabled = value
            Padre.MnuDebugKillApp.Enabled = value
            Padre.MnuDebugStep.Enabled = value
            Padre.MnuDebugStepInto.Enabled = value
            Padre.MnuDebugStepOutside.Enabled = value
            Padre.MnuDebugOpenWindow.Enabled = value
            Padre.MnuDebug.Visible = True

        End If
    End Sub
    Public Delegate Sub OneString(ByVal String1 As String)
	Delegate Sub ReaderAndString(ByVal sender As TReader, ByVal String1 As String)

	Sub Ev_NewOutputByte(ByVal sender As TReader, ByVal OutByte As String)

		' Output can arrive off the UI thread. It is queued to the main form with BeginInvoke,
		' which returns before the handler runs.
		If Padre.InvokeRequired Then
			Dim MyDele As New ReaderAndString(AddressOf Ev_NewOutputByte)

			Padre.BeginInvoke(MyDele, New Object() {sender, OutByte})
			Return
		End If

		RaiseEvent NewOutputByte(Me, OutByte)
		' Raw output for the whole run; CompileAndRun replaces it on each start.
		OutputStringBuilder.Append(OutByte)
	End Sub

	''' <summary>
	''' Pending buffered text is flushed before the panel is marked stopped.
	''' </summary>
	Sub Ev_EndOutPut(ByVal sender As TReader)
		FlipText()
		SetStatus(CurrentStatus.Stopped)
		RaiseEvent EndOutput(Me)
	End Sub

	Sub Ev_NewErrorByte(ByVal sender As TReader, ByVal OutByte As String)
		' In VB, Nothing equals "", so null and empty chunks are both dropped here.
		If OutByte = "" Or OutByte Is Nothing Then Return

		If Padre.InvokeRequired Then
			Dim MyDele As New TReader.ReaderAndString(AddressOf Ev_NewErrorByte)
			Padre.BeginInvoke(MyDele, New Object() {sender, OutByte})
			Return
		End If

		RaiseEvent NewErrorByte(Me, OutByte)
	End Sub

	Friend Sub AddError(ByVal Text As String)
		AddError(Text, True)
	End Sub

	Friend Sub AddError(ByVal Text As String, ByVal LineFeed As Boolean)
		AddColoredText(Text, LineFeed, System.Drawing.Color.Red)
	End Sub


	Friend Sub AddWarning(ByVal Text As String)
		AddColoredText(Text, True, System.Drawing.Color.ForestGreen)
	End Sub

	Friend Sub AddWarning(ByVal Text As String, ByVal LineFeed As Boolean)
		AddColoredText(Text, LineFeed, System.Drawing.Color.ForestGreen)
	End Sub

	Friend Sub AddText(ByVal Text As String)
		AddColoredText(Text, True, TxtConnection.ForeColor)
	End Sub

	Friend Sub AddText(ByVal Text As String, ByVal LineFeed As Boolean)
		AddColoredText(Text, LineFeed, TxtConnection.ForeColor)
	End Sub

	''' <summary>
	''' Current colour of the buffered text. A change of colour forces a flush.
	''' </summary>
	Dim buffercolor As Color = Me.ForeColor
	Dim TextBuffer As New System.Text.StringBuilder(8192)

	''' <summary>
	''' Text is only buffered here. It reaches the box when the colour changes or FlipText is
	''' called. Example: AddWarning("a") then AddError("b") writes "a" in green, while "b" waits in
	''' red.
	''' </summary>
	Friend Sub AddColoredText(ByVal Text As String, ByVal LineFeed As Boolean, ByVal color As Color)
		If buffercolor <> color Then
			FlipText()
		End If
		buffercolor = color

		If LineFeed Then
			TextBuffer.Append(Text & Chr(13))
		Else
			TextBuffer.Append(Text)
		End If

	End Sub

	Friend OutputStringBuilder As New System.Text.StringBuilder()
	Private Const IOBufferSize As Integer = 4096


	Sub FlipText()
		' Nothing to write when the buffer is empty.
		If TextBuffer.Length = 0 Then Exit Sub
		TxtConnection.BeginUpdateLowLevel()
		' The colour must be set before AppendText so the new block takes it.
		TxtConnection.SelectionColor = buffercolor

		TxtConnection.AppendText(TextBuffer.ToString.Replace(vbCr, vbLf)) ' a line ends at LF in Mono's box too

		TxtConnection.ScrollToCaret()
		TxtConnection.EndUpdateLowLevel()
		TextBuffer.Clear()
	End Sub

	Public Sub StopConnection()
		If IsRunning() Then
			ButStopExecution.PerformActivate()
		End If
	End Sub

	''' <summary>
	''' False with no reader or no process; otherwise the result follows the ended flag.
	''' </summary>
	Public Function IsRunning() As Boolean
		If Reader Is Nothing Then Return False
		If Reader.Process Is Nothing Then Return False
		Return Not ended

	End Function

	''' <summary>
	''' Computed once per application and shared by all panels: a third of the physical memory free
	''' at the first call. Example: 6 GB free gives a 2 GB limit for the whole session.
	''' </summary>
	Shared Function GetMaxMem() As ULong
        Static gz As New Microsoft.VisualBasic.Devices.ComputerInfo()
		Static MemThreshold As ULong = 0
		If MemThreshold = 0 Then
			MemThreshold = gz.AvailablePhysicalMemory / 3
		End If
		Return MemThreshold
	End Function

	''' <summary>
	''' Runs only when the guard is enabled. Errors while measuring are ignored, so a failed
	''' measurement never stops the process.
	''' </summary>
	Public Sub CheckProtection()
		If Reader IsNot Nothing _
		AndAlso Not Reader.Process.HasExited _
		AndAlso FlagCheckProtection Then
			Try
				If MeasureProcessFootprint(Reader.Process) > GetMaxMem() Then
					AddError("Application protection!! The connected process is using too much memory!!")
					ButStopExecution.PerformActivate()
					AddError("Connection closed due protection. Connected process was using too much memory!")
				End If
			Catch ex As Exception

			End Try
		End If
	End Sub

	Private Sub JungleConnection_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		Try
			Me._ParentLanguage = Nothing
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' The process is stopped first, then the panel is removed from its language.
	''' </summary>
	Private Sub ButClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButClose.Click
		If IsRunning() Then
			ButStopExecution.PerformActivate()
		End If
		ParentLangauge.RemoveConnection(Me)
	End Sub


	Private Sub ButStopExecution_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButStopExecution.Activate
		If Not Reader Is Nothing Then
			Try
				' DeleteAllTree defaults to true. It kills all descendants and then the main
				' process; otherwise only the main process is killed.
				If CType(Preferences.Prefs.Page("General").Value("DeleteAllTree", "true"), Boolean) Then
					AddError("Sending Kill signal...")
                    TerminateProcessTree(Reader.Process)
                    If Not Reader.Process.WaitForExit(1500) Then ' a kill is not carried out at once
                        AddWarning("Connection could not be closed.")
                    Else
                        AddWarning("Connection properly closed.")
                    End If
                Else
                    Reader.Process.Kill()

				End If
			Catch ex As Exception
				AddError("Error killing the process: " & ex.Message)
				' If even HasExited throws, the run is treated as ended so the panel can be run
				' again.
				Try
					ended = Reader.Process.HasExited
				Catch
					ended = True
				End Try
			End Try
		End If
	End Sub

	Private Sub ButExecuteAgain_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButExecuteAgain.Activate
		Padre.MnuSaveChanges.PerformActivate()
		' Changes are saved first. A rerun needs the panel stopped and an earlier compiler path.
		If Not IsRunning() And LastCompiler <> "" Then
			CompileAndRun(LastCompiler, LastParams, LastInfo)
		End If
	End Sub


	Private Sub TerminateProcessTree(ByVal P As Process)
		Dim Proc = GenerateProcessTree(P)

		If Proc.Any(Function(childproc)
						Return (childproc Is Process.GetCurrentProcess)
					End Function) Then
			AddError("Could not kill the process tree becouse a system error.")
			Exit Sub
		End If

		' The set holds only descendants, so children are killed before the root process below.
		For Each Node In Proc
			If Node IsNot Nothing Then
				AddError("Found process " & Node.ProcessName)
			End If
			Try
				If Not Node.HasExited Then
					Node.Kill()
				End If
			Catch ex As Exception
				AddError("Could not delete process " & Node.ProcessName & ". " & ex.Message)
			End Try
		Next

		Dim uname As String = "<unknown>"
		Try
			If P IsNot Nothing Then
				uname = P.ProcessName
				If Not P.HasExited Then
					P.Kill()
				End If
			End If


		Catch ex As Exception
			AddError("Error killing process " & uname & ". " & ex.Message)
		End Try
	End Sub

	Public Function GenerateProcessTree(ByVal p As Process) As HashSet(Of Process)
		Dim hash As New HashSet(Of Process)
		GenerateProcessTreeNode(p, hash)
		Return hash
	End Function

	Private Sub GenerateProcessTreeNode(ByVal parent As Process, ByVal hash As HashSet(Of Process))
		' The parent's creation time is used to skip older processes whose parent ID matches only
		' because the ID was reused. If no row is found, the current time is used.
		Dim query2 As New ManagementObjectSearcher("Select * From Win32_Process Where ProcessID=" & parent.Id)
		Dim processList2 As ManagementObjectCollection
		Try
			processList2 = query2.Get()
		Catch ex As NotImplementedException
			' No WMI (Mono): the kernel lists each thread's children in /proc/<id>/task/<thread>/children.
			For Each task In IO.Directory.GetDirectories("/proc/" & parent.Id & "/task")
				For Each id In IO.File.ReadAllText(task & "/children").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
					Try
						Dim proc = Process.GetProcessById(CInt(id))
						hash.Add(proc)
						GenerateProcessTreeNode(proc, hash)
					Catch exc As ArgumentException ' it has ended meanwhile
					End Try
				Next
			Next
			Return
		End Try
		Dim CreationTime As String = Now.ToString
		If processList2 IsNot Nothing Then
			For Each queryItem2 As ManagementObject In processList2
				CreationTime = queryItem2("CreationDate").ToString
			Next queryItem2
		End If
		' WMI CreationDate strings use a fixed-width date format, so the string comparison follows
		' time order.
		Dim query3 As New ManagementObjectSearcher("Select * From Win32_Process Where ParentProcessID=" & parent.Id & " and CreationDate >= '" & CreationTime & "'")

		Dim processList3 As ManagementObjectCollection = query3.Get()

		For Each queryItem3 As ManagementObject In processList3
			Dim id As Integer = queryItem3("ProcessID")
			Try
				Dim proc = Process.GetProcessById(id)
				If proc IsNot Nothing Then
					' Only a process just added to the set is searched for its own children.
					If Not hash.Contains(proc) Then
						hash.Add(proc)
						GenerateProcessTreeNode(proc, hash)
					End If
				End If
			Catch ex As Exception
				AddError("Could not get process ID for " & queryItem3.ToString)
			End Try
		Next queryItem3
	End Sub

	''' <summary>
	''' Walks the tree by parent ID, killing the deepest children first, and waits up to 1.5 s for
	''' each process to exit.
	''' </summary>
	Private Sub KillProcessAndChildren(ByVal pid As Integer)
		'Warning: Esta funcion es lenta e inexacta
		Dim processToKill As Process = Nothing
		Dim nameprocess As String = "without a name"
		Try
			processToKill = Process.GetProcessById(pid)
			nameprocess = processToKill.ProcessName
		Catch ex As Exception
		End Try

		' Cycle through all processes hunting for the one whose parent
		' process ID matches the process ID you are looking for.  This
		' code is assuming the System.Management namespace has been imported.
		Dim query2 As New ManagementObjectSearcher _
		("Select * From Win32_Process Where ParentProcessID=" & pid)
		Dim processList2 As ManagementObjectCollection = query2.Get()
		For Each queryItem2 As ManagementObject In processList2
			' Recurse, calling this function with the child process
			' ID found here.
			Dim childProcessID As Integer = Convert.ToInt32(queryItem2("ProcessID"))
			KillProcessAndChildren(childProcessID)
		Next queryItem2

		Try
			' Lastly, kill the parent process.
			If processToKill IsNot Nothing Then

				processToKill.Kill()
				If processToKill.WaitForExit(1500) Then
					AddWarning("Process " & nameprocess & " closed.", True)
				Else
					AddWarning("Process " & nameprocess & " could not be closed.", True)
				End If
			Else
				AddWarning("A process could not be determined and has been ignored", True)
			End If

		Catch ex As ArgumentException
			' Process already exited.
		End Try
	End Sub


	''' <summary>
	''' The field order must match what NtQueryInformationProcess fills for information class 0.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Private Structure PROCESS_BASIC_INFORMATION
		Public ExitStatus As Integer
		Public PebBaseAddress As Integer
		Public AffinityMask As Integer
		Public BasePriority As Integer
		Public UniqueProcessId As Integer
		Public InheritedFromUniqueProcessId As Integer
	End Structure 'PROCESS_BASIC_INFORMATION

	<DllImport("ntdll.dll")> _
	Private Shared Function NtQueryInformationProcess( _
	ByVal hProcess As IntPtr, _
	ByVal processInformationClass As Integer, _
	ByRef processBasicInformation As PROCESS_BASIC_INFORMATION, _
	ByVal processInformationLength As UInteger, _
	ByRef returnLength As UInteger) As Integer
	End Function

    ''' <summary>
    ''' This process snapshot is shared by all panels and refreshed at most every 10 s, so newer
    ''' children can be missed until then.
    ''' </summary>
    Shared ProcessArray() As Process
    Shared LastTime As DateTime = Now
	Public Function MeasureProcessFootprint(ByVal MainProcess As Process) As ULong
		If (Now > LastTime.AddSeconds(10)) OrElse ProcessArray Is Nothing OrElse ProcessArray.Length = 0 Then
			WriteInConsole("Recreated!", True)
			ProcessArray = Process.GetProcesses(Me.Reader.Process.MachineName)
			LastTime = Now
		End If
        Return MeasureProcessFootprint(MainProcess, ProcessArray, New Dictionary(Of Process, Integer), 0)
	End Function

	''' <summary>
	''' Sums the working set of ParentProc and all its descendants in the snapshot. Example: a 100
	''' MB parent with two 50 MB children gives 200 MB.
	''' </summary>
	Public Shared Function MeasureProcessFootprint( _
							ByVal ParentProc As Process, _
							ByVal ProcessArray() As Process, _
							ByVal ProcessesCollection As Dictionary(Of Process, Integer), _
							ByVal size As ULong) As ULong
		For Each proc As Process In ProcessArray
			Try
				If proc.HasExited Then Continue For
				If ParentProcessUtilities.GetParentProcess(proc.Id).Id = ParentProc.Id Then
					size += MeasureProcessFootprint(proc, ProcessArray, ProcessesCollection, 0)
				End If
			Catch
			End Try
		Next
		Try
			size += ParentProc.WorkingSet64
		Catch
		End Try

		Return size
	End Function


	''' <summary>
	''' Only descendants get the new priority class; MainP itself is never changed. Grandchildren
	''' are set before their parent.
	''' </summary>
	Public Sub BoostPriority(ByVal MainP As Process, ByVal ProcessID As Integer, ByVal Priority As System.Diagnostics.ProcessPriorityClass)
		Dim Prox As Process() = Process.GetProcesses(Me.Reader.Process.MachineName)
		Dim x1 As IntPtr = MainP.Handle
		For Each p In Prox
			Dim pbi As New PROCESS_BASIC_INFORMATION()
			Dim returnLength As UInt32
			Try
				If p.HasExited Then Continue For
				NtQueryInformationProcess(p.Handle, 0, pbi, Marshal.SizeOf(pbi), returnLength)
				If pbi.InheritedFromUniqueProcessId = ProcessID Then
					BoostPriority(p, pbi.UniqueProcessId, Priority)

					p.PriorityClass = Priority
                    AddWarning("Child process " & p.ProcessName & " priority level: " & Priority.ToString(), True)
				End If
			Catch ex As Exception

			End Try
		Next
	End Sub

	Private Sub ButHighPriority_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHighPriority.Activate
		BoostPriority(Reader.Process, Reader.Process.Id, Diagnostics.ProcessPriorityClass.AboveNormal)
	End Sub

	Private Sub ButStandardPriority_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButStandardPriority.Activate
		BoostPriority(Reader.Process, Reader.Process.Id, Diagnostics.ProcessPriorityClass.Normal)
	End Sub

	Private Sub ButLowPriority_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButLowPriority.Activate
		BoostPriority(Reader.Process, Reader.Process.Id, Diagnostics.ProcessPriorityClass.BelowNormal)
	End Sub

	''' <summary>
	''' A double-click on a recognised compile error line selects that whole line. Lookup errors are
	''' ignored.
	''' </summary>
	Private Sub RichTextBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConnection.MouseDoubleClick
		Dim Joined As String = ""
		Try
			Joined = Jungle.MonkeyLanguage.MonkeyLanguageDocument.JumpToCompilationError(TxtConnection.Lines(TxtConnection.GetLineFromCharIndex(TxtConnection.SelectionStart)))
		Catch
		End Try
		If Joined <> "" Then
			Dim curlinenumber As Integer = TxtConnection.GetLineFromCharIndex(TxtConnection.SelectionStart)
			Dim sx As Integer = TxtConnection.GetFirstCharIndexOfCurrentLine
			TxtConnection.SelectionStart = sx
            TxtConnection.SelectionLength = TxtConnection.Lines(curlinenumber).Length
		End If
	End Sub

	Private Sub ButOpenDebugWindow_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOpenDebugWindow.Activate
		RaiseEvent RequestDebuger(Me)
	End Sub
	''' <summary>
	''' Starts True so a panel that has never run reports not running.
	''' </summary>
	Dim ended As Boolean = True


	Private Sub Reader_EndDebug(ByVal sender As JungleCore.TReader) Handles Reader.EndDebug
		ended = True
	End Sub

	Private Sub Reader_EndStandardOutput(ByVal sender As JungleCore.TReader) Handles Reader.EndStandardOutput
		ended = True
	End Sub

	Private Sub TxtConnection_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxtConnection.MouseDown

	End Sub
End Class
