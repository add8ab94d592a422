' Dialog that shows one tree node per settings page and edits the caller's AppProperties in place.
' InitExplorer must run first: it builds the tree and stores an XML snapshot of the settings. The
' OK button hands that snapshot to ValidateResults handlers as the previous values, and the Cancel
' button copies it back into the live settings. Accept tells the caller which button closed the
' form.
Imports System.Windows.Forms
Imports JungleCore

Public Class SettingsExplorer
    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ' Falls back to the designer font if the system font cannot be applied.
            Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        Catch
        End Try

    End Sub
    Public Sub InitExplorer(AppSettings As AppProperties)
        For Each P As SettingsPage In AppSettings.Pages
            Dim Node As TreeNode = Me.SettingsTree.Nodes.Add(P.PageName)
            Node.Tag = P
        Next
        Dim X As New Xml.Serialization.XmlSerializer(AppSettings.GetType)
        Dim SW As New System.IO.StringWriter
        X.Serialize(SW, AppSettings)
        SW.Close()
        Dim SB = SW.GetStringBuilder
        ' The serialized text is an independent copy, so later edits to the live Setting objects
        ' do not alter it.
        RestoreBuffer = SB.ToString
        Settings = AppSettings

    End Sub

    Private Sub SettingsTree_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles SettingsTree.AfterSelect
        Dim Node As TreeNode = Me.SettingsTree.SelectedNode
        If Node Is Nothing Then Exit Sub
        Dim P As SettingsPage = TryCast(Node.Tag, SettingsPage)
        If Not P Is Nothing Then
            Me.SettingsPageDisplay.LoadPage(P)
        End If
        Me.LblPageName.Text = P.PageName
    End Sub
    ''' <summary>
    ''' Handlers can compare PreviousValues with the edited settings and set Cancel to True to keep
    ''' the dialog open.
    ''' </summary>
    Public Event ValidateResults(ByVal Sender As SettingsExplorer, PreviousValues As AppProperties, ByRef Cancel As Boolean)
    Public Property Accept As Boolean = False
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Cancel As Boolean = False
        Dim SettingsSnapShot As New AppProperties
        Dim X As New Xml.Serialization.XmlSerializer(SettingsSnapShot.GetType)

        Dim SR As New System.IO.StringReader(RestoreBuffer)
        Try
            ' If deserialization throws, handlers receive the empty AppProperties constructed
            ' above.
            SettingsSnapShot = TryCast(X.Deserialize(SR), AppProperties)
        Catch

        End Try
        SR.Close()
        RaiseEvent ValidateResults(Me, SettingsSnapShot, Cancel)
        If Cancel Then Exit Sub
        Accept = True
        Me.Close()
    End Sub
    Private RestoreBuffer As String
    Private Settings As AppProperties
    Private Sub ButCancel_click(sender As Object, e As EventArgs) Handles ButCancel.Click
        Dim OldVersion As New AppProperties
        Dim X As New Xml.Serialization.XmlSerializer(OldVersion.GetType)

        Dim SR As New System.IO.StringReader(RestoreBuffer)
        Try
            OldVersion = TryCast(X.Deserialize(SR), AppProperties)
        Catch

        End Try
        SR.Close()

        For Each P As SettingsPage In Settings.Pages
            For Each s As Setting In P.Settings
                ' Each live setting gets its snapshot value by page name and setting name; a
                ' setting missing from the snapshot gets the empty string.
                s.Value = OldVersion(P.PageName)(s.Name, "")
            Next
        Next
        Accept = False
        Me.Close()
    End Sub
    Public Sub ShowSetting(PageName As String, SettingName As String)
        For Each T As TreeNode In Me.SettingsTree.Nodes
            If StrEquals(T.Text, PageName, -1) Then
                ' Selecting the node raises AfterSelect, which loads the page's controls into
                ' SettingsPageDisplay so that the search below can find them.
                Me.SettingsTree.SelectedNode = T
                For Each C As Control In Me.SettingsPageDisplay.Controls
                    Dim GUI As SettingGui = TryCast(C, SettingGui)

                    If Not GUI Is Nothing Then
                        If StrEquals(GUI.Setting.Name, SettingName, -1) Then
                            Me.ActiveControl = C
                            GUI.RequestActivation()
                        End If
                    End If
                Next
            End If
        Next

    End Sub
End Class
