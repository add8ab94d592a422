Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Module Relatives

    ''' <summary>
    ''' Output buffer must hold at least MAX_PATH characters, which 1024 covers. The Boolean result
    ''' is ignored: when no relative path exists, such as across drives, the buffer stays empty and
    ''' the functions return an empty string.
    ''' </summary>
    Private Declare Auto Function PathRelativePathTo Lib "shlwapi.dll" _
        (ByVal pszPath As StringBuilder, ByVal pszFrom As String, _
        ByVal dwAttrFrom As Integer, ByVal pszTo As String, _
        ByVal dwAttrTo As Integer) As Boolean
    ''' <summary>
    ''' Marks a path as a folder, so the API uses the path itself as the base.
    ''' </summary>
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    ''' <summary>
    ''' Any value without the directory bit makes the API treat the path as a file and start from
    ''' its parent folder.
    ''' </summary>
    Private Const FILE_ATTRIBUTE_NORMAL As Long = &H80
    Private relativePath As New StringBuilder(1024)
    Function GetRelativePathFileToFile(FromFile As String, ToFile As String) As String
        relativePath = New StringBuilder(1024)
        PathRelativePathTo(relativePath, FromFile, FILE_ATTRIBUTE_NORMAL, ToFile, _
            FILE_ATTRIBUTE_NORMAL)
        Dim rslt As String = relativePath.ToString()
        ' A result with a single leading backslash gets a dot, so "\sub\a.txt" becomes
        ' ".\sub\a.txt". Results starting with "\\" are left as they are.
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function ' GetRelativePathFileToFile()

    Function GetRelativePathFolderToFile(FromFolder As String, ToFile As String) As String
        relativePath = New StringBuilder(1024)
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
        PathRelativePathTo(relativePath, FromFile, FILE_ATTRIBUTE_NORMAL, ToFolder, _
            FILE_ATTRIBUTE_DIRECTORY)
        Dim rslt As String = relativePath.ToString()
        If rslt.StartsWith("\") And Not (rslt.StartsWith("\\")) Then
            rslt = "." + rslt
        End If
        Return rslt
    End Function ' GetRelativePathFileToFolder()

End Module
