' Orders explorer tree nodes and names the image-list indexes that this ordering depends on.
' TreeViewNodeSorter compares two nodes by their lower-cased text. Root nodes come ahead of nested
' ones, and among nested nodes, folders come ahead of everything else. A node counts as a folder
' by its ImageIndex, so CustomImageList.ImageType must match the image list's order.
Imports Jungle.JungleActions
Imports Jungle.BaseInterfaces
Imports Jungle.JungleCodeModel.BaseClasses

#Region "Jungle tree view sorter"
Friend Class TreeViewNodeSorter
    Implements IComparer
    ''' <summary>
    ''' Returns a negative number when x sorts first, 0 when equal, and 2 as its positive result; a
    ''' non-TreeNode argument or a node without text compares equal to the other.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim SourceNode, DestinationNode As TreeNode
        Dim SourceName, DestinationName As String
        Dim IsFolderSource As Boolean
        Dim IsFolderDestination As Boolean


        SourceNode = TryCast(x, TreeNode)
        DestinationNode = TryCast(y, TreeNode)

        If SourceNode Is Nothing Or DestinationNode Is Nothing Then
            Return 0
        End If

        SourceName = SourceNode.Text
        DestinationName = DestinationNode.Text

        If SourceName Is Nothing Or DestinationName Is Nothing Then
            Return 0
        End If

        ' Lower-casing both names with the invariant culture makes the ordering ignore case, so
        ' "Main.vb" and "main.vb" compare equal.
        SourceName = SourceName.ToLowerInvariant
        DestinationName = DestinationName.ToLowerInvariant

        If SourceNode.Parent Is Nothing And DestinationNode.Parent Is Nothing Then
            If SourceName < DestinationName Then
                Return -1
            ElseIf SourceName = DestinationName Then
                Return 0
            Else
                Return 2
            End If
        End If

        ' When only one node is a root, that root sorts first.
        If SourceNode.Parent Is Nothing Then
            Return -1
        End If

        If DestinationNode.Parent Is Nothing Then
            Return 2
        End If

        ' Image index 0 is CustomImageList.ImageType.Folder; nodes with any other image sort as files.
        IsFolderSource = (SourceNode.ImageIndex = CustomImageList.ImageType.Folder)
        IsFolderDestination = (DestinationNode.ImageIndex = CustomImageList.ImageType.Folder)

        If IsFolderSource And IsFolderDestination Then
            If SourceName < DestinationName Then
                Return -1
            ElseIf SourceName = DestinationName Then
                Return 0
            Else
                Return 2
            End If
        End If

        ' A folder precedes any non-folder regardless of name: folder "src" sorts before file
        ' "a.vb" even though "a" is less than "src".
        If IsFolderSource Then
            Return -1
        End If

        If IsFolderDestination Then
            Return 2
        End If

        If SourceName < DestinationName Then
            Return -1
        ElseIf SourceName = DestinationName Then
            Return 0
        Else
            Return 2
        End If

    End Function

End Class
#End Region

''' <summary>
''' Image indexes of the explorer's image list (ImageList1), in its order.
''' </summary>
Public NotInheritable Class CustomImageList
    Public Enum ImageType
        Folder = 0
        SourceFile = 1
        Project = 2
        MainSourceFile = 3
        MainProject = 4
    End Enum
End Class
