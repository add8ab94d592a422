Imports JungleCore
Imports QWhale.Syntax.Parsers
Imports Xunit

Public Class QWhaleEditorTests

    ' VBTextSource matches brackets first and, outside any, the enclosing Method (node 18) with its End.
    <Fact>
    Public Sub VBTextSourceMatchesBracesAndAMethodWithItsEnd()
        Dim src As New VBTextSource
        src.Text = "Class Foo" & vbLf & "  Method Update:Int(x:Int)" & vbLf & "    Print x" & vbLf & "  End Method" & vbLf & "End"
        src.Lexer = New MonkeyParser

        Dim pos As New Point(22, 1)
        Assert.True(src.FindOpenBrace(pos))
        Assert.Equal(New Point(19, 1), pos)
        pos = New Point(22, 1)
        Assert.True(src.FindClosingBrace(pos))
        Assert.Equal(New Point(25, 1), pos)

        Dim method = DirectCast(src.Lexer, MonkeyParser).SyntaxTree.Root.Childs(0).Childs(0)
        pos = New Point(6, 2)
        Assert.True(src.FindOpenBrace(pos))
        Assert.Equal(method.Position, pos)
        pos = New Point(6, 2)
        Assert.True(src.FindClosingBrace(pos))
        Assert.Equal(New Point(method.Range.EndPoint.X - "EndMethod".Length, 3), pos)
    End Sub

End Class
