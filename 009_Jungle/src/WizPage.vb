''' <summary>
''' Wizard page contract: cancel and next checks, the following page, browser hookup, caption.
''' </summary>
Public Interface WizPage

    Function CancelRequested() As Boolean
    Function NextRequested() As Boolean
    Function NextPage() As WizPage
    Sub PageSetInBrowser(ByVal browser As WizBrowser)
    Property PageCaption() As String
End Interface
