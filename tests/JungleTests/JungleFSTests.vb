Imports System.IO
Imports System.Xml.Serialization
Imports JungleFS
Imports QWhale.Editor
Imports QWhale.Syntax.Parsers
Imports Xunit

Public Class JungleFSTests

    ' The folding state goes from one editor, through the XML the solution file keeps, to another.
    <Fact>
    Public Sub OutliningSerializerRestoresCollapsedRangesInAnotherEditor()
        Dim text = "Function A()" & vbLf & "  Print 1" & vbLf & "End" & vbLf & "Function B()" & vbLf & "  Print 2" & vbLf & "End"
        Using ed As New SyntaxEdit, ed2 As New SyntaxEdit
            ed.Lexer = New MonkeyParser
            ed.Text = text
            ed.Outlining.Collapse(3)
            Dim saved As New OutliningSerializer
            saved.LoadRanges(ed)
            Assert.Equal(2, saved.Nodes.Count)

            Dim xs As New XmlSerializer(GetType(OutliningSerializer))
            Dim sw As New StringWriter
            xs.Serialize(sw, saved)
            Dim back = DirectCast(xs.Deserialize(New StringReader(sw.ToString)), OutliningSerializer)

            ed2.Lexer = New MonkeyParser
            ed2.Text = text
            back.ApplyRanges(ed2)
            Assert.True(ed2.Outlining.IsCollapsed(3))
            Assert.False(ed2.Outlining.IsCollapsed(0))
            Assert.False(ed2.Outlining.IsVisible(New Point(2, 4)))
        End Using
    End Sub

End Class
