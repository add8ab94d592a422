' Turns the FindReplace panel's controls into a TextSource.SearchOptions flag set, the form in
' which SearchManager receives its search options. Each checked box adds one flag.
Imports QWhale.Editor
Module SearchScopes

    'Copies the options needed to control a search from a FindReplace panel
    Public Function GenerateSearchOptions(ByVal Panel As Jungle.FindReplace.FindReplacePanel) As TextSource.SearchOptions

        Dim SearchOpt As TextSource.SearchOptions
        If Panel.ChkHiddenText.Checked Then
            SearchOpt = SearchOpt Or TextSource.SearchOptions.SearchHiddenText
        End If

        If Panel.ChkMatchCase.Checked Then
            SearchOpt = SearchOpt Or TextSource.SearchOptions.MatchCase
        End If

        If Panel.ChkUseRegex.Checked Then
            SearchOpt = SearchOpt Or TextSource.SearchOptions.UseRegex
        End If

        If Panel.ChkWholeWord.Checked Then
            SearchOpt = SearchOpt Or TextSource.SearchOptions.WholeWord
        End If

        ' The Ranges flag comes from the scope combo's fourth entry, not from a checkbox. The
        ' other scope entries add no flag.
        If Panel.CmbScope.SelectedIndex = 3 Then
            SearchOpt = SearchOpt Or TextSource.SearchOptions.Ranges
        End If

        Return SearchOpt
    End Function

End Module
