' Holds the inputs of a parse and a framework description that can be saved to and loaded from a
' binary stream. MonkeyFramework writes a version tag, the Targets strings, the RootModuleFolders
' strings and an optional Framework keyword, and reads them back in the same order. A tag that
' does not match on read raises a FormatException. Reading resets KeyWord's shared cache and
' counter first, so keyword deserialization starts from an empty state.
Imports System.IO
Imports QWhale.Common
Imports Jungle.CodeDom.SyntaxNodes

Namespace MonkeyLanguage

    ''' <summary>
    ''' Serializable holder of per-parse inputs; KeywordResult and PendingInferenceKeywords start as
    ''' new empty instances rather than Nothing.
    ''' </summary>
    <Serializable()>
    Public Class MonkeyParserData
        Public Text As String
        Public ContextPath As String
        Public ModuleName As String
        Public KeywordResult As KeyWord = New KeyWord
        Public PendingInferenceKeywords As LinkedList(Of KeyWord) = New LinkedList(Of KeyWord)


        Public FileOnDisk As String

        ''' <summary>
        ''' Indicates that autolist always includes the module name in at the beginning and allow creating namespaces without "using" directive
        ''' </summary>
        Public IsModuleDatabase As Boolean = False
    End Class

    <Serializable()>
    Public Class MonkeyFramework
        Implements IFastSerializable

        ''' <summary>
        ''' Written first and compared verbatim on read, so changing this text makes every
        ''' previously written stream unreadable.
        ''' </summary>
        Private Const VERSIONID As String =
            "The Beatles are the best music band of all ages and if you are reading this, you have too much free time. Do you really need to" &
            " spend time disassembling binary raw data documents? Come on...."
        Property [Targets] As String()
        Property [RootModuleFolders] As String()
        Property [Framework] As KeyWord

        Public Sub New()

        End Sub

        Public Sub ReadNewKWFromStream(rStream As Stream) Implements IFastSerializable.ReadNewKWFromStream
            ' Shared KeyWord state is cleared before any keyword is read, so entries from an
            ' earlier load do not remain in the cache.
            KeyWord.binaryCache.Clear()
            KeyWord.kwCount = 0
            Dim br As BinaryReader = New BinaryReader(rStream)
            Dim J As String = br.ReadString()
            If Not (J = VERSIONID) Then
                Throw New System.FormatException(String.Format("Unexpected serialized format. Expected version is '{0}' but version found was '{1}'", VERSIONID, J))
            End If
            ' Count prefix written by WriteToStream; a count of 0 gives ReDim(-1), which is an
            ' empty array, and a negative count leaves Targets unchanged.
            Dim Start As Integer = br.ReadInt32()
            If Start >= 0 Then
                ReDim Targets(Start - 1)
                For s As Integer = 0 To Start - 1
                    Targets(s) = br.ReadString()
                Next
            End If

            Start = br.ReadInt32()
            If Start >= 0 Then
                ReDim RootModuleFolders(Start - 1)
                For s As Integer = 0 To Start - 1
                    RootModuleFolders(s) = br.ReadString()
                Next
            End If

            ' This flag mirrors WriteToStream: False means no Framework keyword follows in the
            ' stream.
            If br.ReadBoolean() Then
                Framework = KeyWord.ReadKWFromStream(rStream)
            End If
        End Sub

        Public Sub WriteToStream(wStream As Stream) Implements IFastSerializable.WriteToStream
            Dim tr As BinaryWriter = New BinaryWriter(wStream)
            tr.Write(VERSIONID)

            ' The write order here must match ReadNewKWFromStream exactly, because the reader has
            ' no field markers to resynchronize on.
            tr.Write(Targets.Length)
            For s As Integer = 0 To Targets.Length - 1
                tr.Write(Targets(s))
            Next

            tr.Write(RootModuleFolders.Length)
            For s As Integer = 0 To RootModuleFolders.Length - 1
                tr.Write(RootModuleFolders(s))
            Next

            If Framework Is Nothing Then
                tr.Write(False)
            Else
                tr.Write(True)
                Framework.WriteToStream(wStream)
            End If
        End Sub
    End Class


End Namespace
