Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class StartTests

    ''' <summary>
    ''' F5 on a Monkey file: the document compiles itself through a JungleConnection with the
    ''' compiler of the folder the preferences name (stubs/monkey), and the error the compiler
    ''' reports comes back with its message, and the editor jumps to its line.
    ''' </summary>
    <Fact>
    Public Sub CompilingAFileWithAnErrorThroughItsConnectionReadsBackTheErrorAtItsLine()
        Dim doc = OpenMonkey(StartForm(), "bad.monkey", "Function Main()" & vbLf & "  Print ""Hi""" & vbLf & "  Prnt ""x""" & vbLf & "End" & vbLf)
        Try
            Preferences.Prefs.Page("Monkey").Value("PopUpCompileErrors", True) = "False"
            doc.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration("C++_Tool", "Debug", "build")
            doc.CompileAndRun()
            Dim conn = doc.Connections.Single(), ended = False
            AddHandler conn.EndOutput, Sub(c) ended = True
            Pump(60000, Function() ended)
            conn.FlipText() ' as the console's timer does for the connection on show

            Assert.Contains("ATTENTION: Compilation error reported by Trans: Identifier 'Prnt' not found.", conn.TxtConnection.Lines)
            Assert.Equal(2, doc.EditorControl.View1.Position.Y)
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

    ''' <summary>Enter after "Function Main()" closes the block with the End line below it.</summary>
    <Fact>
    Public Sub EnterAfterAFunctionLineClosesItsBlock()
        Dim doc = OpenMonkey(StartForm(), "block.monkey", "Function Main()" & vbLf & vbLf)
        Try
            doc.EditorControl.View1.Position = New Drawing.Point(0, 1)
            Assert.True(doc.PerformCompletionCheck("", "Function Main()"))
            Assert.Equal("End", doc.TextSource.Lines(2))
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

End Class
