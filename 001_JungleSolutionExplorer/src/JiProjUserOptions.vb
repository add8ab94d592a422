' Holds per-user project state for XML serialization: per-file options, and which tree folders are
' expanded.
Imports System
Imports System.Xml.Serialization
<Serializable()>
Public Class JiProjUserOptions
    Public Property Files As New System.Collections.Generic.List(Of DocUserOptions)
    Public Property Folders As New System.Collections.Generic.List(Of FolderStatus)
    <Serializable>
    Public Class FolderStatus
        ''' <summary>
        ''' Written as an XML attribute, not a child element.
        ''' </summary>
        <XmlAttribute("NodePath")>
        Public Property NodePath As String
        <XmlAttribute("Expanded")>
        Public Property Expanded As Boolean
    End Class
End Class
