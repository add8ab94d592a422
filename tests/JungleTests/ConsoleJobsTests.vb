Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class ConsoleJobsTests

    ''' <summary>Close on the selected last connection tab leaves the tab before it selected.</summary>
    <Fact>
    Public Sub ClosingTheSelectedLastConnectionTabSelectsTheTabBeforeIt()
        Dim doc = OpenMonkey(StartForm(), "console.monkey", "Function Main()" & vbLf & "End" & vbLf)
        Try
            Dim console = StartUp.Padre.DCConsole
            Dim conn = doc.GetAConnection()
            Assert.Same(conn.Parent, console.TabControl1.SelectedPage)
            console.OpenFloating() ' on screen, its text box focused as when the user right-clicks it
            conn.TxtConnection.Focus()
            Application.DoEvents()
            doc.RemoveConnection(conn) ' what its Close button does once the run is stopped
            Application.DoEvents()
            Assert.Same(console.ConsoleTab, console.TabControl1.SelectedPage)
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stop, with the default "kill the full process tree", ends the running program and the
    ''' program it started (as the translator starts the built program).
    ''' </summary>
    <Fact>
    Public Sub StopEndsTheRunningProgramAndWhatItStarted()
        Dim doc = OpenMonkey(StartForm(), "console.monkey", "Function Main()" & vbLf & "End" & vbLf)
        Try
            Dim pidFile = IO.Path.Combine(IO.Path.GetDirectoryName(doc.FileName), "child.pid") ' beside the document, in its own folder
            Dim conn = doc.GetAConnection()
            conn.CompileAndRun("/bin/sh", "-c ""sleep 60 & echo $! > '" & pidFile & "'; wait""", "run")
            Dim deadline = Now.AddSeconds(20)
            While Not IO.File.Exists(pidFile) OrElse IO.File.ReadAllText(pidFile).Trim() = ""
                Assert.True(Now < deadline)
                Threading.Thread.Sleep(20)
            End While
            Dim child = "/proc/" & IO.File.ReadAllText(pidFile).Trim() ' the started program, while it runs
            conn.ButStopExecution.PerformActivate()
            deadline = Now.AddSeconds(5)
            Assert.True(conn.Reader.Process.HasExited)
            While IO.Directory.Exists(child) AndAlso Now < deadline
                Threading.Thread.Sleep(20)
            End While
            Assert.False(IO.Directory.Exists(child))
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

    ''' <summary>Clear Output with text selected empties the connection's text, and the console tab's, which then loses the focus.</summary>
    <Fact>
    Public Sub ClearOutputWithTextSelectedEmptiesTheConnection()
        Dim doc = OpenMonkey(StartForm(), "console.monkey", "Function Main()" & vbLf & "End" & vbLf)
        Try
            Dim conn = doc.GetAConnection()
            conn.AddText(String.Join(vbCr, Enumerable.Repeat("a line of output", 100))) ' more than the box shows
            conn.FlipText()
            StartUp.Padre.DCConsole.OpenFloating() ' on screen, its text box focused as when the user selects in it
            conn.TxtConnection.Focus()
            conn.TxtConnection.Select(2, 12)
            StartUp.Padre.DCConsole.MenuButtonItem1.PerformActivate()
            Application.DoEvents() ' the box repaints
            Assert.Equal("", conn.TxtConnection.Text)
            Dim console = StartUp.Padre.DCConsole
            console.TabControl1.SelectedPage = console.ConsoleTab
            console.ConsoleBox.AppendText(String.Join(vbCrLf, Enumerable.Repeat("a line of output", 100)))
            console.ConsoleBox.Focus()
            console.ConsoleBox.Select(2, 200) ' over several lines
            console.MenuButtonItem1.PerformActivate()
            console.TabControl1.SelectedPage = conn.Parent ' the box loses the focus
            Application.DoEvents()
            Assert.Equal("", console.ConsoleBox.Text)
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

End Class
