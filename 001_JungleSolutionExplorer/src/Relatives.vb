' Computes relative paths between files and folders by splitting both paths into segments and
' matching their common prefix. The four public functions differ only in which end counts as a
' folder. Each passes its attribute flags to PathRelativePathTo, reads the result from a shared
' module-level builder, and prefixes "." when the text begins with a single backslash.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Module Relatives

    ''' <summary>
    ''' The Boolean result is ignored: when no relative path exists, such as across drives, the
    ''' buffer stays empty and the functions return an empty string.
    ''' </summary>
    Private Function PathRelativePathTo(ByVal pszPath As StringBuilder, ByVal pszFrom As String, _
        ByVal dwAttrFrom As Integer, ByVal pszTo As String, _
        ByVal dwAttrTo As Integer) As Boolean
        ' Works as the shell's function of this name, whose DLL only Windows has: segments are
        ' compared ignoring case, a file counts from its folder, and the result is like
        ' ".\sub\a.txt" or "..\b\a.txt".
        Dim f As New List(Of String)(pszFrom.Split("\"c, "/"c))
        Dim t As New List(Of String)(pszTo.Split("\"c, "/"c))
        ' Trailing separators leave empty segments, so dropping them makes "C:\a\" and "C:\a"
        ' match; at least one segment is kept.
        While f.Count > 1 AndAlso f(f.Count - 1) = "" : f.RemoveAt(f.Count - 1) : End While
        While t.Count > 1 AndAlso t(t.Count - 1) = "" : t.RemoveAt(t.Count - 1) : End While
        If (dwAttrFrom And FILE_ATTRIBUTE_DIRECTORY) = 0 Then f.RemoveAt(f.Count - 1)
        Dim n As Integer = 0
        ' n ends as the count of leading segments both paths share.
        While n < f.Count AndAlso n < t.Count AndAlso String.Equals(f(n), t(n), StringComparison.OrdinalIgnoreCase)
            n += 1
        End While
        If n = 0 Then Return False
        ' One ".." is added per remaining source segment. From file C:\a\b\x.txt (f = C:, a, b) to
        ' C:\a\c\y.txt gives n = 2, one "..", then c and y.txt, so "..\c\y.txt".
        Dim parts As New List(Of String)(Enumerable.Repeat("..", f.Count - n))
        ' When the source folder contains the target, as C:\a to C:\a\b\f.txt, the result is
        ' ".\b\f.txt".
        If parts.Count = 0 Then parts.Add(".")
        parts.AddRange(t.Skip(n))
        pszPath.Append(String.Join("\", parts))
        Return True
    End Function
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As Long = &H80
    ''' <summary>
    ''' Each public function replaces this builder before calling, since PathRelativePathTo appends
    ''' rather than overwrites.
    ''' </summary>
    Private relativePath As New StringBuilder(1024)
    Function GetRelativePathFileToFile(FromFile As String, ToFile As String) As String
        relativePath = New StringBuilder(1024)
        PathRelativePathTo(relativePath, FromFile, FILE_ATTRIBUTE_NORMAL, ToFile, _
            FILE_ATTRIBUTE_NORMAL)
        Dim rslt As String = relativePath.ToString()
        ' A "\\" start is left as it is.
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function ' GetRelativePathFileToFile()

    Function GetRelativePathFolderToFile(FromFolder As String, ToFile As String) As String
        relativePath = New StringBuilder(1024)
        ' The source is a folder, so its last segment is kept and compared.
        PathRelativePathTo(relativePath, FromFolder, FILE_ATTRIBUTE_DIRECTORY, ToFile, _
            FILE_ATTRIBUTE_NORMAL)
        Dim rslt As String = relativePath.ToString()
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function ' GetRelativePathFolderToFile()

    Function GetRelativePathFolderToFolder(FromFolder As String, ToFolder As String) As String
        relativePath = New StringBuilder(1024)
        ' Both ends are folders, and the target's trailing separator is dropped, so the result has
        ' none.
        PathRelativePathTo(relativePath, FromFolder, FILE_ATTRIBUTE_DIRECTORY, ToFolder, _
            FILE_ATTRIBUTE_DIRECTORY)
        Dim rslt As String = relativePath.ToString()
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function

    Function GetRelativePathFileToFolder(FromFile As String, ToFolder As String) As String
        relativePath = New StringBuilder(1024)
        ' The source is a file, so its name is dropped before matching.
        PathRelativePathTo(relativePath, FromFile, FILE_ATTRIBUTE_NORMAL, ToFolder, _
            FILE_ATTRIBUTE_DIRECTORY)
        Dim rslt As String = relativePath.ToString()
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function ' GetRelativePathFileToFolder()

End Module
