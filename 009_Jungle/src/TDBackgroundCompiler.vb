' Runs background compilation of source files grouped into clusters keyed by an ID, and lists
' their errors and warnings in a dockable window. AddCompilationCluster and NeedRecompilation mark
' clusters for compilation. The TimeCheck timer tick starts pending clusters, with at most two
' running at once, drops clusters whose compilation reports Unmatched, and rebuilds the list when
' a refresh is flagged. Each refresh also rebuilds the shared ErrorFiles map and invalidates open
' editors so they repaint. The Running property switches the timer on or off. The two completion
' classes at the end format parameter text and descriptions for member and parameter lists.
Imports JungleCore
Imports TD.SandDock
Imports Jungle.MonkeyLanguage
Imports QWhale.Syntax.CodeCompletion

Public Class TDBackgroundCompiler
    Inherits UserDockableWindow

    ''' <summary>
    ''' Maps a document name to a map of line number to the first ErrorDetails reported for that
    ''' line. It is rebuilt from scratch on every refresh and cleared when the compiler is disabled.
    ''' Because it is Shared, every instance uses the same map.
    ''' </summary>
    Public Shared ErrorFiles As New Dictionary(Of String, Dictionary(Of Integer, ErrorDetails))

    ''' <summary>
    ''' Keyed by cluster ID, and each cluster also stores that ID in ClusterID; the tick uses
    ''' ClusterID as the key when it removes finished clusters.
    ''' </summary>
    Private ReadOnly Clusters As New Dictionary(Of String, MonkeyCompilationCluster)

    ''' <summary>
    ''' Set by RemoveCompilationCluster, by enabling Running, or when any cluster raises its own
    ''' FlagNeedRefresh. The tick clears it after it rebuilds the list.
    ''' </summary>
    Private FlagNeedRefresh As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.ListView1.UseDoubleBuffering(True)
    End Sub

    ''' <summary>
    ''' Re-adding an existing ID keeps the stored cluster and only marks it for compilation. The
    ''' newly created cluster is then discarded. Unlike removal, adding does not flag a list
    ''' refresh.
    ''' </summary>
    Public Sub AddCompilationCluster(ByVal ID As String)
        Dim cc As New MonkeyCompilationCluster()
        If Not Me.Clusters.ContainsKey(ID) Then
            Me.Clusters.Add(ID, cc)
        Else
            cc = Me.Clusters(ID)
        End If
        cc.ClusterID = ID
        cc.CompilationNeeded = True

        StartUp.DebugLog("Added cluster " & ID)
    End Sub

    ''' <summary>
    ''' Kills the cluster's reader process if it is still alive. When Reader or Process is Nothing,
    ''' HasExited? yields Nothing, so the comparison is not True and Kill is skipped; an exception
    ''' from Kill is swallowed. A refresh is flagged even when the ID is unknown.
    ''' </summary>
    Public Sub RemoveCompilationCluster(ByVal ID As String)
        If Me.Clusters.ContainsKey(ID) Then
            Dim cc As MonkeyCompilationCluster = Me.Clusters(ID)
            If cc IsNot Nothing Then
                Try
                    If cc.Reader?.Process?.HasExited = False Then
                        cc.Reader.Process.Kill()
                    End If
                Catch
                End Try
            End If

            Me.Clusters.Remove(ID)
        End If
        FlagNeedRefresh = True
        StartUp.DebugLog("Removed cluster " & ID)
    End Sub

    Public Function CountRunningClusters() As Integer
        Dim tot As Integer
        For Each cc As KeyValuePair(Of String, MonkeyCompilationCluster) In Me.Clusters
            If cc.Value.Running Then tot += 1
        Next
        Return tot
    End Function

    Public Function HasCluster(ByVal ID As String) As Boolean
        Return Me.Clusters.ContainsKey(ID)
    End Function

    ''' <summary>
    ''' Each tick returns early while there is no main window, while the build is unregistered (it
    ''' adds one notice row, only once), or while the preference is set and any connection is
    ''' running.
    ''' </summary>
    Private Sub TimeCheck_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimeCheck.Tick
        If Not Me.DesignMode Then
            Try
                If StartUp.Padre Is Nothing Then Return
                If Not StartUp.Registered Then
                    If Me.ListView1.Items.Count = 0 Then
                        Dim xx As ListViewItem = Me.ListView1.Items.Add("Jungle Lite does not support background compilation")
                        xx.SubItems.Add("Jungle IDE Pro required")
                        xx.SubItems.Add("")
                    End If
                    Return
                End If

                If Preferences.Prefs.Page("Monkey").Value("DisableBackgroundOnConnection", "False") Then
                    For Each connection As JungleConnection In StartUp.Padre.DCConsole.GenerateConnectionsList()
                        If connection.IsRunning Then Return
                    Next
                End If

                Dim anyRunning As Boolean = False

                Dim done As New LinkedList(Of MonkeyCompilationCluster)
                Dim runCount = CountRunningClusters()
                Dim activeCount As Integer = 0
                Dim pending As Integer = 0
                Dim startedCount As Integer = 0
                For Each cc As MonkeyCompilationCluster In Me.Clusters.Values
                    If cc.ClusterID Is Nothing Or cc.ClusterID = "" Then Continue For

                    ' Only files that are unloaded, standalone, or the main file of the main
                    ' project keep their compile request. Any other loaded file has
                    ' CompilationNeeded cleared, so it never starts.
                    Dim csb As BaseLanguage = DocCollection.GetFileLoaded(cc.ClusterID)

                    If (csb IsNot Nothing AndAlso Not csb.IsStandAlone AndAlso Not StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileOfMainProject = cc.ClusterID) Then
                        cc.CompilationNeeded = False
                    End If

                    If Not cc.Running And cc.CompilationNeeded Then
                        ' No more than two clusters compile at once. runCount is taken before the
                        ' loop and startedCount counts the clusters started during it. With one cluster
                        ' already running, one more starts and every later candidate counts as
                        ' pending.
                        If runCount + startedCount < 2 Then
                            ' Clusters that return Unmatched are collected in done and removed
                            ' after the loop, because removing them from Clusters during the For
                            ' Each over its Values would break the enumeration.
                            Dim res As MonkeyCompilationCluster.CompResult = cc.PerformCompilation()
                            If res = MonkeyCompilationCluster.CompResult.Unmatched Then
                                done.AddLast(cc)
                            Else
                                startedCount += 1
                            End If
                        Else
                            pending += 1
                        End If
                    End If

                    If cc.Running Then
                        anyRunning = True
                        activeCount += 1
                    End If

                    If cc.FlagNeedRefresh Then FlagNeedRefresh = True
                Next

                ' Removal uses ClusterID as the key, and any exception is swallowed so that one
                ' failed removal does not stop the rest.
                For Each itm In done
                    Try
                        Me.Clusters.Remove(itm.ClusterID)
                    Catch
                    End Try
                Next

                ' Editors of files that had errors are invalidated before ErrorFiles is cleared,
                ' so stale marks repaint even for files that no longer have errors.
                If FlagNeedRefresh Then
                    Me.ListView1.Items.Clear()
                    For Each x In ErrorFiles.Keys
                        Dim cc As BaseLanguage = DocCollection.GetFileLoaded(x)
                        If cc IsNot Nothing AndAlso cc.EditorOpen Then
                            cc.EditorControl.Invalidate(True)
                        End If
                    Next
                    ErrorFiles.Clear()

                    For Each cl As MonkeyCompilationCluster In Me.Clusters.Values
                        cl.FlagNeedRefresh = False

                        For Each edet As ErrorDetails In cl.ErrorsList
                            Dim itm As ListViewItem = ListView1.Items.Add(edet.Description)
                            itm.SubItems.Add(edet.Document)
                            itm.SubItems.Add(edet.Line & "")
                            itm.Tag = edet
                            ' Image 1 marks a warning and image 0 marks an error, in both loops.
                            If edet.isWarning Then
                                itm.ImageIndex = 1
                            Else
                                itm.ImageIndex = 0
                            End If

                            Dim ed As BaseLanguage = DocCollection.GetFileLoaded(edet.Document)
                            If ed IsNot Nothing AndAlso ed.EditorOpen Then
                                ed.EditorControl.Invalidate(True)
                            End If

                            Dim ed2 As Dictionary(Of Integer, ErrorDetails)
                            If ErrorFiles.ContainsKey(edet.Document) Then
                                ed2 = ErrorFiles(edet.Document)
                            Else
                                ed2 = New Dictionary(Of Integer, ErrorDetails)
                                ErrorFiles.Add(edet.Document, ed2)
                            End If
                            If Not ed2.ContainsKey(edet.Line) Then
                                ed2.Add(edet.Line, edet)
                            End If
                        Next

                        ' Analytics entries go through the same steps as the errors. Errors are
                        ' added first, so an error and an analytics entry on the same line leave
                        ' the error in ErrorFiles.
                        For Each edet As ErrorDetails In cl.AnaliticsList
                            Dim itm As ListViewItem = ListView1.Items.Add(edet.Description)
                            itm.SubItems.Add(edet.Document)
                            itm.SubItems.Add(edet.Line & "")
                            itm.Tag = edet
                            If edet.isWarning Then
                                itm.ImageIndex = 1
                            Else
                                itm.ImageIndex = 0
                            End If

                            Dim ed As BaseLanguage = DocCollection.GetFileLoaded(edet.Document)
                            If ed IsNot Nothing AndAlso ed.EditorOpen Then
                                ed.EditorControl.Invalidate(True)
                            End If

                            Dim ed2 As Dictionary(Of Integer, ErrorDetails)
                            If ErrorFiles.ContainsKey(edet.Document) Then
                                ed2 = ErrorFiles(edet.Document)
                            Else
                                ed2 = New Dictionary(Of Integer, ErrorDetails)
                                ErrorFiles.Add(edet.Document, ed2)
                            End If
                            If Not ed2.ContainsKey(edet.Line) Then
                                ed2.Add(edet.Line, edet)
                            End If
                        Next

                    Next

                    FlagNeedRefresh = False
                End If

                ' anyRunning also counts clusters started during this tick, so the status bar switches to
                ' compiling immediately.
                If anyRunning Then
                    If pending = 0 Then
                        Me.Label1.Text = "Checking source code (" & activeCount & " clusters)"
                    Else
                        Me.Label1.Text = "Checking source code (" & activeCount & " clusters, " & pending & " pending)"
                    End If
                    ' Tells the main window whether background compilation is active, on every
                    ' tick that gets this far.
                    StartUp.Padre.BackgroundCompilerCompiling(True)

                Else
                    Me.Label1.Text = "Ready!"
                    StartUp.Padre.BackgroundCompilerCompiling(False)
                End If

            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reflects whether the timer is enabled. Setting ChkEnable.Checked raises CheckedChanged only
    ''' when the value actually changes. That handler assigns the same value back to Running, so
    ''' this does not loop.
    ''' </summary>
    Public Property Running() As Boolean
        Get
            Return Me.TimeCheck.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.TimeCheck.Enabled = value
            Me.ChkEnable.Checked = value
            Select Case value
                Case True
                    Me.Label1.Text = "Ready!"
                    FlagNeedRefresh = True
                ' Disabling clears the list and ErrorFiles and repaints every open editor, so no
                ' error marks remain visible.
                Case False
                    Me.Label1.Text = "Background compiler has been disabled"
                    Me.ListView1.Items.Clear()
                    FlagNeedRefresh = False
                    ErrorFiles.Clear()
                    For Each f In DocCollection.Files
                        If f IsNot Nothing AndAlso f.EditorOpen Then
                            f.EditorControl.Invalidate(True)
                        End If
                    Next
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Does nothing for an unknown ID; the cluster must first be added with AddCompilationCluster.
    ''' </summary>
    Public Sub NeedRecompilation(ID As String)
        If Me.Clusters.ContainsKey(ID) Then
            Me.Clusters(ID).CompilationNeeded = True
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no cluster has this ID.
    ''' </summary>
    Public Function GetClusterByName(ByVal name As String) As MonkeyCompilationCluster
        If Me.Clusters.ContainsKey(name) Then
            Return Me.Clusters(name)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Jumps to the location of the first selected row, using the ErrorDetails that the refresh
    ''' stored in its Tag.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If Me.ListView1.SelectedItems IsNot Nothing AndAlso Me.ListView1.SelectedItems.Count <> 0 Then
            Dim det As ErrorDetails = TryCast(Me.ListView1.SelectedItems(0)?.Tag, ErrorDetails)
            If det IsNot Nothing Then MonkeyLanguageDocument.JumpToCompilationError(det)
        End If
    End Sub

    ''' <summary>
    ''' The keys are copied into a list first, because RemoveCompilationCluster removes entries from
    ''' Clusters while this loop runs.
    ''' </summary>
    Public Sub CleanProcesses()
        Dim lst = (From kvp In Me.Clusters
                   Select kvp.Key).ToList

        For Each key As String In lst
            Me.RemoveCompilationCluster(key)
        Next
    End Sub

    Private Sub TDBackgroundCompiler_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub

    ''' <summary>
    ''' Saves the state as the string "True" or "False" under the BackgroundCompiler preference, and
    ''' only when preferences are loaded.
    ''' </summary>
    Private Sub ChkEnable_CheckedChanged(sender As Object, e As EventArgs) Handles ChkEnable.CheckedChanged
        Me.Running = Me.ChkEnable.Checked
        If Preferences.Prefs IsNot Nothing Then
            Preferences.Prefs.Page("Monkey").Value("BackgroundCompiler", "True") = Me.Running.ToString
        End If
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class

''' <summary>
''' Adds MonkeyDesc to the list member; MonkeyParameterInfo.GetDescription shows it in place of the
''' generated description whenever it is not empty.
''' </summary>
Public Class MonkeyListMemberParameter
    Inherits VbListMember

    Public Property MonkeyDesc As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds the parameter text and wraps the current parameter in bold tags. The tag opens before
    ''' the separator: with x and y and current index 1, the result is "(x&lt;b&gt;, y&lt;/b&gt;)".
    ''' With no Parameters it returns "()".
    ''' </summary>
    Public Overrides Function GetParamText(useFormatting As Boolean) As String
        If Me.Parameters Is Nothing Then
            Return "()"
        End If
        Dim index As Integer = 0
        Dim s As String = "("
        For Each param As IParameterMember In Me.Parameters
            Dim [select] As Boolean = index = Me.CurrentParamIndex
            If [select] Then
                s += "<b>"
            End If
            If index > 0 Then
                s += ", "
            End If

            s += param.Name
            If param.Qualifier <> "" Then
                s = s + " " + param.Qualifier
            End If
            If [select] Then
                s += "</b>"
            End If
            index += 1
        Next
        s += ")"
        Return s
    End Function
End Class
''' <summary>
''' Formats parameter-list columns and descriptions, giving Int as the type when a parameter has no
''' DataType.
''' </summary>
Public Class MonkeyParameterInfo
    Inherits VbParameterInfo

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Column 0 is the name, column 1 is ":type" (for example ":Int" when DataType is empty),
    ''' column 2 is the qualifier with a leading space, columns 3 and 4 are ParamText, and any other
    ''' column is empty.
    ''' </summary>
    Public Overrides Function GetColumnText(index As Integer, column As Integer) As String
        Select Case column
            Case 0
                Return Me(index).DisplayText

            Case 1
                If Me(index).DataType IsNot Nothing AndAlso Me(index).DataType <> "" Then
                    Return ":" & Me(index).DataType
                Else
                    Return ":Int"
                End If

            Case 2
                If Me(index).Qualifier <> "" Then
                    Return " " + Me(index).Qualifier
                Else
                    Return ""
                End If

            Case 3, 4
                Return Me(index).ParamText
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' A non-empty MonkeyDesc is returned as green italic markup. Otherwise the text is built as
    ''' name, type and qualifier: DisplayText "Foo" with no DataType and no qualifier gives
    ''' "Foo:Int".
    ''' </summary>
    Public Overrides Function GetDescription(index As Integer) As String
        Dim monkey = TryCast(Me(index), MonkeyListMemberParameter)
        If monkey IsNot Nothing AndAlso monkey.MonkeyDesc <> "" Then
            Return "<Font Color=green><i>" + monkey.MonkeyDesc + "</i></Font>"
        End If

        Dim str As String = ""
        str = Me(index).DisplayText
        If Me(index).DataType IsNot Nothing AndAlso Me(index).DataType <> "" Then
            str = str + ":" + Me(index).DataType
        Else
            str = str & ":Int"
        End If
        If Me(index).Qualifier <> "" Then
            str = str + " " + Me(index).Qualifier
        End If
        Return str
    End Function

End Class
