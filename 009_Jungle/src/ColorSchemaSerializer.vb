Imports System.Drawing

''' <summary>
''' Serialize the different styles color to file/load
''' </summary>
<Serializable()> _
Public Class ColorSchemaSerializer

    Public Sub New()

    End Sub


    Public Property Styles As String


    Public Property Colors As New List(Of NamedColor)


    Public Sub AddColor(ColorName As String, Color As System.Drawing.Color)
        Dim Named As New NamedColor
        Named.ColorName = ColorName
        ' Stored as the packed ARGB integer so it fits an XML attribute; Color.FromArgb turns it
        ' back into a Color.
        Named.Color = Color.ToArgb()
        ' Names are not checked, so a repeated name adds a second entry.
        Colors.Add(Named)
    End Sub


End Class


''' <summary>
''' A Color with a Name
''' </summary>
<Serializable()> _
Public Class NamedColor

    <System.Xml.Serialization.XmlAttribute()>
    Public Property ColorName As String
    <System.Xml.Serialization.XmlAttribute()>
    Public Property Color As Integer
End Class
