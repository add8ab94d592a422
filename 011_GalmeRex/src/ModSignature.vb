Imports System.Xml.Serialization

''' <summary>
''' A module's signature: the .lmbs file beside the module (XML), and the copy its publisher serves
''' at UpdateURL. The module's zip sits beside the served signature (same URL, .zip).
''' </summary>
Public Class ModSignature
    Public Property Name As String = ""
    Public Property VersionString As String = ""
    Public Property ShortDescription As String = ""
    Public Property UpdateURL As String = ""
    Public Property MoreInfoURL As String = ""

    ''' <summary>The .lmbs file this signature was loaded from; its folder is the module's.</summary>
    <XmlIgnore> Public Property FileName As String

    Public Shared Function LoadModSignature(ByVal file As String) As ModSignature
        Try
            Using stream As IO.Stream = IO.File.OpenRead(file)
                Dim sig = FromXml(stream)
                sig.FileName = file
                Return sig
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Friend Shared Function FromXml(ByVal stream As IO.Stream) As ModSignature
        Return CType(New XmlSerializer(GetType(ModSignature)).Deserialize(stream), ModSignature)
    End Function

    Public Sub Save(ByVal file As String)
        Using writer As New IO.StreamWriter(file)
            Call New XmlSerializer(GetType(ModSignature)).Serialize(writer, Me)
        End Using
        FileName = file
    End Sub
End Class
