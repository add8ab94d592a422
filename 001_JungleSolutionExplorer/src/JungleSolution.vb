' Lists project paths, each serialized as a repeated Project element.
Imports System
Imports System.Xml.Serialization
<Serializable()>
Public Class JungleSolution
    <XmlElement(ElementName:="Project")>
    Public Property Projects() As String()
End Class
