''' <summary>
''' Where a search looks: this file, open tabs, all files, or the selection.
''' </summary>
Friend Enum SearchScope
    ThisFile
    AllTabbedDocuments
    AllFiles
    SelectedText
End Enum
