' Holds one outline region's start and end points, nesting level, texts and expanded state as a
' serializable record, with XML element names set per property.
Imports System.Drawing

<Serializable()> Public Class FolableRegion

#Region " Properties "
    <Xml.Serialization.XmlElement(ElementName:="Collapsed_Text")> _
    Public Property DisplayText As String

    <Xml.Serialization.XmlElement(ElementName:="EndPoint")> _
    Public Property EndPoint As Point

    ''' <summary>
    ''' IsEmpty and Text have no XmlElement attribute, so XmlSerializer writes them under their own
    ''' property names.
    ''' </summary>
    Public Property IsEmpty() As Boolean

    <Xml.Serialization.XmlElement(ElementName:="ASTNestingLevel")> _
    Public Property Level As Integer

    <Xml.Serialization.XmlElement(ElementName:="StartPoint")> _
    Public Property StartPoint As Point

    Public Property Text As String

    <Xml.Serialization.XmlElement(ElementName:="Expanded")> _
    Public Property Visible As Boolean
#End Region

End Class
