' Holds a list of settings pages and finds one by name, caching each hit in a dictionary keyed by
' its lowercased name. The indexer's setter renames the given page to the index name, adds it if
' it is absent and resets the cache to hold just that page.
Imports System.Collections.Generic
Imports JungleCore.UltraStrings
''' <summary>
''' Define the multipage settings definitions
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class AppProperties
#Region " Manage the stored pages "

    Private _Pages As New List(Of SettingsPage)
        Public Property Pages() As List(Of SettingsPage)
            Get
                Return _Pages
            End Get
            Set(ByVal value As List(Of SettingsPage))
                _Pages = value
            End Set

        End Property

    Default Public Property Page(ByVal Name As String) As SettingsPage
        Get
            If Pages Is Nothing Then Return Nothing

            Dim p As SettingsPage = Nothing
            ' A cached page is returned without rescanning Pages or calling StrEquals.
            If PagesCache.TryGetValue(Name.ToLowerInvariant, p) Then
                Return p
            Else
                For Each p In Pages
                    If StrEquals(p.PageName, Name, -1) Then
                        ' The key comes from PageName rather than Name, which is the same key when
                        ' the two differ only in case.
                        PagesCache.Add(p.PageName.ToLowerInvariant, p)
                        Return p
                    End If
                Next
            End If

            Return Nothing
        End Get
        Set(ByVal value As SettingsPage)
            value.PageName = Name
            If Not Pages.Contains(value) Then Pages.Add(value)
            ' Clearing drops every other cached page, and the getter re-adds each one on its next
            ' lookup.
            PagesCache.Clear()
            PagesCache(Name.ToLowerInvariant) = value
        End Set
    End Property

#End Region


    Dim PagesCache As New Dictionary(Of String, SettingsPage)


   
End Class
