' Turns a click on a search result into a jump to the matching place in a loaded document, and
' re-applies the dark colour setting when the panel docks or pops up. Each result carries a link
' that names the file, column and line.
Imports JungleCore
Imports JungleSuperTree

Public Class Search_Result_List

    Private Sub SearchList_NodeAction(ByVal Sender As JungleSuperTree.SuperTreeNode, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchList.NodeAction
        If Sender.ClickLink <> "" Then
            Dim ft As String = Sender.ClickLink
            ft = Strings.Left(ft, ft.LastIndexOf("<", System.StringComparison.OrdinalIgnoreCase))
            Dim ln, cl As Integer
            ln = CInt(Val(Sender.ClickLink.Substring(Sender.ClickLink.LastIndexOf(",", System.StringComparison.OrdinalIgnoreCase) + 1)))
            cl = CInt(Val(Sender.ClickLink.Substring(Sender.ClickLink.LastIndexOf("<", System.StringComparison.OrdinalIgnoreCase) + 1)))

            ' Only files already open are searched, so a result for a closed file shows a message
            ' and does nothing else.
            Dim dc As BaseLanguage = DocCollection.GetFileLoaded(ft)
            If dc Is Nothing Then
                IOUtils.Msg("Can't find the file " & ft)
                Exit Sub

            End If
            Padre.Jumps.JumpTo(dc.FileName, New Point(cl, ln), JumpManager.JumpPosition.Centered, False)
            Try
                ' Gives focus back to the list after the jump so the next result can be picked at
                ' once; a failure here is ignored.
                Padre.ActiveControl = SearchList
            Catch
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Docking or opening as an auto-hide popup can reset colours, so the DarkLayout preference is
    ''' applied to this panel again.
    ''' </summary>
    Private Sub FixAutoColors(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoHidePopupOpened, Me.DockSituationChanged
        If Padre IsNot Nothing Then
            Padre.SetDarkColors(CBool(Preferences.Prefs.Page("General").Value("DarkLayout", "False")), Me)
        End If

    End Sub


    Private Sub SearchList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchList.Load

    End Sub

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
End Class
