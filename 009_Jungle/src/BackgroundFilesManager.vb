' Returns a file's text with each line feed replaced by Chr(1) and each carriage return by Chr(3),
' taking it from the loaded document when DocCollection reports one and otherwise reading it from
' disk. Results are cached under the lowercased filename, and a cached entry is returned before
' either source is read. Entries stay until RemoveFileFromCache drops them, so callers must evict
' a file after it changes.
Imports System.Text
Imports System.IO
Imports JungleCore

Public Class BackgroundFilesManager

    Private ReadOnly FilesCache As New Dictionary(Of String, String)

    Public Function GetFileContents(filename As String) As String
        Dim Doc = DocCollection.GetFileLoaded(filename)
        ' A Static local keeps this builder between calls on the same instance, so it is cleared
        ' before each use.
        Static sb As New StringBuilder(4096)

        If Doc IsNot Nothing Then
            If FilesCache.ContainsKey(filename.ToLowerInvariant) Then
                Return FilesCache(filename.ToLowerInvariant)
            End If
            sb.Clear()
            sb.Append(Doc.TextSource.Text)
            sb.Replace(vbLf, Chr(1))
            sb.Replace(vbCr, Chr(3))
            Try
                ' If the key already exists, Add throws, the Catch swallows it, and the freshly
                ' built text is still returned.
                FilesCache.Add(filename.ToLowerInvariant, sb.ToString)
            Catch
            End Try
            Return sb.ToString
        Else
            If FilesCache.ContainsKey(filename.ToLowerInvariant) Then
                Return FilesCache(filename.ToLowerInvariant)
            End If
            If Not File.Exists(filename) Then
                ' A missing file gives an empty string and adds no cache entry.
                Return String.Empty
            End If

            Dim sf = Persistence.SecureFileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As New StreamReader(sf)
            Dim t As String = sr.ReadToEnd
            sr.Close()
            sf.Close()
            ' For example, "a" & vbCrLf & "b" becomes "a" & Chr(3) & Chr(1) & "b".
            t = t.Replace(vbLf, Chr(1)).Replace(vbCr, Chr(3))
            Try
                FilesCache.Add(filename.ToLowerInvariant, t)
            Catch
            End Try
            Return t
        End If
    End Function

    Public Sub RemoveFileFromCache(filename As String)
        If FilesCache.ContainsKey(filename.ToLowerInvariant) Then
            Try
                FilesCache.Remove(filename.ToLowerInvariant)
            Catch
            End Try
        End If
    End Sub
End Class
