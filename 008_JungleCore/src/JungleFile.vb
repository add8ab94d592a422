' Wraps a file path in a value type whose equality operators ask whether two paths name the same
' file. Each of the three = overloads (struct/struct, struct/string, string/struct) makes both
' sides absolute and returns True on a case-insensitive match. Failing that, it opens both files
' through Win32 CreateFile and compares the volume serial number and file index that
' GetFileInformationByHandle reports. The <> overloads only negate =. The nested structure mirrors
' the native record that call fills in.
Imports System.IO
Imports System.Runtime.InteropServices
Public Structure JungleFile

    ''' <summary>
    ''' Holds the path exactly as given; it is only normalized when a comparison runs.
    ''' </summary>
    Public _internalname As String

    Public Sub New(ByVal filepath As String)
        _internalname = filepath
    End Sub

    Public Sub New(ByVal file As JungleFile)
        _internalname = file._internalname
    End Sub

    Public Overrides Function ToString() As String
        Return _internalname
    End Function

    Public Shared Operator =(ByVal self As JungleFile, ByVal another As JungleFile)
        'Recupera las rutas
        Dim selfpath As String = Path.GetFullPath(self._internalname)
        ' Both paths are made absolute so relative and absolute spellings compare alike; paths
        ' that then differ only in case count as equal before any disk access.
        Dim anotherpath As String = Path.GetFullPath(another._internalname)
        'Salida rapid
        If selfpath.ToLowerInvariant() = anotherpath.ToLowerInvariant() Then Return True
        'Avanzamos
        Return DidFileNamesPointToSameFile(selfpath, anotherpath)
    End Operator
    'Simétricamente
    Public Shared Operator <>(ByVal self As JungleFile, ByVal another As JungleFile)
        ' Inequality is defined purely as the negation of equality, so both follow the same rules.
        Return Not self = another
    End Operator
    'Recuperar con una ruta
    Public Shared Operator =(ByVal self As JungleFile, ByVal another As String)
        'Recupera las rutas
        Dim selfpath As String = Path.GetFullPath(self._internalname)
        Dim anotherpath As String = Path.GetFullPath(another)
        'Salida rapid
        If selfpath.ToLowerInvariant() = anotherpath.ToLowerInvariant() Then Return True
        'Avanzamos
        Return DidFileNamesPointToSameFile(selfpath, anotherpath)
    End Operator
    'Simétricamente
    Public Shared Operator <>(ByVal self As JungleFile, ByVal another As String)
        Return Not self = another
    End Operator
    'Estas mismas opreaciones pero con el otro parámetro
    Public Shared Operator =(ByVal self As String, ByVal another As JungleFile)
        'Recupera las rutas
        Dim selfpath As String = Path.GetFullPath(self)
        Dim anotherpath As String = Path.GetFullPath(another._internalname)
        'Salida rapid
        If selfpath.ToLowerInvariant() = anotherpath.ToLowerInvariant() Then Return True
        'Avanzamos
        Return DidFileNamesPointToSameFile(selfpath, anotherpath)
    End Operator
    'Simétricamente
    Public Shared Operator <>(ByVal self As String, ByVal another As JungleFile)
        Return Not self = another
    End Operator

    Private Shared Function DidFileNamesPointToSameFile(ByVal FileName1 As String, ByVal FileName2 As String) As Boolean
        ' Both native handles are released by the Using blocks, including on the early returns
        ' below.
        Using h1 = CreateFile(FileName1, 0, 7, IntPtr.Zero, 3, &H2000080, IntPtr.Zero)
            Using h2 = CreateFile(FileName2, 0, 7, IntPtr.Zero, 3, &H2000080, IntPtr.Zero)
                ' If either path cannot be opened, the two are reported as different instead of
                ' raising an error.
                If h1.IsInvalid OrElse h2.IsInvalid Then Return False

                Dim FileInfo1 As New BY_HANDLE_FILE_INFORMATION
                Dim FileInfo2 As New BY_HANDLE_FILE_INFORMATION

                Dim Result1 = GetFileInformationByHandle(h1, FileInfo1)
                Dim Result2 = GetFileInformationByHandle(h2, FileInfo2)

                ' A zero return from the native call means failure, also reported as different
                ' files.
                If Result1 = 0 OrElse Result2 = 0 Then Return False

                ' Equal only when the volume serial and both halves of the file index match, so
                ' two different spellings or hard links to one file compare equal.
                Return FileInfo1.nFileIndexLow = FileInfo2.nFileIndexLow AndAlso _
                    FileInfo1.nFileIndexHigh = FileInfo2.nFileIndexHigh AndAlso _
                    FileInfo1.dwVolumeSerialNumber = FileInfo2.dwVolumeSerialNumber
            End Using
        End Using
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetFileInformationByHandle(ByVal hFile As Microsoft.Win32.SafeHandles.SafeFileHandle, ByRef lpFileInformation As BY_HANDLE_FILE_INFORMATION) As Integer
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As UInt32, ByVal dwShareMode As UInt32, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As UInt32, ByVal dwFlagsAndAttributes As UInt32, ByVal hTemplateFile As IntPtr) As Microsoft.Win32.SafeHandles.SafeFileHandle
    End Function

    ''' <summary>
    ''' Field order and types match the native record so it can be filled by reference through
    ''' interop.
    ''' </summary>
    Public Structure BY_HANDLE_FILE_INFORMATION
        Public dwFileAttributes As Integer
        Public ftCreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public ftLastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public ftLastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public dwVolumeSerialNumber As Integer
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public nNumberOfLinks As Integer
        Public nFileIndexHigh As Integer
        Public nFileIndexLow As Integer
    End Structure
End Structure
