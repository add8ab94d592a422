' Defines a named string setting with display metadata, pages that group settings, and an ordering
' for them. XmlSerializer writes only each Setting's Name and Value and the page's name,
' description and Settings list; every other Setting property is XmlIgnore and must be refilled by
' code after loading. The default Value properties read and write settings by name. The string
' getter caches hits in a private dictionary that RemoveByName keeps in step, and SortSettings
' orders the list with SettingComparer.
Option Strict On
Imports System.Windows.Forms
Imports JungleCore

''' <summary>
''' The value is always held as a string whatever its Kind, so each editing control converts it; a
''' slider, for example, expects text that CInt can parse.
''' </summary>
<Serializable()> _
Public Class Setting
    <Xml.Serialization.XmlAttribute()> _
    Public Property Name As String
    <Xml.Serialization.XmlAttribute()> _
    Public Property Value As String
    <Xml.Serialization.XmlIgnore()> _
    Public Property ToolTip As String
    <Xml.Serialization.XmlIgnore()> _
    Public Property Kind As eKind
    <Xml.Serialization.XmlIgnore()> _
    Public Property MaxValue As Integer
    <Xml.Serialization.XmlIgnore()> _
    Public Property MinValue As Integer
    <Xml.Serialization.XmlIgnore()> _
    Public Property Label As String
    <Xml.Serialization.XmlIgnore()> _
    Public Property OptionsList As String
    <Xml.Serialization.XmlIgnore()> _
    Public Property RestartRequiered As Boolean
    <Xml.Serialization.XmlIgnore()> _
    Public Property Order As Integer
    <Xml.Serialization.XmlIgnore()> _
    Public Property BeginGroup As Boolean = False
    <Xml.Serialization.XmlIgnore()> _
    Public Property AllowReset As Boolean = False


End Class
<Serializable()> _
Public Class SettingsPage
    ''' <summary>
    ''' One shared comparer serves every page's SortSettings.
    ''' </summary>
    Private Shared Order As New SettingComparer


    Public Property Settings As New Generic.List(Of Setting)
    <Xml.Serialization.XmlAttribute("Name")> _
    Public Property PageName As String
    <Xml.Serialization.XmlAttribute("Description")> _
    Public Property SectionDisplayName As String
    ''' <summary>
    ''' Lookup cache keyed by lowercased name. It is private, so XmlSerializer skips it and it
    ''' starts empty after loading; only the string getter fills it.
    ''' </summary>
    Private SettingsDictionary As New Generic.Dictionary(Of String, Setting)

    <Xml.Serialization.XmlIgnore()> _
    Default Public Property Value(Name As String, [Default] As String) As String
        Get
            If Settings Is Nothing Then Return [Default]
            Dim Output As Setting = Nothing
            ' A cache hit returns the same Setting object the list holds, so values that the
            ' setters change in place are seen here too.
            If SettingsDictionary.TryGetValue(Name.ToLowerInvariant, Output) Then Return Output.Value
            For Each S As Setting In Settings
                If StrEquals(S.Name, Name, -1) Then
                    SettingsDictionary.Add(S.Name.ToLowerInvariant, S)
                    Return S.Value
                End If
            Next
            Return [Default]
        End Get
        Set(NewValue As String)

            If Settings Is Nothing Then
                Settings = New Generic.List(Of Setting)
            End If
            For Each S As Setting In Settings
                If StrEquals(S.Name, Name, -1) Then
                    S.Value = NewValue : Exit Property

                End If
            Next
            ' An unknown name is added as a new InputField setting only when Default matches "f";
            ' otherwise the assignment is dropped.
            If StrEquals([Default], "f", -1) Then
                Dim NS As New Setting : NS.Name = Name : NS.Kind = eKind.InputField : NS.Value = NewValue : Me.Settings.Add(NS)
            End If
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> _
    Default Public Property Value(Name As String, [Default] As Boolean) As String
        Get
            If Settings Is Nothing Then Return CStr([Default])
            For Each S As Setting In Settings
                If StrEquals(S.Name, Name, -1) Then Return S.Value
            Next
            Return CStr([Default])
        End Get
        Set(NewValue As String)

            If Settings Is Nothing Then
                Settings = New Generic.List(Of Setting)
            End If
            For Each S As Setting In Settings
                If StrEquals(S.Name, Name, -1) Then
                    S.Value = NewValue : Exit Property

                End If
            Next
            ' With a Boolean default, True creates a missing setting and False drops the write.
            If [Default] Then
                Dim NS As New Setting : NS.Name = Name : NS.Kind = eKind.InputField : NS.Value = NewValue : Me.Settings.Add(NS)
            End If
        End Set
    End Property

    Public Function GetSetting(name As String) As Setting
        ' The name is lowercased before matching, and entries with no name are skipped rather than
        ' passed to StrEquals.
        name = name.ToLowerInvariant
        For Each S As Setting In Settings

            If S.Name Is Nothing Then Continue For
            If StrEquals(S.Name, name, -1) Then Return S
        Next
        Return Nothing
    End Function
    Public Function RemoveByName(Name As String) As Boolean
        Dim S As Setting = GetSetting(Name)
        If Not S Is Nothing Then
            Settings.Remove(S)
            ' The cache entry is dropped too, or the string getter would keep returning the
            ' removed setting.
            SettingsDictionary.Remove(S.Name.ToLowerInvariant)
            Return True
        Else
            Return False

        End If
    End Function

    Public Sub SortSettings()
        Me.Settings.Sort(Order)
    End Sub


End Class
Friend Class SettingComparer
    Implements Generic.IComparer(Of Setting)
    ''' <summary>
    ''' Sorts by Order ascending, then by Label ordinally; for example, two settings with Order 1
    ''' and labels "b" and "A" come out "A" first, since 'A' is 65 and 'b' is 98.
    ''' </summary>
    Public Function Compare(x As Setting, y As Setting) As Integer Implements Generic.IComparer(Of Setting).Compare
        If x.Order < y.Order Then Return -1
        If x.Order > y.Order Then Return +1
        Return String.CompareOrdinal(x.Label, y.Label)
    End Function

End Class
