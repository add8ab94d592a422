' Base class for every open document in the editor: it holds a document's full file name, its text
' source and an optional editor tab, and gives language subclasses overridable hooks for lexing,
' completion, menus and compiling. Opening and closing both go through the EditorOpen setter,
' which builds or tears down the EditorControl. RequestClose decides whether to prompt, save,
' discard or keep the editor state in Serializer so the next open can restore it. SaveMe chooses
' an encoding with GetSaveEncoding and resets the timestamp that CheckTimeStamp uses to spot
' outside edits. Console connections for running code live in Connections; GetAConnection reuses
' or creates them and RemoveConnection tears them down. HilitedWord and the compiler configuration
' are Shared, so every document sees the same value.
Imports QWhale.Syntax
Imports System.Text
Imports Jungle.Prefs
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports QWhale.Editor
Imports QWhale.Editor.TextSource
Imports TD.SandDock
Imports GalmeRex
Imports QWhale.Syntax.Lexer

Friend MustInherit Class BaseLanguage
  Implements IDisposable
  ''' <summary>
  ''' One entry of the completion list: the inserted text, its description and the icon index.
  ''' </summary>
  Friend Class AutoListITem
    Public Text As String
    Public Description As String
    Public Image As AutolistImageIndex
  End Class

  ''' <summary>
  ''' Sentinel timestamp: when LastFileCheck equals it, CheckTimeStamp treats the file as not yet
  ''' checked and takes the disk write time as the new baseline.
  ''' </summary>
  Friend Shared BaseCheck As Date = New Date(1978, 10, 9, 21, 30, 14)
  ''' <summary>
  ''' Shared across all documents even though the CompilerConfiguration property is per instance, so
  ''' setting it through one document changes it for every document.
  ''' </summary>
  Private Shared _CompilerConfiguration As JungleSolutionExplorer.CompilerConfiguration
  Public fileID As ULong = 0
  Private Shared _hilitedword As String
  Friend RefreshFrom As Point
  Private _filename As String
  ''' <summary>
  ''' Cached result of MainCompilationFile. ev_TabbedDocumentEnter and ev_TabbedDocumentLeave clear
  ''' it so the lookup is redone after a tab switch.
  ''' </summary>
  Private _cacheMainCompilationFile As BaseLanguage
  Private _RedirectName As String
  Private StandAlone As Boolean
  Friend Serializer As EditorStatusPersistence
  Public AllowOutlining As Boolean = True
  Friend CompletionList As New LinkedList(Of AutoListITem)
  Private disposedValue As Boolean
  Friend LastFileCheck As Date = BaseCheck

  Public Shared Property HilitedWord As String
    Get
      Return _hilitedword
    End Get
    Set(value As [String])
      ' An unchanged word returns early, so the repaint of every editor below only happens on a
      ' real change.
      If _hilitedword = value Then Return
      _hilitedword = value
      For Each i As BaseLanguage In DocCollection.Files
        ' Each editor's repaint is wrapped separately, so a failure in one editor does not stop
        ' the rest from being invalidated.
        Try
          If i.EditorOpen Then i.EditorControl.Invalidate(True)
        Catch
        End Try
      Next

    End Set
  End Property
  Public MustOverride ReadOnly Property Lexer() As Lexer
  Public MustOverride Sub LoadParser()
  Public MustOverride ReadOnly Property ParserName() As String
  Public MustOverride Function StartLanguage() As Boolean
  Public Overridable Function GetModulesList() As List(Of ModSignature)
    Return New List(Of ModSignature)
  End Function
  Public Overridable Sub ValidateFontCompatibility()

  End Sub
  Public Overridable Function RenameCurrentTokenMnuText() As String
    Return ""
  End Function
  Public Overridable Sub RenameCurrentToken()

  End Sub
  Public Overridable Sub EV_SourceStateChanged(sender As Object, e As NotifyEventArgs)

  End Sub

  Public Property CompilerConfiguration As JungleSolutionExplorer.CompilerConfiguration
    Get
      Return _CompilerConfiguration
    End Get
    Set(value As JungleSolutionExplorer.CompilerConfiguration)
      ' Assigning the current value again skips the background compiler notification.
      If _CompilerConfiguration = value Then Return
      _CompilerConfiguration = value
      EV_NotifyBackgroundCompiler()
    End Set
  End Property
  Public Property FileName As String
    Get
      Return _filename
    End Get
    Set(value As String)
      ' Both Nothing and "" are stored as "", so FileName is never Nothing after a set; any other
      ' value is turned into an absolute path.
      If value IsNot Nothing AndAlso value <> "" Then
        _filename = Path.GetFullPath(value)
      Else
        _filename = ""
      End If
      ' Runs before the label update below so that labels for duplicate short names are set up
      ' first and then refreshed with the new full path.
      CheckEqualNameIdentifier()
      If EditorOpen Then
        EditorControl.LblFullFileNameNT.Text = FileName
        EditorControl.UpdateEditorCaption()
      End If
      If EditorOpen Then DocCollection.RecentDocuments.AddItem(_filename)
    End Set
  End Property
  Public ReadOnly Property MainCompilationFile As BaseLanguage
    Get
      ' A stand-alone document is its own compilation root; otherwise the solution maps this file
      ' to its main file, and the lookup result is cached, even when it is Nothing.
      If IsStandAlone Then Return Me
      If _cacheMainCompilationFile IsNot Nothing Then Return _cacheMainCompilationFile
      _cacheMainCompilationFile = DocCollection.GetFileLoaded(StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName))
      Return _cacheMainCompilationFile
    End Get
  End Property
  Friend Overridable Sub ArrangeLine(Lin As Integer)

  End Sub
  Public Sub Undo()
    ' Set before the undo so the editor skips the reparse that the text change would otherwise
    ' start.
    If EditorOpen Then EditorControl.AvoidReparse = True
    TextSource.Undo
  End Sub
  Public Sub Redo()
    If EditorOpen Then EditorControl.AvoidReparse = True
    TextSource.Redo
  End Sub
  Public Property Connections As List(Of JungleConnection)

  Public Overridable Sub EV_NotifyBackgroundCompiler()

  End Sub
  Public Property RedirectModified() As Boolean = True
  Public Property RedirectName() As String
    Get
      ' The temp name is made on first read, so it stays the same for this document; VB treats
      ' Nothing as equal to "", so an unset field also triggers it.
      If _RedirectName = "" Then _RedirectName = "MF_" & System.Guid.NewGuid.ToString & ".tmp"
      Return _RedirectName
    End Get
    Set(value As String)
      _RedirectName = value
    End Set
  End Property
  Public Function RedirectDiscLocation() As String
    Return JungleCore.Persistence.Folders.Temp & "\" & RedirectName
  End Function
  Public Sub SaveRedirect()
    ' Writes the current text to the temp copy. SaveMe only clears TextSource.Modified when the
    ' target is FileName, so the real document stays marked as modified.
    SaveMe(RedirectDiscLocation)
    RedirectModified = False
  End Sub

  Public Overridable Sub EV_DuplicateLine()
    Dim pos As Point = TextSource.Position
    TextSource.Position = New Point(TextSource.Lines(pos.Y).Length, TextSource.Position.Y)
    TextSource.InsertBlock(vbLf & TextSource.Lines(TextSource.Position.Y))
    TextSource.Position = pos
  End Sub
  Public Overridable Sub EV_CustomDraw(Control As EditSyntaxPaint, e As CustomDrawEventArgs, PositionInSource As Point)

  End Sub
  Public Overridable Sub EV_ColorSchemaLoaded()

  End Sub
  ''' <summary>
  ''' Shows the full-path label on both tabs when another loaded document has the same short file
  ''' name, so two tabs with the same caption can be told apart.
  ''' </summary>
  Public Sub CheckEqualNameIdentifier()
    Dim FoundOne As Boolean = False
    For Each Elem As BaseLanguage In DocCollection.Files
      If Elem Is Me Then Continue For
      If JungleCore.UltraStrings.GetShortFileName(Elem.FileName) = JungleCore.UltraStrings.GetShortFileName(FileName) Then
        FoundOne = True
        If Elem.EditorOpen Then
          Elem.EditorControl.LblFullFileNameNT.Visible = True
          Elem.EditorControl.LblFullFileNameNT.Text = Elem.FileName
          Elem.EditorControl.LblFullFileNameNT.SendToBack()
          ' This document's label is shown only when the matching document also has an open
          ' editor.
          If EditorOpen Then
            EditorControl.LblFullFileNameNT.Visible = True
            EditorControl.LblFullFileNameNT.Text = FileName
            EditorControl.LblFullFileNameNT.SendToBack()
          End If
        End If
      End If
    Next
    ' With no name clash left, this document's own label is hidden again.
    If Not FoundOne Then
      If EditorOpen AndAlso EditorControl.LblFullFileNameNT.Visible Then
        EditorControl.LblFullFileNameNT.Visible = False
      End If
    End If
  End Sub

  Public Property IsStandAlone() As Boolean
    Get
      Return StandAlone
    End Get
    Set(ByVal value As Boolean)
      StandAlone = value
      ' Stand-alone documents get the first image of MoreImages on their tab; solution documents
      ' get no tab image. Nothing changes on screen while no editor exists.
      If EditorControl IsNot Nothing Then
        If value Then
          TryCast(EditorControl, TabbedDocument).TabImage = StartUp.Padre.MoreImages.Images(0)
        Else
          EditorControl.TabImage = Nothing
        End If
        EditorControl.SetCorrectTabColor()
      End If
    End Set
  End Property


  Protected Friend WithEvents _TSource As TextSource


  Public Overridable Property TextSource() As TextSource
    Set(ByVal value As TextSource)
      _TSource = value
      ' The spaces-for-tabs preference is applied each time a new text source is assigned.
      _TSource.Lines.UseSpaces = Preferences.Prefs.Page("Editor").Value("TABARESAPACES", "False")
    End Set
    Get
      Return _TSource
    End Get
  End Property
  Public Property LangTool() As iLangTool
    Get
      ' The lang tool is the first control in the editor's LangToolsNT panel; with no editor or an
      ' empty panel it is Nothing.
      If Not EditorOpen Then Return Nothing
      If EditorControl.LangToolsNT.Controls.Count = 0 Then Return Nothing
      Return TryCast(EditorControl.LangToolsNT.Controls(0), iLangTool)
    End Get
    Set(ByVal value As iLangTool)
      If EditorOpen Then
        ' At most one tool is kept. A value that is not a Control leaves the panel empty, and the
        ' panel and header then hide.
        If EditorControl.LangToolsNT.Controls.Count > 0 Then EditorControl.LangToolsNT.Controls.Clear()
        Dim item As Control = TryCast(value, Control)
        If item IsNot Nothing Then EditorControl.LangToolsNT.Controls.Add(item)
        EditorControl.LangToolsNT.Visible = EditorControl.LangToolsNT.Controls.Count > 0
        EditorControl.HeaderContainerNT.Visible = EditorControl.LangToolsNT.Visible
        UpdateLangToolCombos()
      End If
    End Set
  End Property

  Public WithEvents EditorControl As EditorControl
  Public Overridable Property EditorOpen() As Boolean
    Get
      Return EditorControl IsNot Nothing
    End Get
    Set(ByVal value As Boolean)
      ' Every call with True and a file name records it in recent documents, even when the editor
      ' is already open; errors there are ignored.
      Try
        If value And FileName <> "" Then DocCollection.RecentDocuments.AddItem(FileName)
      Catch
      End Try
      ' Closing a document that has no editor only frees it from DocCollection when it is
      ' stand-alone; solution documents stay loaded.
      If (Not value) And (Not EditorOpen) Then
        If IsStandAlone Then
          DocCollection.FreeDocument(Me)
        End If
        Exit Property
      ElseIf (value = True) And (EditorOpen = True) Then

      ElseIf value = False Then
        ' A modified stand-alone document asks first: RequestClose closes it, or keeps it on Cancel.
        If IsStandAlone AndAlso TextSource.Modified Then RequestClose() : Exit Property
        ' Closing stops the lexer first, then hands focus away if this editor was the active one,
        ' so the main window no longer refers to it.
        KillLexer()
        If EditorControl IsNot Nothing Then
          If StartUp.Padre.GetCodeControl() Is EditorControl Then
            StartUp.Padre.CurrentEditor = Nothing
            StartUp.Padre.Ev_ActivateNewDockControl(Me, Nothing)
          End If
        End If
        Try
          EditorControl.CloseAction = DockControlCloseAction.Dispose
          EditorControl.BackColor = SystemColors.Control
          ' Child controls are disposed before Close, and the whole teardown is wrapped so a
          ' failure cannot leave EditorControl set.
          For Each El As Control In EditorControl.Controls
            El.Dispose()
          Next
          EditorControl.Close()
          GC.Collect()
        Catch
        End Try
        Try
          ' Detaches the editor from this document before the reference is dropped, so the control
          ' no longer points back here.
          If EditorControl?.Document IsNot Nothing Then EditorControl.Document = Nothing
        Catch
        End Try
        ' From here EditorOpen reads False, so later checks and RequestClose's own call see the
        ' document as closed.
        EditorControl = Nothing

        If IsStandAlone Then DocCollection.FreeDocument(Me)
        Ev_EditorClosed()
        'Otherwise we create a new one
      Else
        EditorControl = New EditorControl
        EditorControl.SetJungleFloatingSize
        'SandDock editor requires a manager to be attached:
        EditorControl.Manager = StartUp.Padre.DockingEngine
        EditorControl.Document = Me
        EditorControl.SuspendLayout()
        Try
          ' Sizes the new tab to the docking document area; a failure here is ignored and the
          ' default size is kept.
          EditorControl.Width = StartUp.Padre.DockingEngine.DocumentContainer.Size.Width
          EditorControl.Height = StartUp.Padre.DockingEngine.DocumentContainer.Size.Height
        Catch
        End Try
        'Restore here any setting lost in a Docking operation.

        If Serializer IsNot Nothing Then
          ' State saved by RequestClose for a solution document is restored once and then dropped,
          ' so only the next open reuses it.
          Serializer.RestoreData(EditorControl)
          Serializer = Nothing
        End If

        EditorControl.ResumeLayout()
        EditorControl.Open()
        EditorControl.SetCorrectTabColor
        EditorControl.SetCorrectSettings()
        ' Colors are applied after Open and the settings calls, then subclasses get Ev_EditorOpen
        ' as the last step.
        ColorSchemaEditor.ApplyColors(Me)

        Ev_EditorOpen()
      End If
    End Set
  End Property
  Public Overridable Sub Ev_EditorOpen()

  End Sub
  Public Overridable Sub Ev_EditorClosed()
  End Sub
  Public Overridable Function GetHooverInfo(pos As Point) As String
    Return ""
  End Function
  Public Overridable Function CheckCorrectConfig() As Boolean
  End Function
  Public Overridable Sub ValidateLangTool()
    ' The base version removes any lang tool; subclasses override to keep or install their own.
    LangTool = Nothing

  End Sub
  ''' <summary>
  ''' Returns True only when the user cancels, which means the document stays open; every other path
  ''' closes the editor and returns False.
  ''' </summary>
  Public Overridable Function RequestClose() As Boolean
    If IsStandAlone Then
      ' A missing editor, view or source gives Nothing here, which falls to Case Else and closes
      ' without asking.
      Select Case EditorControl?.View1?.Source?.Modified
        Case True
          ' The button flags add up to the YesNoCancel style value, which is why the result is
          ' checked for Yes and No.
          Dim result As MsgBoxResult = MsgBox("The file [" & DisplayName & "] has been modified. Do you want to save the changes?",
                                              MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "Save changes")

          If result = MsgBoxResult.Yes Then
            ' SaveMe clears Modified, so the EditorOpen = False that follows does not ask again.
            SaveMe()
            EditorOpen = False
            Return False
          ElseIf result = MsgBoxResult.No Then
            ' Clearing Modified discards the changes and keeps the EditorOpen setter from sending
            ' the close back here.
            TextSource.Modified = False
            EditorOpen = False
            Return False
          Else
            Return True
          End If
        Case Else
          EditorOpen = False
          Return False
      End Select

    Else
      If EditorControl IsNot Nothing Then
        ' Solution documents are never prompted; their editor state is stored so the next
        ' EditorOpen = True can restore it.
        Serializer = New EditorStatusPersistence
        Serializer.StoreData(EditorControl)
      End If
      EditorOpen = False
      EditorControl?.Dispose
      Return False
    End If
  End Function
  Public MustOverride Sub RegisterDefaultExtensions()
  Public MustOverride Sub KillLexer()
  ''' <summary>
  ''' With no argument it saves to FileName. Another target, such as the redirect temp file, writes
  ''' the text but leaves Modified and the timestamp alone.
  ''' </summary>
  Friend Sub SaveMe(Optional ByVal file As [String] = "")
    If file = "" Then file = FileName
    Dim FI As FileStream = Nothing
SaveAgain:
    ' A Nothing stream ends the save with a console message and no retry prompt.
    FI = JungleCore.Persistence.SecureFileStream(file, FileMode.Create, FileAccess.Write, FileShare.Read)
    If FI Is Nothing Then
      WriteInConsole("Could not save the document " & file, True)
      Return
    End If
    Try
      Dim SW As New StreamWriter(FI, GetSaveEncoding(TextSource))
      SW.Write(TextSource.Text)
      SW.Close()
      FI.Close()
      SW.Dispose()
      FI.Dispose()
      If file = FileName Then
        TextSource.Modified = False
        ' Resetting to the sentinel makes CheckTimeStamp take this save's write time as the new
        ' baseline, so the editor's own save is not reported as an outside change.
        LastFileCheck = BaseCheck
        CheckTimeStamp()
        WriteInConsole("Document " & FileName & " saved to disk", True)
      End If
      If IsStandAlone Then DocCollection.RecentDocuments.AddItem(FileName)
      Return
    Catch
      If JungleCore.IOUtils.AskBox("There was an error saving the file " & file & vbCr & "The error was described as " & Err.Description & vbCr & "Retry saving?") = DialogResult.Yes Then
        Try
          FI.Dispose()
        Catch
        End Try
        ' On failure the user may retry; the stream is disposed and the whole open-and-write
        ' starts again from the label.
        GoTo SaveAgain
      Else
        Try
          FI.Dispose()
        Catch
        End Try
        Err.Clear()
      End If
    End Try
    ' Only reached after a failed save that the user chose not to retry, since a successful save
    ' returns above.
    If IsStandAlone Then DocCollection.RecentDocuments.AddItem(FileName)
  End Sub
  Public Overridable Sub Ev_FileHasBeenRenamed()

  End Sub

  Public Overridable Sub EV_CreateFoldingRegion()

  End Sub
  Public Sub ClearAllBookmarks()
    Try
      TextSource.BookMarks.ClearAllBookMarks()
      ' Clearing bookmarks marks solution documents as modified; stand-alone documents keep their
      ' modified state.
      If Not IsStandAlone Then TextSource.Modified = True
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Chooses the encoding from preferences and the text. ForceUnicode gives UTF-8, or big-endian
  ''' UTF-16 when BigEndian is set. Without it, any character below code 1 or above 127 does the
  ''' same; "café" (é is 233) gives UTF-8, while pure ASCII text gives Encoding.Default.
  ''' </summary>
  Public Shared Function GetSaveEncoding(ByVal Text As TextSource) As Encoding
    Dim Unicode As Boolean = False
    Dim reader As New StringReader(Text.Text)
    If CBool(Preferences.Prefs.Page("Editor").Value("ForceUnicode", "False")) Then
      If CBool(Preferences.Prefs.Page("Editor").Value("BigEndian", "False")) = True Then
        reader.Close()
        reader.Dispose()
        Return Encoding.BigEndianUnicode
      End If
      reader.Close()
      reader.Dispose()
      Return Encoding.UTF8
    End If
    While reader.Peek <> -1
      Dim line As String = reader.ReadLine
      For i As Integer = 0 To line.Length - 1
        ' Code 0 counts as non-ASCII too. Exit For only leaves the current line, so the remaining
        ' lines are still scanned.
        If (AscW(line.Chars(i)) < 1 Or AscW(line.Chars(i)) > 127) Then
          Unicode = True
          Exit For
        End If
      Next
    End While

    reader.Close()
    reader.Dispose()
    If Unicode Then
      If CBool(Preferences.Prefs.Page("Editor").Value("BigEndian", "False")) = True Then
        Return Encoding.BigEndianUnicode
      Else
        Return Encoding.UTF8
      End If

    Else
      Return Encoding.Default
    End If
  End Function

  Friend Overridable Sub CompileAndRun()
    JungleCore.IOUtils.Msg("This document kind can't be compiled")
  End Sub
  Public Function Instantiate(ByVal T As Type) As BaseLanguage
    ' Needs a parameterless constructor; a type that is not a BaseLanguage gives Nothing.
    Return TryCast(Activator.CreateInstance(T), BaseLanguage)
  End Function
  Public Overridable ReadOnly Property ParserSettingsPage() As String
    Get
      Return ParserName
    End Get
  End Property
  Public Property DoingInternal As Boolean
  Public Overridable Sub InternalDefs()

  End Sub
  Public Overridable Sub Ev_DocumentLoaded()

  End Sub
  Public Overridable Sub Ev_ProcessKeyPress(sender As Object, e As KeyPressEventArgs)

  End Sub
  Friend Overridable Function PerformCompletionCheck(OldString As String, NewString As String) As Boolean
    Return False
  End Function
  Public Property MenuOptions As MenuOrganizer = New MenuOrganizer
  Public Overridable Sub ev_FormatIndentation(FromLine As Integer, ToLine As Integer)

  End Sub
  Public Overridable Sub ev_FormatIndentation()

  End Sub
  Public Overridable Sub ev_Paste()
    If EditorOpen Then
      ' With an editor the paste goes through its selection, replacing any selected text; without
      ' one the clipboard text is inserted at the text source position.
      EditorControl.Codigo2.Selection.Paste()
      Return
    End If
    TextSource.Insert(Clipboard.GetText())
  End Sub
  Friend Overridable Sub ev_TabbedDocumentEnter()
    ' Each menu entry is shown and enabled only when this language's MenuOptions turns it on,
    ' since the menus are shared by all tabs.
    If MenuOptions.JumpToDefinition Then
      StartUp.Padre.MnuJump.Enabled = True
      StartUp.Padre.MnuJump.Visible = True
    Else
      StartUp.Padre.MnuJump.Enabled = False
      StartUp.Padre.MnuJump.Visible = False
    End If
    If MenuOptions.FormatIndentation Then
      StartUp.Padre.MnuFormatIndent.Enabled = True
      StartUp.Padre.MnuFormatIndent.Visible = True
    Else
      StartUp.Padre.MnuFormatIndent.Enabled = False
      StartUp.Padre.MnuFormatIndent.Visible = False
    End If
    If Not AllowOutlining Then
      StartUp.Padre.MnuFoldAll.Visible = False
      StartUp.Padre.MnuUnfoldAll.Visible = False
      StartUp.Padre.MnuFolding.Visible = False
    Else
      StartUp.Padre.MnuFoldAll.Visible = True
      StartUp.Padre.MnuUnfoldAll.Visible = True
      StartUp.Padre.MnuFolding.Visible = True
      If MenuOptions.FoldingAtDefinitionLevel Then
        StartUp.Padre.MnuFoldAtDefinitionLevel.Visible = True
      Else
        StartUp.Padre.MnuFoldAtDefinitionLevel.Visible = False
      End If
      ' Contextual help is updated only when outlining is allowed.
      StartUp.Padre.MnuContextualHelp.Enabled = MenuOptions.ContextualMenuF1
    End If
    If MenuOptions.CreateRegion Then
      StartUp.Padre.MnuCreateRegion.Enabled = True
      StartUp.Padre.MnuCreateRegion.Visible = True
    Else
      StartUp.Padre.MnuCreateRegion.Enabled = False
      StartUp.Padre.MnuCreateRegion.Visible = False
    End If
    If MenuOptions.CreateMark Then
      StartUp.Padre.MnuAddNavigableMark.Enabled = True
      StartUp.Padre.MnuAddNavigableMark.Visible = True
    Else
      StartUp.Padre.MnuAddNavigableMark.Enabled = False
      StartUp.Padre.MnuAddNavigableMark.Visible = False
    End If
    ' The compiler combos are filled by the main file of this document's compilation, when that
    ' file is loaded, not by this document.
    Dim Target As BaseLanguage = GetCompilerTarget()
    If Target IsNot Nothing Then
      Target.OrganizeCompiler()
    End If
    ' Lang tools are not checked while a solution is still loading.
    If Not StartUp.Padre.DCSolutionExplorer.Solution.LoadingSolution Then
      CheckLangTools()
    End If
    StartUp.Padre.DcSuperTree1.ShowNodeForFileName(FileName)
    ' Clears the cached main file so the next MainCompilationFile read looks it up again.
    _cacheMainCompilationFile = Nothing
    CheckEqualNameIdentifier()
    If EditorOpen Then
      EditorControl.UpdateStatusPos()
    End If
  End Sub
  Public Overridable Sub ResetLexer()

  End Sub
  Public Overridable Sub Ev_CreateNavigableMark()

  End Sub
  Public Overridable Sub Ev_ContextHelp()
    JungleCore.IOUtils.Msg("This language does not have contextual help")
  End Sub
  Public Overridable Sub EV_RequestIntelligentList(AddString As String)

  End Sub
  Public Overridable Sub Ev_DocumentEdited()

  End Sub
  Public Overridable ReadOnly Property DisplayName As String
    Get
      Dim Result As String = ""
      ' With EXTENSIONINTAB on, the name keeps its extension. With it off, the extension is
      ' dropped only for files that exist on disk; an unsaved or missing file keeps it.
      If CBool(Preferences.Prefs.Page("Editor").Value("EXTENSIONINTAB", True)) Then
        Result = JungleCore.UltraStrings.GetShortFileName(_filename)
      ElseIf File.Exists(_filename) Then
        Result = Path.GetFileNameWithoutExtension(_filename)
      Else
        Result = JungleCore.UltraStrings.GetShortFileName(_filename)
      End If
      Return Result
    End Get
  End Property
  Public Sub CheckLangTools()
    ' A tool that rejects this document is removed first, then the language's own ValidateLangTool
    ' decides what to install.
    If LangTool IsNot Nothing AndAlso Not LangTool.ValidateLangTool(Me) Then
      LangTool = Nothing
    End If
    If EditorOpen Then
      ValidateLangTool()
    End If
  End Sub
  ''' <summary>
  ''' Unlike MainCompilationFile this does no caching and gives Nothing when no main file is mapped
  ''' or it is not loaded.
  ''' </summary>
  Public Function GetCompilerTarget() As BaseLanguage
    If IsStandAlone Then Return Me
    Dim MainFile As String = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName)
    If MainFile <> "" Then
      Dim Doc As BaseLanguage = DocCollection.GetFileLoaded(MainFile)
      If Doc IsNot Nothing Then Return Doc
    End If
    Return Nothing
  End Function
  Public Overridable Sub EventRefreshAvailableTargets()

  End Sub
  Public Overridable Sub OrganizeCompiler()
    ' The base version empties and disables every build control, for languages that cannot be
    ' compiled.
    StartUp.Padre.ButBuildAndRun.Enabled = False
    StartUp.Padre.CmbTarget.Enabled = False
    StartUp.Padre.CmbTarget.Items.Clear()
    StartUp.Padre.CmbConfiguration.Enabled = False
    StartUp.Padre.CmbConfiguration.Items.Clear()
    StartUp.Padre.CmbBuildMode.Items.Clear()
    StartUp.Padre.CmbBuildMode.Enabled = False
    StartUp.Padre.ButRefreshTargets.Enabled = False
  End Sub
  Friend Overridable Sub ev_TabbedDocumentLeave()
    StartUp.Padre.CmbBuildMode.Items.Clear()
    StartUp.Padre.CmbConfiguration.Items.Clear()
    StartUp.Padre.CmbTarget.Items.Clear()
    _cacheMainCompilationFile = Nothing
  End Sub
  Public Overridable Sub JumpToDefinition()
    JungleCore.IOUtils.Msg("This document kind does not support the Jump To Definition feature.")
  End Sub
  Public Overridable Sub FoldFunctions()

  End Sub
  Public Property AutomateIntellisense As Boolean = True
  Public Overridable Sub UpdateLangToolCombos()

  End Sub
  Public Overridable Sub SetCorrectLanguageSettings()
    ' The Monkey page's UseLangTools preference turns the lang-tool header on or off for this
    ' editor.
    If Not CBool(Preferences.Prefs.Page("Monkey").Value("UseLangTools", "True")) Then
      If EditorControl IsNot Nothing Then
        EditorControl.HeaderContainerNT.Visible = False
      End If
    ElseIf EditorControl IsNot Nothing Then
      EditorControl.HeaderContainerNT.Visible = True
    End If
  End Sub
  Public Overridable Sub ShowParamHint()

  End Sub
  Public Overridable Sub Ev_DisplayParametersList(e As CodeCompletionArgs)

  End Sub
  Public Overridable Sub Ev_DisplayListMembers(e As CodeCompletionArgs)

  End Sub
  Friend Property TextToShow As String
  Public Sub QuickInfo(Texto As String)
    ' Static locals belong to this instance, so each document keeps its own last text and line.
    Static LastText As String = ""
    Static LastLine As Integer = -1
    If EditorOpen AndAlso Not EditorControl.Codigo2.CodeCompletionBox.Visible Then
      ' The same non-empty text again does not reset the state. A hidden hint just gets the text;
      ' a visible hint is refreshed only when the caret has moved to another line.
      If Texto = LastText And Texto <> "" Then
        If Not EditorControl.Codigo2.CodeCompletionHint.Visible Then
          TextToShow = Texto
        ElseIf EditorControl.Codigo2.Position.Y <> LastLine Then
          TextToShow = Texto
          EditorControl.Codigo2.ParameterInfo()
        End If
        LastLine = EditorControl.Codigo2.Position.Y
        Return
      End If
      ' Empty text closes a visible hint and is stored as the last text.
      If Texto = "" Then
        If EditorControl.Codigo2.CodeCompletionHint.Visible Then
          EditorControl.Codigo2.CodeCompletionHint.Close(True)
        End If
      Else
        TextToShow = Texto
      End If
      LastText = Texto
      LastLine = EditorControl.Codigo2.Position.Y
    End If
  End Sub
  Public Overridable Sub ClearResources()
    ClearConnections()
    ' Also drops this file's background compilation cluster and asks the marks list to refresh.
    If StartUp.Padre.DCBackgroundCompiler.HasCluster(FileName) Then
      StartUp.Padre.DCBackgroundCompiler.RemoveCompilationCluster(FileName)
    End If
    StartUp.Padre.DCMarksList.RefreshRequired = True
  End Sub
  Public Sub ClearConnections()
    Dim ConnectionsCopy As List(Of JungleConnection)
    If Connections IsNot Nothing AndAlso Connections.Count > 0 Then
      ' Works on a copy because RemoveConnection removes items from Connections, and changing a
      ' list during For Each over it throws.
      ConnectionsCopy = Connections.ToList
      For Each Conn As JungleConnection In ConnectionsCopy
        RemoveConnection(Conn)
      Next
    End If
  End Sub
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      If disposing Then
        If EditorControl IsNot Nothing Then
          Try
            EditorControl.Dispose()
          Catch ex As Exception
          End Try
        End If
        Try
          Lexer.Dispose()
        Catch
        End Try
        Try
          TextSource.Dispose()
        Catch
        End Try
      End If
    End If
    ' Set even when called without disposing, so managed cleanup never runs later.
    disposedValue = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  ''' <summary>
  ''' The connection leaves the list and is stopped before its tab is torn down. The tab just
  ''' before the removed one is selected first (Mono's tab control, losing its selected last tab,
  ''' keeps an index past the end), which is Nothing when it was the first tab.
  ''' </summary>
  Public Overridable Sub RemoveConnection(Connection As JungleConnection)
    ' The RemoveConnection summary covers the order of these steps.
    Connections.Remove(Connection)
    If Connection.IsRunning() Then
      Connection.StopConnection()
    End If
    Dim ConnectionPage As TD.SandDock.TabPage = TryCast(Connection.Parent, TD.SandDock.TabPage)
    Dim PreviousPage As TD.SandDock.TabPage = Nothing
    For Each Page As TD.SandDock.TabPage In StartUp.Padre.DCConsole.TabControl1.TabPages
      If Page Is ConnectionPage Then Exit For
      PreviousPage = Page
    Next
    Try
      StartUp.Padre.DCConsole.TabControl1.SelectedPage = PreviousPage
    Catch
    End Try
    If ConnectionPage IsNot Nothing Then
      StartUp.Padre.DCConsole.TabControl1.TabPages.Remove(ConnectionPage)
      ConnectionPage.Controls.Clear()
      ConnectionPage.Dispose()
    End If
    Connection.Parent = Nothing
    Connection.CleanResources()
    Connection.Dispose()
    GC.Collect()
  End Sub
  Public Function GetAConnection() As JungleConnection
    If Connections Is Nothing Then
      Connections = New List(Of JungleConnection)
    End If
    ' With recycling on, connections are checked in list order. The first idle one is reused with
    ' its tab selected. If a running one comes first and KillPreviousConnections is on, it is
    ' stopped and reused. For [running A, idle B] with kill on, A is stopped and returned and B is
    ' never checked.
    If CBool(Preferences.Prefs.Page("General").Value("RecycleConnections", True)) Then
      For Each Conn As JungleConnection In Connections
        If Not Conn.IsRunning() Then
          Dim IdlePage As TD.SandDock.TabPage = TryCast(Conn.Parent, TD.SandDock.TabPage)
          If IdlePage IsNot Nothing Then
            Try
              StartUp.Padre.DCConsole.TabControl1.SelectedPage = IdlePage
            Catch
            End Try
          End If
          Return Conn
        End If
        If CBool(Preferences.Prefs.Page("General").Value("KillPreviousConnections", True)) Then
          Dim RunningPage As TD.SandDock.TabPage = TryCast(Conn.Parent, TD.SandDock.TabPage)
          If RunningPage IsNot Nothing Then
            Conn.StopConnection()
            ' Pumps window messages until the connection reports it has stopped, so the UI keeps
            ' responding while waiting.
            While Conn.IsRunning()
              Application.DoEvents()
            End While
            Try
              StartUp.Padre.DCConsole.TabControl1.SelectedPage = RunningPage
            Catch
            End Try
          End If
          Return Conn
        End If
      Next
    End If
    ' When nothing is reused a new connection is made; if the console cannot create one, Nothing
    ' is returned and nothing is added.
    Dim NewConnection As JungleConnection = StartUp.Padre.DCConsole.CreateConnection(Me)
    If NewConnection Is Nothing Then
      Return Nothing
    End If
    Connections.Add(NewConnection)
    Return NewConnection
  End Function

  Public Overridable Sub ShowSetTarget()
    JungleCore.IOUtils.Msg("Can't set target for this language")
  End Sub
  Public Sub CheckTimeStamp()
    If FileName <> "" Then
      ' The first check only records the disk time; later checks compare against it.
      If LastFileCheck = BaseCheck Then
        LastFileCheck = File.GetLastWriteTime(FileName)
      End If
      ' A newer disk time is recorded before prompting, so each outside change is reported once.
      ' Solution documents, or a declined reload, only get marked as modified.
      If LastFileCheck < File.GetLastWriteTime(FileName) Then
        LastFileCheck = File.GetLastWriteTime(FileName)
        If IsStandAlone AndAlso JungleCore.IOUtils.AskBox("The file " & FileName & " has been modified from outside Jungle Ide. Do you want to reload it from disk?") = DialogResult.Yes Then
          ReloadFromDisk()
          Return
        End If
        TextSource.Modified = True
      End If
    End If
  End Sub
  Public Sub ReloadFromDisk()
    ' The timestamp is updated before reading, so the reload is not flagged again as an outside
    ' change.
    LastFileCheck = File.GetLastWriteTime(FileName)
    Dim Content As String
    Dim FS As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
    ' Reads as Encoding.Default unless the file starts with a byte order mark, which then decides
    ' the encoding.
    Dim SR As New StreamReader(FS, Encoding.Default, True)
    Content = SR.ReadToEnd()
    FS.Close()
    SR.Close()
    TextSource.Text = Content
  End Sub
  Public Overridable Function GetDebuggerForConnection(Connection As JungleConnection) As LanguageDebugger
    Return Nothing
  End Function
  Public Overridable Sub CreateSettingsPage(Page As JungleSystemPersistence.SettingsPage, PageName As String)
    ' Creates the Extensions setting only if it is missing; its label, tooltip, order and kind are
    ' reapplied on every call.
    Dim V As JungleSystemPersistence.Setting = Page.GetSetting("Extensions")
    If V Is Nothing Then
      V = New JungleSystemPersistence.Setting
      V.Name = "Extensions"
      V.Value = ""
      Page.Settings.Add(V)
    End If
    V.Label = "Additional file extensions for the " & ParserName & " parser." & vbCrLf & "(one per line)"
    V.RestartRequiered = False
    V.ToolTip = "Set here any additional file extension for the " & ParserName & " parser."
    V.Order = 0
    V.Kind = JungleSystemPersistence.eKind.SingleString
  End Sub
  Public Overridable Sub Ev_PrefsChanged(Page As JungleSystemPersistence.SettingsPage)
    ' All extensions registered for this language are cleared first, so removed lines stop
    ' applying.
    ClearLangExtension(Me)
    Dim S As New StringReader(Page.Value("Extensions", ""))
    Dim SB As New System.Text.StringBuilder
    Dim a As [String]
    While S.Peek <> -1
      ' Each trimmed non-empty line is registered with a leading dot added, and the stored value
      ' is rewritten in that form: " txt " and ".md" become ".txt" and ".md", one per line.
      a = JungleCore.UltraStrings.MTrim(S.ReadLine)
      If a <> "" Then
        If Not a.StartsWith(".") Then
          a = "." & a
        End If
        'Register
        RegLangExtension(Me, a)
        SB.Append(a & vbCrLf)
      End If
    End While
    Page.Value("Extensions", "") = SB.ToString
  End Sub
  Public Overridable Function ColorSchemaPrefix() As String
    Return ParserName
  End Function

  ''' <summary>
  ''' Flags read by ev_TabbedDocumentEnter to show language-specific menu entries; all are off by
  ''' default.
  ''' </summary>
  Friend Class MenuOrganizer
    Public Property JumpToDefinition As Boolean = False
    Public Property FoldingAtDefinitionLevel As Boolean = False
    Public Property ContextualMenuF1 As Boolean = False
    Public Property CreateRegion As Boolean = False
    Public Property CreateMark As Boolean = False
    Public Property FormatIndentation As Boolean = False
  End Class

End Class
