' Round-trips an import entry as a Boolean visibility flag followed by a length-prefixed name;
' Cache24Name is neither written nor read.
Imports System.IO
Namespace MonkeyLanguage 
<Serializable>
Public Class ImportDef
    Implements IFastSerializable

    Public Property [Public] As Boolean
    Public Property Name As String
    Friend Cache24Name As String

    Sub ReadNewKWFromStream(ByVal rStream As IO.Stream) Implements IFastSerializable.ReadNewKWFromStream
        Dim br = New BinaryReader(rStream)
        Me.Public = br.ReadBoolean
        Me.Name = br.ReadString
    End Sub

    Sub WriteToStream(ByVal wStream As IO.Stream) Implements IFastSerializable.WriteToStream
        Dim bw = New BinaryWriter(wStream)
        bw.Write(Me.Public)
        ' BinaryWriter.Write(String) throws on Nothing, so Name must be set before writing.
        bw.Write(Me.Name)
    End Sub
End Class
End Namespace
