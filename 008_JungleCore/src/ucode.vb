' Holds stateless string and path helpers for parsing code-like text. Several of them search,
' replace or split while skipping text inside double quotes, and the splitters also skip text
' nested in brackets. Quote tracking is a plain toggle on each double-quote character, so a
' doubled quote closes and reopens quoted text. ProcessFileModifiers walks path segments through
' Get_parm, GetFolder relies on GetShortFileName, and Begins relies on the ASCII-only case folding
' of StrEquals. The rest are a reversible character shift, text-file loading, UTF-8
' reinterpretation and a Win32 call for short paths.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Public Enum JungleEdition As Integer
    MonkeyX
    Pro
    Lite
End Enum

Public Enum TaskBarStatus As Integer
    [Error]
    Indeterminate
    NoProgress
    Normal
    Pause
    None
End Enum

Public Module UltraStrings

#Region "Win32 Native Function Definitons"

    ''' <summary>
    ''' With CharSet Unicode this binds to the wide-character GetShortPathName, and the
    ''' StringBuilder serves as the output buffer whose size is given in characters.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
    Private Function GetShortPathName(<MarshalAs(UnmanagedType.LPTStr)>
                                       ByVal path As String,
                                       <MarshalAs(UnmanagedType.LPTStr)>
                                       ByVal shortPath As StringBuilder,
                                       ByVal shortPathLength As Integer _
                                     ) As Integer
    End Function

#End Region

    ''' <summary>
    ''' Returns the 1-based position of the first match of BUSCAR outside double-quoted text, or 0.
    ''' Quoted characters are masked one-for-one with ChrW(1), so positions in the masked copy match
    ''' the source. Example: in a"x"x, searching x masks to a, ChrW(1), ChrW(1), the quote, x, and
    ''' returns 5.
    ''' </summary>
    Public Function InStrOutsideQuotes(FUENTE As String, BUSCAR As String) As Integer


        Dim IS_Entrecomillada As Boolean = True


        ' Both early branches skip the masking pass when there is no match at all or no quote to
        ' skip.
        If InStr(FUENTE, BUSCAR) = 0 Then

            InStrOutsideQuotes = 0

        ElseIf InStr(FUENTE, """") = 0 Then

            InStrOutsideQuotes = InStr(FUENTE, BUSCAR)

        Else

            Dim SB As New StringBuilder(1024) ' OK hay que buscarlo

            Dim FormaParte As Boolean = False

            SB.Clear()

            For I As Integer = 0 To FUENTE.Length - 1
                Select Case FUENTE.Chars(I)
                    Case """"c
                        If FormaParte = False Then
                            FormaParte = True
                        Else
                            FormaParte = False
                        End If

                End Select

                ' The opening quote is masked along with the quoted text because FormaParte has
                ' just turned True, while the closing quote is kept because it has just turned
                ' False.
                If FormaParte = True Then
                    If FormaParte = IS_Entrecomillada Then
                        SB.Append(ChrW(1))
                    End If
                Else
                    SB.Append(FUENTE.Chars(I))
                End If
            Next


            InStrOutsideQuotes = InStr(SB.ToString, BUSCAR)


        End If

    End Function



    Public Function MTrim(ByVal t As String) As String

        If t Is Nothing Then
            Return ""
        Else
            Return t.Trim
        End If
    End Function


    ''' <summary>
    ''' Replaces find only in unquoted stretches. Example: ReplaceB("a ""a"" a", "a", "b") gives b
    ''' "a" b.
    ''' </summary>
    Public Function ReplaceB(ByVal Str As String, ByVal find As String, ByVal replace As String) As String


        If Str.LastIndexOf(""""c) = -1 Then
            Return Str.Replace(find, replace) ' no hay comillas, reemplazar y punto
        Else
            Dim SB As New StringBuilder
            Dim R As New StringBuilder
            Dim DentroComillas As Boolean = False

            For I As Integer = 0 To Str.Length - 1
                Select Case Str(I)
                    Case """"c
                        If DentroComillas = False Then
                            'entró a las comillas
                            R.Append(SB.ToString.Replace(find, replace))
                            SB.Clear()
                            DentroComillas = True
                        Else
                            ' salió de las comillas
                            R.Append(SB)
                            SB.Clear()
                            DentroComillas = False
                        End If

                End Select

                ' The character is appended after any flush, so an opening quote starts the quoted
                ' stretch and a closing quote starts the next unquoted one.
                SB.Append(Str.Chars(I))
            Next

            ' An unterminated quote leaves the rest of the text unchanged.
            If SB.Length > 0 Then
                If DentroComillas Then
                    R.Append(SB)
                Else
                    R.Append(SB.ToString.Replace(find, replace))
                End If
            End If

            Return R.ToString
        End If
    End Function

#Region "Parametrizador"

    ''' <summary>
    ''' Splits Value at top-level commas through the overload below and returns the pieces.
    ''' </summary>
    Public Function Parametrize(Value As String, Optional IsDataType As Boolean = False,
                               Optional CountOny As Boolean = False) As String()
        Return Parametrize(","c, Value, IsDataType, False)
    End Function

    ''' <summary>
    ''' Splits Value at each Separator that is at bracket depth 0 and outside quotes, dropping the
    ''' separators. There is always one more piece than split points, so an empty Value yields one
    ''' empty string. Example: "f(a,b),c" gives "f(a,b)" and "c".
    ''' </summary>
    Public Function Parametrize(ByVal Separator As Char, Value As String, ByVal IsDataType As Boolean, Optional CountOnly As Boolean = False) As String()
        Dim SB As New StringBuilder(128)
        Dim Lista2 As New List(Of String)
        Dim Parent As Integer = 0
        Dim InQuotes As Boolean = False
        For I As Integer = 0 To Value.Length - 1
            ' The toggle comes first, so the quote characters themselves stay in the pieces.
            If Value.Chars(I) = """"c Then InQuotes = Not InQuotes
            If InQuotes = False Then
                If Value.Chars(I) = "("c Or Value.Chars(I) = "["c Or Value.Chars(I) = "{"c Then
                    Parent += 1
                ElseIf Value.Chars(I) = ")"c Or Value.Chars(I) = "]"c Or Value.Chars(I) = "}"c Then
                    Parent -= 1
                End If

                ' Angle brackets nest only for data types: with IsDataType, "List<a,b>,c" gives
                ' two pieces instead of three.
                If IsDataType = True Then
                    If Value.Chars(I) = "<"c Then
                        Parent += 1
                    End If
                    If Value.Chars(I) = ">"c Then
                        Parent -= 1
                    End If
                End If
            End If

            If Value.Chars(I) = Separator And Parent = 0 And InQuotes = False Then
                If CountOnly = True Then
                    Lista2.Add("")
                Else
                    Lista2.Add(SB.ToString)
                    SB.Clear()
                End If
            Else
                If CountOnly = False Then SB.Append(Value.Chars(I))
            End If
        Next

        ' When counting, the result holds one Nothing element per piece. Example: "a,b" gives an
        ' array of length 2.
        If CountOnly Then
            Lista2.Add("")
            Return New String(Lista2.Count - 1) {}
        Else
            Lista2.Add(SB.ToString)
            Return Lista2.ToArray
        End If
    End Function

#End Region

    ''' <summary>
    ''' Prefix test that ignores case for ASCII letters only; an empty b always matches.
    ''' </summary>
    Public Function Begins(ByVal t As String, ByVal b As String) As Boolean
        Return StrEquals(t, b, Len(b))
    End Function


    ''' <summary>
    ''' True when Value equals any item under the = operator of Visual Basic; with no items it is
    ''' False.
    ''' </summary>
    Public Function CompStr(ByVal Value As String, ByVal ParamArray Items As String()) As Boolean

        For I As Integer = 0 To Items.Length - 1
            If Items(I) = Value Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' With length -1 the whole strings must match. Otherwise only the first Min(length,
    ''' String2.Length) characters are compared, and a String1 shorter than that fails. Example:
    ''' ("Hello", "HE", 3) compares "He" with "HE" and returns True.
    ''' </summary>
    Public Function StrEquals(ByVal String1 As String, ByVal String2 As String,
                              Optional ByVal length As Integer = -1) As Boolean

        If length = -1 Then
            If String1.Length <> String2.Length Then
                Return False
            Else
                length = String2.Length
            End If
        Else
            length = Math.Min(length, String2.Length)
            If length > String1.Length Then
                Return False
            End If
        End If



        For I As Integer = 0 To length - 1
            If String1.Chars(I) <> String2.Chars(I) Then

                Dim c1 = AscW(String1.Chars(I))
                Dim c2 = AscW(String2.Chars(I))

                ' Codes 97–122 map to 65–90, so only a–z fold; accented and other letters must
                ' match exactly.
                If c1 >= 97 And c1 <= 122 Then c1 = c1 - 97 + 65
                If c2 >= 97 And c2 <= 122 Then c2 = c2 - 97 + 65

                If c1 <> c2 Then Return False
            End If
        Next

        Return True
    End Function

#Region "AutoComplete"


    ''' <summary>
    ''' Returns field number (1-based), trimmed, split by a one-character separator outside quotes
    ''' and outside parentheses or square brackets. One enclosing pair of parentheses is dropped
    ''' first. Example: ("(a, f(b,c), d)", 2) gives "f(b,c)". A number past the last field gives "".
    ''' </summary>
    Public Function Get_parm(ByVal source As String, ByVal number As Integer,
                             Optional ByVal separator As String = ",") As String
        Dim temp As String = ""
        Dim insertada As Boolean = False
        Dim CountParents As Long = 0
        Dim Tipo As String
        Dim y As Long = 1
        Dim i As Integer = 1
        source = Trim(source)
        If Left(source, 1) = "(" And Right(source, 1) = ")" Then
            source = Mid(source, 2)
            source = Left(source, Len(source) - 1)
        End If

        While i <= Len(source)
            Tipo = Mid(source, i, 1)
            ' y counts fields. The separator that opens field number is appended to temp too, and
            ' it is removed after the loop.
            If Tipo = separator And CountParents = 0 And insertada = False Then
                y += 1
            End If
            If y = number Then
                temp = temp & Tipo
            End If
            ' Scanning stops once the wanted field is passed.
            If y > number Then Exit While
            If (Tipo = "(" Or Tipo = "[") And insertada = False Then
                CountParents += 1
            End If
            If (Tipo = ")" Or Tipo = "]") And insertada = False Then CountParents -= 1
            If Tipo = """" Then
                ' The second = is a comparison, so this line flips insertada.
                insertada = insertada = False
            End If
            i += 1
        End While

        If Left(temp, 1) = separator Then
            temp = Mid(temp, 2)
        End If
        temp = MTrim(temp)
        Return temp
    End Function

#End Region

#Region "XMLCrypt"
    ''' <summary>
    ''' Shifts each character code below 128 up by 128 and each code above 128 down by 128. For
    ''' codes 0–127 and 129–255, a second call restores the text. Example: "A" (65) becomes 193, and
    ''' 193 becomes 65.
    ''' </summary>
    Public Function SimpleCrypt(ByVal Text As String) As String
        Dim res As String = ""

        For x = 1 To Len(Text)
            If AscW(Mid(Text, x, 1)) < 128 Then res = AscW(Mid(Text, x, 1)) + 128 _
 Else If AscW(Mid(Text, x, 1)) > 128 Then res = AscW(Mid(Text, x, 1)) - 128
            Mid(Text, x, 1) = ChrW(CInt(res))
        Next
        Return Text
    End Function
#End Region

#Region "Normal Functions Only"

    ''' <summary>
    ''' Returns "" when Persistence.SecureFileStream yields Nothing. Otherwise it reads with the
    ''' system default encoding, unless a byte-order mark selects another.
    ''' </summary>
    Public Function LoadTextfile(ByVal filename As String) As String

        Dim FS As FileStream = Persistence.SecureFileStream(filename, FileMode.Open, FileAccess.Read)

        If FS Is Nothing Then Return ""

        Dim SR As New StreamReader(FS, System.Text.Encoding.Default, True)
        Dim F As String = SR.ReadToEnd
        SR.Close()
        FS.Close()

        Return F
    End Function

    ''' <summary>
    ''' Treats each character's Asc code as one raw byte and decodes the bytes as UTF-8. This
    ''' recovers text whose UTF-8 bytes were read as single-byte characters; for example, bytes 195
    ''' and 169 become "é". Invalid sequences become replacement characters instead of throwing.
    ''' </summary>
    Public Function DecodeUTF8(ByVal t As String) As String

        Dim U As New System.Text.UTF8Encoding(False)
        Dim UTF As New System.Text.UTF8Encoding(False, False)
        Dim B(Len(t) - 1) As Byte

        For I As Integer = 0 To UBound(B)
            B(I) = Asc(Mid(t, I + 1, 1))
        Next

        Return UTF.GetString(B)

    End Function

#End Region

    ''' <summary>
    ''' Asks Windows for the 8.3 short form of path, using a 4096-character buffer.
    ''' </summary>
    Public Function GetShortPathForFile(path As String) As String

        Dim shortPath = New StringBuilder(4096)
        GetShortPathName(path, shortPath, shortPath.Capacity)

        Return shortPath.ToString()

    End Function


    Public Function ProcessFileModifiers(ByVal Value As String) As String
        ' Slot 0 stays unused, so UBound(Path) equals the number of kept segments and they sit at
        ' 1 through UBound.
        Dim Path(0) As String
        Dim X As Integer = 1

        ' limpiar
        Value = Value.Replace("/", "\")

        ' procesar
        ' A path rooted in one backslash, as "/home/a" reads here, keeps its root: "\home\a".
        Dim Root As String = If(Value.StartsWith("\") And Not Value.StartsWith("\\"), "\", "")
        ' Field 1 is the empty text before the leading backslash, so the walk starts at field 2.
        If Root <> "" Then X = 2
        Dim F As String = Get_parm(Value, X, "\")
        Dim K As String = ""
        ' The walk stops at the first empty segment, so "a\\b" gives "a" and a leading double
        ' backslash gives "". Segments come from Get_parm, so they are trimmed. Example:
        ' "a/b/../c/./d" gives "a\c\d".
        Do While F <> ""
            If F = ".." Then
                ' A ".." with no segment to remove is dropped.
                If UBound(Path) > 0 Then
                    ReDim Preserve Path(UBound(Path) - 1)
                End If
            ElseIf F <> "." Then
                ReDim Preserve Path(UBound(Path) + 1)
                Path(UBound(Path)) = F
            End If
            X += 1
            F = Get_parm(Value, X, "\")
        Loop

        ' When every segment is cancelled, the result is "" even for a rooted path, as with "\..".
        If UBound(Path) = 0 Then
            Return ""
        Else
            K = Path(1)
            For X = 2 To UBound(Path)
                K &= "\" & Path(X)
            Next

            Return Root & K

        End If
    End Function
#Region "File Naming"

    ''' <summary>
    ''' Returns the text after the last slash or backslash. LastIndexOf is 0-based, so +2 gives the
    ''' 1-based start for Mid. Example: "c:/a/b.txt" gives "b.txt", and a trailing separator gives
    ''' "".
    ''' </summary>
    Public Function GetShortFileName(ByVal filename As String) As String

        filename = filename.Replace("/", "\")
        If filename.Contains("\") Then
            Return Mid(filename, filename.LastIndexOf("\", StringComparison.Ordinal) + 2)
        Else
            Return filename
        End If
    End Function

    ''' <summary>
    ''' Keeps the trailing separator and the caller's slash style, since only the length of the name
    ''' is used. Example: "c:/a/b.txt" gives "c:/a/", and a bare name gives "".
    ''' </summary>
    Public Function GetFolder(ByVal Filename As String) As String
        Return Left(Filename, Len(Filename) - Len(GetShortFileName(Filename)))
    End Function

    ''' <summary>
    ''' Accepts only ASCII letters, digits, underscores and, when allowed, spaces. Dots are
    ''' rejected, so "a.txt" fails, and Nothing or whitespace-only names fail too.
    ''' </summary>
    Public Function IsValidFileName(ByVal Name As String, Optional ByVal AllowSpaces As Boolean = True) As Boolean
        If Name Is Nothing Then Return False
        If MTrim(Name) = "" Then Return False
        Dim C As Char
        For I As Integer = 0 To Name.Length - 1
            C = Name(I)
            Select Case C
                Case "a"c To "z"c
                Case "0"c To "9"c
                Case "A"c To "Z"c
                Case "_"c
                Case " "c
                    If AllowSpaces Then
                        Continue For
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function


#End Region

End Module
