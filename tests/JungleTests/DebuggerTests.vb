Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class DebuggerTests

    ''' <summary>
    ''' F5 in the debug configuration on a program with a DebugStop in a function Main calls: the
    ''' stand-in SDK's run mode stops there, and its dump reaches the connection's debugger, which
    ''' shows the stop's line, each frame with its locals, innermost first, and moves the editor to
    ''' the line; Continue then runs the program to its end.
    ''' </summary>
    <Fact>
    Public Sub RunningInDebugStopsAtDebugStopAndShowsTheCallStackWithItsLocals()
        Dim form = StartForm()
        Dim doc = OpenMonkey(form, "stop.monkey", "Function Main:Int()" & vbLf & "  Local total:Int = 5" & vbLf & "  Print ""Sum "" + Add(total, 2)" & vbLf & "  Return 0" & vbLf & "End" & vbLf &
                                   "Function Add:Int(a:Int, b:Int)" & vbLf & "  DebugStop" & vbLf & "  Return a + b" & vbLf & "End" & vbLf)
        Try
            doc.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration("C++_Tool", "Debug", "run")
            doc.CompileAndRun()
            Dim conn = doc.Connections.Single(), ended = False
            AddHandler conn.EndOutput, Sub(c) ended = True
            Dim dbg = doc.Debuggers.GetDebugger(conn)
            Pump(60000, Function() dbg.DebugTree.GetMainNode.Nodes.Count > 0 OrElse ended)

            Dim stopAt = dbg.DebugTree.GetMainNode.Nodes.Single()
            Assert.EndsWith("stop.monkey [line: 7]", stopAt.DisplayName)
            Assert.Equal({"Add", "a=5", "b=2", "Main", "total=5"}, stopAt.Nodes.Select(Function(n) n.DisplayName))
            Assert.Equal(6, doc.EditorControl.View1.Position.Y)

            dbg.Resume()
            Pump(60000, Function() ended)
            conn.FlipText()
            Assert.Contains("Sum 7", conn.TxtConnection.Lines)
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

End Class
