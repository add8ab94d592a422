''' <summary>
''' A most-recent-first list of file paths (recent documents, recent solutions), kept in a text
''' file with one path a line. Paths compare ignoring case, as the rest of the program does.
''' </summary>
Public Class RecentsHistory

    ''' <summary>Older entries fall off the end past this count.</summary>
    Public Const MaxItems As Integer = 10

    Private ReadOnly Items As New List(Of String)

    ''' <summary>True once Load has run, even when the file was missing.</summary>
    Public ReadOnly Property Loaded As Boolean

    ''' <summary>Replaces the list with the file's lines; a missing file gives an empty list.</summary>
    Public Sub Load(ByVal file As String)
        Items.Clear()
        If IO.File.Exists(file) Then
            ' Added from the last line up, so the file's first line ends up first.
            For Each line In IO.File.ReadAllLines(file).Reverse
                AddItem(line.Trim)
            Next
        End If
        _Loaded = True
    End Sub

    Public Sub Save(ByVal file As String)
        IO.File.WriteAllLines(file, Items)
    End Sub

    ''' <summary>Puts the path first; an entry already there for the same path moves up.</summary>
    Public Sub AddItem(ByVal item As String)
        If item Is Nothing OrElse item = "" Then Exit Sub
        RemoveItem(item, True)
        Items.Insert(0, item)
        If Items.Count > MaxItems Then Items.RemoveRange(MaxItems, Items.Count - MaxItems)
    End Sub

    Public Sub RemoveItem(ByVal item As String, ByVal ignoreCase As Boolean)
        Dim how = If(ignoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Items.RemoveAll(Function(i) String.Equals(i, item, how))
    End Sub

    ''' <summary>The most recent entry, or "" when the list is empty.</summary>
    Public ReadOnly Property FirstItem As String
        Get
            Return If(Items.Count > 0, Items(0), "")
        End Get
    End Property

    ''' <summary>A copy, so the caller may add or remove entries while it walks the list.</summary>
    Public Function GetList() As List(Of String)
        Return New List(Of String)(Items)
    End Function

End Class
