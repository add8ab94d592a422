Imports HarplParser.HarplLanguageParser
Imports QWhale.Common
Imports QWhale.Syntax
Imports QWhale.Syntax.Lexer
Imports QWhale.Syntax.Parsers
Imports Xunit

Public Class QWhaleSyntaxTests

    ' Styles of a line, one letter per character: K keyword, I identifier, N number, S string, C comment, Y symbol, . other or blank.
    Private Shared Function Colours(lx As Lexer, ByRef state As Integer, line As String) As String
        Dim data As Short() = Nothing
        state = lx.ParseText(state, line, data)
        Return New String(line.Select(Function(c, i) If(c = " "c, "."c, ".INKCY..S"(Math.Min(data(i), 8)))).ToArray())
    End Function

    <Fact>
    Public Sub HarplLexerColoursAHarplTextAndFoldsItsFunction()
        Dim lx As Lexer = New HarplLexer
        Dim state = lx.DefaultState
        Assert.Equal("KKKKKKKK.IIII", Colours(lx, state, "Function Main"))
        Assert.Equal("..KKKKK.I.Y.NNN.CCCCC", Colours(lx, state, "  local x = 1.5 !note"))
        Assert.Equal("..IIIIIYSSSSSSY", Colours(lx, state, "  print(""a\""b"")"))
        Assert.Equal("KKK", Colours(lx, state, "end"))

        Dim p As New HarplLexer With {.Strings = {"Function Main", "  local x", "End"}}
        p.ReparseText()
        Dim fn = Assert.Single(p.SyntaxTree.Root.Childs)
        Assert.Equal(New Point(13, 0), fn.Range.StartPoint)
        Assert.Equal(New Point(3, 2), fn.Range.EndPoint)
        Assert.Equal(1, p.Outline(New List(Of IRange)))
        Assert.True(p.IsContentDivider(2))
    End Sub

    Private Const MonkeySource As String =
        "Class Foo Extends Bar" & vbLf &
        "  Method Update:Int(x:Int)" & vbLf &
        "    If x > 0" & vbLf &
        "      Print ""big""" & vbLf &
        "    EndIf" & vbLf &
        "    If x < 0 Then Return 1" & vbLf &
        "  End Method" & vbLf &
        "  Method Draw() Abstract" & vbLf &
        "End" & vbLf &
        "#Rem" & vbLf &
        "Function Hidden()" & vbLf &
        "#End" & vbLf &
        "Function Main()" & vbLf &
        "  Repeat" & vbLf &
        "  Until Foo.Done()" & vbLf &
        "End"

    <Fact>
    Public Sub MonkeyParserBuildsClassMethodAndIfNodesAndTheirOutline()
        Dim p As New MonkeyParser With {.Strings = MonkeySource.Split(ChrW(10))}
        p.ReparseText()
        Dim root = p.SyntaxTree.Root.Childs
        Assert.Equal({8, 18}, root.Select(Function(n) n.NodeType))
        Dim method = Assert.Single(root(0).Childs)
        Assert.Equal(New Point(2, 1), method.Position)
        Assert.Equal(New Point(12, 6), method.Range.EndPoint)
        Dim ifNode = Assert.Single(method.Childs)
        Assert.Equal(76, ifNode.NodeType)
        Assert.Equal(New Point(12, 2), ifNode.Range.StartPoint)
        Assert.Equal(New Point(9, 4), ifNode.Range.EndPoint)
        Assert.Same(ifNode, p.GetNodeAt(New Point(6, 4)))
        Assert.Equal(CInt(MonkeyNodeType.RepeatStatement), Assert.Single(root(1).Childs).NodeType)

        Dim ranges As New List(Of IRange)
        Assert.Equal(5, p.Outline(ranges))
        Assert.Equal({0, 1, 2, 0, 1}, ranges.Cast(Of OutlineRange).Select(Function(r) r.Level))
        Assert.Equal(New Point(21, 0), ranges(0).StartPoint)
        p.Options = p.Options And Not SyntaxOptions.Outline
        Assert.Equal(0, p.Outline(New List(Of IRange)))
    End Sub

    <Fact>
    Public Sub MonkeyParserColoursAddedReswordsAndRemBlocksAcrossLines()
        Dim p As New MonkeyParser
        p.AddResword("Image")
        Dim state = p.DefaultState
        Assert.Equal("KKKKK.IIIII.Y.N.CC", Colours(p, state, "Local image = 1 'x"))
        Assert.Equal("KKKKK.Y.SSS", Colours(p, state, "Image : ""s"""))
        Assert.Equal("CCCC", Colours(p, state, "#Rem"))
        Assert.Equal("CC.C.C", Colours(p, state, "If x y"))
        Assert.Equal("CCCC", Colours(p, state, "#End"))
        Assert.Equal(p.DefaultState, state)
    End Sub

End Class
