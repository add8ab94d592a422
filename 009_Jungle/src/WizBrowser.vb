Imports Divelements.WizardFramework
Public Class WizBrowser

    'This is private since we want the change in place.
    Private curPage As WizPage
    Public Sub New()
        Me.InitializeComponent()
    End Sub
    'Make us aware when the user/wizard requests an exitclick..
    Public Event CloseRequested(ByVal sender As WizBrowser, ByVal e As System.EventArgs)
    'Make us aware when the user/wizard requests a next page.
    Public Event NextRequested(ByVal sender As WizBrowser, ByVal e As System.EventArgs, ByVal nextPage As WizPage)
    'This is the property that we'll store the current page in.
    Public Property Page() As WizPage
        Get
            Return Me.curPage
        End Get
        Set(ByVal value As WizPage)
            ' Only a WizPage that is also a Control gets shown. Otherwise only the caption
            ' changes, and curPage keeps the old page.
            Dim newPage As System.Windows.Forms.Control = TryCast(value, System.Windows.Forms.Control)

            If Not value Is Nothing Then
                Me.Label2.Text = value.PageCaption
            End If
            'We add the new page here.
            If Not newPage Is Nothing Then
                ' Clear removes the old page from the panel, and the old page is then disposed.
                Dim oldControls(Me.PageBrowser.Controls.Count - 1) As System.Windows.Forms.Control
                Me.PageBrowser.Controls.CopyTo(oldControls, 0)
                Me.PageBrowser.Controls.Clear()
                For Each oldControl As System.Windows.Forms.Control In oldControls
                    If Not oldControl Is newPage Then
                        oldControl.Dispose()
                    End If
                Next
                ' PageSetInBrowser is called after the page is added, so the page's changes to
                ' ButNext, such as disabling it, are made last.
                Me.PageBrowser.Controls.Add(newPage)
                'show it
                newPage.Dock = DockStyle.Fill
                'Sets the current page.
                Me.curPage = value
                'Tell the page that we are the browser - also help with events.
                value.PageSetInBrowser(Me)

            End If
        End Set
    End Property
    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' Page must be set before either button is used.
        If Me.Page.CancelRequested() Then
            RaiseEvent CloseRequested(Me, New EventArgs)
        End If
    End Sub

    Private Sub ButNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButNext.Click
        ' NextRequested runs before NextPage, so a page can store its selection first. NextPage
        ' builds a new page on every call.
        If Page.NextRequested() Then
            'Raise next requested id we'll chekc for a page in handler
            RaiseEvent NextRequested(Me, New EventArgs, Page.NextPage)
        End If
    End Sub

End Class
