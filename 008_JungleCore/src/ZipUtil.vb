Imports ICSharpCode.SharpZipLib.Zip
''' <summary>
''' Zip archives through SharpZipLib. An empty password means none.
''' </summary>
Public Module ZipUtil
    Public Sub UnZipFiles(ByVal zipPathAndFile As String, ByVal outputFolder As String, ByVal password As String, ByVal deleteZipFile As Boolean)
        NewFastZip(password).ExtractZip(zipPathAndFile, outputFolder, Nothing)
        If deleteZipFile Then IO.File.Delete(zipPathAndFile)
    End Sub

    Public Sub ZipFiles(ByVal inputFolderPath As String, ByVal outputPathAndFile As String, ByVal password As String)
        NewFastZip(password).CreateZip(outputPathAndFile, inputFolderPath, True, Nothing)
    End Sub

    ''' <summary>
    ''' The top folder of the first entry that lies in one, with its trailing "/"; "" if none does.
    ''' </summary>
    Public Function GetFirstFolder(ByVal zipPathAndFile As String, ByVal password As String) As String
        Using zip As New ZipFile(zipPathAndFile)
            If password <> "" Then zip.Password = password
            For Each entry As ZipEntry In zip
                If entry.Name.Contains("/") Then Return entry.Name.Substring(0, entry.Name.IndexOf("/"c) + 1)
            Next
        End Using
        Return ""
    End Function

    Private Function NewFastZip(ByVal password As String) As FastZip
        Dim fz As New FastZip()
        If password <> "" Then fz.Password = password
        Return fz
    End Function
End Module
