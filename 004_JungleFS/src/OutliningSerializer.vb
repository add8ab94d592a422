Imports System.Drawing

Imports QWhale.Common
Imports QWhale.Editor
Imports QWhale.Syntax

<Serializable()> Public Class OutliningSerializer

#Region " Properties "
    <Xml.Serialization.XmlElement(ElementName:="Folding_Nodes_Collection")> _
    Public Property Nodes() As List(Of FolableRegion)
#End Region

#Region " Methods "
    ''' <summary>
    ''' Populates the 'Nodes' property with the ranges of the given editor.
    ''' </summary>
    ''' <param name="Editor">The editor to load the ranges from.</param>
    Public Sub LoadRanges(ByVal Editor As SyntaxEdit)
        Dim Outlining_Ranges As New List(Of IRange)
        ' The ranges are read through ICollapsable into the passed list, which is iterated only
        ' after this call fills it.
        DirectCast(Editor.Outlining, ICollapsable).GetOutlineRanges(Outlining_Ranges)

        ' A new list on each call, so earlier ranges are replaced rather than appended to.
        Nodes = New List(Of FolableRegion)

        For Each Folding_Node In Outlining_Ranges
            Dim range As OutlineRange = TryCast(Folding_Node, OutlineRange)
            Dim _New As New FolableRegion

            _New.DisplayText = range.DisplayText
            _New.EndPoint = range.EndPoint
            _New.IsEmpty = range.IsEmpty
            _New.Level = range.Level
            _New.StartPoint = range.StartPoint
            _New.Text = range.Text
            _New.Visible = range.Visible

            If range Is Nothing = False Then
                Nodes.Add(_New)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Apply the ranges from the 'Nodes' property to the given editor.
    ''' </summary>
    ''' <param name="Editor">The editor to apply the ranges to.</param>
    Public Sub ApplyRanges(ByVal Editor As SyntaxEdit)
        Dim Ranges As New List(Of IRange)

        ' With no list, the editor's current ranges are left unchanged.
        If Nodes Is Nothing Then Exit Sub

        For Each Node In Nodes
            ' Each range is rebuilt from the points, level and Text; Visible is copied after
            ' construction.
            Dim Flag As New OutlineRange(Node.StartPoint, Node.EndPoint, Node.Level, Node.Text)
            Flag.Visible = Node.Visible

            Ranges.Add(Flag)
        Next

        If Nodes Is Nothing = False Then _
            DirectCast(Editor.Outlining, ICollapsable).SetOutlineRanges(Ranges)
    End Sub

#End Region

End Class
