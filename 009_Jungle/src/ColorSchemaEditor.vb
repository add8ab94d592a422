' Edits the syntax-highlighting styles and the editor surface colors of one language document, and
' stores them as XML color schemes. When the dialog opens, it first copies bundled scheme files
' into the user's folder, then reads the editor's current colors into the pickers, saves a cancel
' snapshot and lists the presets for the language. Each picker and style control writes its change
' straight into the live document and repaints it. The shared Load* helpers set one color on both
' editor views. LoadSchema feeds each stored color to the matching helper by name, so the names
' written by SaveSchema and the Select Case labels in LoadSchema must stay identical. Saving
' writes a per-language settings file and reloads it into other open documents that share the same
' prefix.
Imports QWhale.Editor
Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization
Imports System.IO
Imports System.Drawing
Imports JungleCore
Imports System.Windows.Forms
Imports QWhale.Syntax.Lexer

''' <summary>
''' The dialog is bound to one target document for its whole life, so every edit is visible in that
''' document before Save or Cancel is pressed.
''' </summary>
Public Class ColorSchemaEditor
    ''' <summary>
    ''' Suffix that marks this language's preset files: a prefix of VB gives ".VB.JCS".
    ''' FillPresetsList uses it to filter the file list and to cut it off the displayed names.
    ''' </summary>
    Private ReadOnly Extension As String
    Private ReadOnly Document As BaseLanguage
    Friend Sub New(ByVal TargetLanguage As BaseLanguage)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        Dim userSchemesFolder As String = Persistence.Folders.ColorDefinitions
        ' Any failure while listing the bundled folder is swallowed, so the dialog still opens
        ' with whatever presets the user folder already holds.
        Try
            Dim SourceDefinitionFiles() As String = IO.Directory.GetFiles(StartUp.AppPath() & "\ColorDefinitions")
            For Each sdfile As String In SourceDefinitionFiles
                ' Each file has its own Try, so one file that cannot be read or copied does not
                ' stop the others from being installed.
                Try
                    Dim FileName As String = UltraStrings.GetShortFileName(sdfile)
                    Dim update As Boolean = False
                    ' A copy is made when the user folder lacks the file, or when the bundled file
                    ' has a newer write time. A user copy that is newer than the bundled file is
                    ' kept.
                    If Not IO.File.Exists(userSchemesFolder & "\" & FileName) Then
                        update = True
                    Else
                        Dim targetmodified As DateTime = IO.File.GetLastWriteTime(userSchemesFolder & "\" & FileName)
                        Dim srctmodified As DateTime = IO.File.GetLastWriteTime(sdfile)
                        If targetmodified < srctmodified Then update = True
                    End If
                    If update Then
                        Try
                            If IO.File.Exists(userSchemesFolder & "\" & FileName) Then
                                ' The existing user copy is deleted before the bundled file is
                                ' copied over it.
                                Kill(userSchemesFolder & "\" & FileName)
                            End If
                            FileCopy(sdfile, userSchemesFolder & "\" & FileName)
                            StartUp.WriteInConsole("Color scheme " & FileName & " has been installed or updated.", True)
                        Catch
                        End Try
                    End If

                Catch
                End Try
            Next
        Catch ex As Exception
        End Try

        Me.Icon = StartUp.Padre.Icon
        Document = TargetLanguage
        Me.TabControl.Renderer = StartUp.Padre.DockingEngine.Renderer
        Me.Font = SystemFonts.MessageBoxFont
      
        ' Extension must be set before FillPresetsList runs, because that method filters and trims
        ' file names with it.
        Extension = "." & TargetLanguage.ColorSchemaPrefix & ".JCS"
        FillStylesList()
        LoadAdditionalColors()
        ' The snapshot is taken after the pickers are filled and before any user edit, so Cancel
        ' (Button3) can restore exactly the colors the document had when the dialog opened.
        SaveSchema(Persistence.Folders.Temp & "\cancelcolorschema.xml", Document)
        FillPresetsList()
    End Sub
    ''' <summary>
    ''' Reads only View1. The Load* helpers always write View1 and View2 together, so View1 stands
    ''' for both.
    ''' </summary>
    Public Sub LoadAdditionalColors()
        Me.ColBackColor.Color = Me.Document.EditorControl.View1.BackColor
        Me.ColForeColor.Color = Me.Document.EditorControl.View1.ForeColor
        Me.ColGutterBack.Color = Me.Document.EditorControl.View1.Gutter.BrushColor
        Me.ColGutterFore.Color = Me.Document.EditorControl.View1.Gutter.PenColor
        Me.ColLineChanged.Color = Me.Document.EditorControl.View1.Gutter.LineModificatorChangedColor
        Me.ColLineNumsBack.Color = Me.Document.EditorControl.View1.Gutter.LineNumbersBackColor
        Me.ColLineNumsfore.Color = Me.Document.EditorControl.View1.Gutter.LineNumbersForeColor
        Me.ColLineSaved.Color = Me.Document.EditorControl.View1.Gutter.LineModificatorSavedColor
        Me.ColSelBack.Color = Me.Document.EditorControl.View1.Selection.BackColor
        Me.ColSelFore.Color = Me.Document.EditorControl.View1.Selection.ForeColor
        Me.ColHiliteWordColor.Color = Me.Document.EditorControl.HighlitCurrentwordColor
        Me.ColTabColor.Color = Me.Document.EditorControl.View1.SyntaxPaint.ColumnsIndentForeColor
        Me.ColUrl.Color = Me.Document.EditorControl.View1.HyperText.UrlColor
        Me.ColCurrentLine.Color = Me.Document.EditorControl.View1.LineSeparator.HighlightBackColor
    End Sub
    ''' <summary>
    ''' Fills the list with style names in scheme order. GetSelectedStyle finds styles again by
    ''' name, so if two styles share a name the first one wins.
    ''' </summary>
    Public Sub FillStylesList()
        Me.StylesList.Items.Clear()
        For Each lx As ILexStyle In Me.Document.Lexer.Scheme.Styles
            Me.StylesList.Items.Add(lx.Name)
        Next
    End Sub
    ''' <summary>
    ''' Collects the lexer's styles plus one named ARGB color per editor element, read from View1.
    ''' Each name is the key that LoadSchema's Select Case matches.
    ''' </summary>
    Friend Shared Sub SaveSchema(ByVal SchemaFileName As String, ByVal TargetDocument As BaseLanguage)
        Dim sk As New ColorSchemaSerializer
        sk.Styles = TargetDocument.Lexer.XmlScheme

        sk.AddColor("ColBackColor", TargetDocument.EditorControl.View1.BackColor)
        sk.AddColor("ColForeColor", TargetDocument.EditorControl.View1.ForeColor)
        sk.AddColor("ColGutterBack", TargetDocument.EditorControl.View1.Gutter.BrushColor)
        sk.AddColor("ColGutterFore", TargetDocument.EditorControl.View1.Gutter.PenColor)
        sk.AddColor("ColLineChanged", TargetDocument.EditorControl.View1.Gutter.LineModificatorChangedColor)
        sk.AddColor("ColLineNumsBack", TargetDocument.EditorControl.View1.Gutter.LineNumbersBackColor)
        sk.AddColor("ColLineNumsfore", TargetDocument.EditorControl.View1.Gutter.LineNumbersForeColor)
        sk.AddColor("ColLineSaved", TargetDocument.EditorControl.View1.Gutter.LineModificatorSavedColor)
        sk.AddColor("ColSelBack", TargetDocument.EditorControl.View1.Selection.BackColor)
        sk.AddColor("ColSelFore", TargetDocument.EditorControl.View1.Selection.ForeColor)
        sk.AddColor("ColTabColor", TargetDocument.EditorControl.View1.SyntaxPaint.ColumnsIndentForeColor)
        sk.AddColor("ColUrl", TargetDocument.EditorControl.View1.HyperText.UrlColor)
        sk.AddColor("ColCurrentLine", TargetDocument.EditorControl.View1.LineSeparator.HighlightBackColor)
        sk.AddColor("ColHiliteWordColor", TargetDocument.EditorControl.HighlitCurrentwordColor)

        Dim TARGETSERIALIZER As New XmlSerializer(sk.GetType)
        Dim fl As IO.FileStream = Persistence.SecureFileStream(SchemaFileName, FileMode.Create, FileAccess.Write)
        ' When SecureFileStream returns Nothing, nothing is written and only a console message
        ' reports the failure.
        If Not fl Is Nothing Then
            TARGETSERIALIZER.Serialize(fl, sk)
            fl.Close()
            fl.Dispose()
        Else
            StartUp.WriteInConsole("The color schema could not be saved to disk due a system I/O failure.", True)
        End If
    End Sub
    ''' <summary>
    ''' Adds a signed offset to each channel and clamps each result to 0..255. Example:
    ''' (A255,R10,G200,B250) with offsets (0,-20,-20,+20) gives R -10 clamped to 0, G 180, and B 270
    ''' clamped to 255.
    ''' </summary>
    Friend Shared Function VariateColor(ByVal Original As Color, ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Color
        A = Original.A + A
        R = Original.R + R
        G = Original.G + G
        B = Original.B + B
        A = Math.Min(Math.Max(A, 0), 255)
        R = Math.Min(Math.Max(R, 0), 255)
        G = Math.Min(Math.Max(G, 0), 255)
        B = Math.Min(Math.Max(B, 0), 255)
        Return Color.FromArgb(A, R, G, B)
    End Function

    ''' <summary>
    ''' Returns Nothing, and changes nothing, when the file cannot be opened. If deserialization
    ''' fails, it shows a message box, closes the stream and returns Nothing. Otherwise it applies
    ''' the styles and every recognised color, and returns the deserialized scheme.
    ''' </summary>
    Friend Shared Function LoadSchema(ByVal SchemaFileName As String, ByVal TargetDocument As BaseLanguage) As ColorSchemaSerializer
        Dim col As Color
        Dim ActiveSkin As ColorSchemaSerializer = Nothing
        Dim TARGETSERIALIZER As New XmlSerializer(GetType(ColorSchemaSerializer))
        Dim fl As IO.FileStream = Persistence.SecureFileStream(SchemaFileName, FileMode.Open, FileAccess.Read)
        If fl Is Nothing Then Return Nothing

        Try
            ActiveSkin = TryCast(TARGETSERIALIZER.Deserialize(fl), ColorSchemaSerializer)
        Catch : fl.Close() : fl.Dispose() : MsgBox("Could not load the color scheme.") : Return Nothing
        End Try
        fl.Close()
        fl.Dispose()

        ' Lexer styles are replaced first. Names that match no Case below are ignored, and
        ' elements the file does not name keep their current colors.
        TargetDocument.Lexer.XmlScheme = ActiveSkin.Styles
        Dim HighlightCurrentWordIsSet As Boolean = False
        For Each colr As NamedColor In ActiveSkin.Colors
            Select Case colr.ColorName
                Case "ColBackColor"
                    LoadBackColor(Color.FromArgb(colr.Color), TargetDocument)
                    ' Remembers a fallback current-word color derived from the background: red and
                    ' green down 20, blue up 20. A white background (255,255,255) gives
                    ' (235,235,255).
                    col = VariateColor(Color.FromArgb(colr.Color), 0, -20, -20, +20)
                Case "ColForeColor"
                    LoadForeColor(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColGutterBack"
                    LoadGutterBack(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColGutterFore"
                    LoadColGutterFore(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColLineChanged"
                    LoadColLineChanged(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColLineNumsBack"
                    LoadColLineNumsBack(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColLineNumsfore"
                    LoadColLineNumsFore(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColLineSaved"
                    LoadColLinesSaved(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColSelBack"
                    LoadColSelBack(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColSelFore"
                    LoadColSelFore(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColTabColor"
                    LoadColTabColor(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColUrl"
                    LoadColUrl(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColCurrentLine"
                    LoadColCurrentLine(Color.FromArgb(colr.Color), TargetDocument)
                Case "ColHiliteWordColor"
                    LoadColHiliteCurrentword(Color.FromArgb(colr.Color), TargetDocument)
                    HighlightCurrentWordIsSet = True
            End Select
        Next
        ' Older scheme files without a ColHiliteWordColor entry still get a current-word color,
        ' taken from the background-derived value.
        If Not HighlightCurrentWordIsSet And Not TargetDocument.EditorControl Is Nothing Then
            LoadColHiliteCurrentword(col, TargetDocument)
        End If
        ' Brace options are reloaded only when the new scheme has at least one style and the
        ' document's editor is open.
        If Not TargetDocument.Lexer.Scheme.Styles Is Nothing AndAlso TargetDocument.Lexer.Scheme.Styles.Count > 0 AndAlso TargetDocument.EditorOpen Then TargetDocument.EditorControl.LoadBraceOptions()
        TargetDocument.EditorControl.SetHighlightBlockAreaColor()
        Return ActiveSkin
    End Function

    Private Sub StylesList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StylesList.SelectedIndexChanged
        ' An empty selection is replaced by the first item. That change raises this handler again,
        ' and the second run loads the style.
        If Me.StylesList.SelectedIndex = -1 Then Me.StylesList.SelectedIndex = 0 : Exit Sub
        Dim Styl As LexStyle = Me.GetSelectedStyle
        If Not Styl Is Nothing Then
            ' LoadingStyle stays True while the controls are filled, so the checkbox handlers do
            ' not write these values back into the style.
            LoadingStyle = True
            ButLexForeColor.BackColor = Styl.ForeColor
            ButLexBackColor.BackColor = Styl.BackColor
            ' Each check box shows one bit of the FontStyle flags. For example, Bold Or Italic
            ' (value 3) ticks both Bold and Italic.
            ChkItalic.Checked = ((Styl.FontStyle And FontStyle.Italic) <> 0)
            ChkBold.Checked = ((Styl.FontStyle And FontStyle.Bold) <> 0)
            ChkUnderline.Checked = ((Styl.FontStyle And FontStyle.Underline) <> 0)

            LoadingStyle = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the LexStyle whose name equals the selected list text. It returns Nothing when the
    ''' list is empty, no name matches, or the match is not a LexStyle. When nothing is selected, it
    ''' first selects item 0.
    ''' </summary>
    Public Function GetSelectedStyle() As LexStyle
        Dim Styl As LexStyle = Nothing
        If Me.StylesList.Items.Count > 0 Then
            If Me.StylesList.SelectedItem Is Nothing Then Me.StylesList.SelectedIndex = 0
            For Each sp As ILexStyle In Document.Lexer.Scheme.Styles
                If sp.Name = Me.StylesList.SelectedItem.ToString Then Styl = TryCast(sp, LexStyle) : Exit For
            Next
            If Styl Is Nothing Then Return Nothing Else Return Styl
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Set by StylesList_SelectedIndexChanged while it fills the controls, to stop the change
    ''' handlers from reacting.
    ''' </summary>
    Dim LoadingStyle As Boolean
    ''' <summary>
    ''' One handler serves all three check boxes; the sender decides which flag changes. Ticking ORs
    ''' the flag in, and unticking ANDs with its complement: Bold Or Italic (3) with Italic cleared
    ''' becomes Bold (1).
    ''' </summary>
    Private Sub ChkItalic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkItalic.CheckedChanged, ChkBold.CheckedChanged, ChkUnderline.CheckedChanged
        Dim Styl As LexStyle = Me.GetSelectedStyle
        If Styl Is Nothing OrElse LoadingStyle Then Exit Sub
        If Styl Is Nothing Then Exit Sub
        If sender Is ChkItalic Then
            If ChkItalic.Checked Then Styl.FontStyle = Styl.FontStyle Or FontStyle.Italic Else Styl.FontStyle = Styl.FontStyle And (Not FontStyle.Italic)
        ElseIf sender Is ChkBold Then
            If ChkBold.Checked Then Styl.FontStyle = Styl.FontStyle Or FontStyle.Bold Else Styl.FontStyle = Styl.FontStyle And (Not FontStyle.Bold)
        ElseIf sender Is ChkUnderline Then
            If ChkUnderline.Checked Then Styl.FontStyle = Styl.FontStyle Or FontStyle.Underline Else Styl.FontStyle = Styl.FontStyle And (Not FontStyle.Underline)
        End If
        ' Repaints so the new font style shows at once.
        Document.EditorControl.Refresh()
    End Sub

    ''' <summary>
    ''' Shared by both color buttons. A left click opens the color dialog, preset to the clicked
    ''' button's color. Any other mouse button clears the style's background to Color.Empty on
    ''' either button, and resets the background button's face.
    ''' </summary>
    Private Sub ButLexForeColor_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButLexBackColor.MouseClick, ButLexForeColor.MouseClick
        Dim bt As Button = TryCast(sender, Button)
        If bt Is Nothing Then Exit Sub
        Dim Styl As LexStyle = Me.GetSelectedStyle
        If Styl Is Nothing OrElse LoadingStyle Then Exit Sub
        With ColorButtonText.ColorDialog
            If e.Button = Windows.Forms.MouseButtons.Left Then
                .AnyColor = True
                .SolidColorOnly = False
                .Color = bt.BackColor
                .ShowDialog()
            Else
                Styl.BackColor = Color.Empty
                ButLexBackColor.BackColor = SystemColors.Control
                Document.EditorControl.Refresh()
                Exit Sub
            End If
            ' When the dialog returns the button's own color, the style is left as it is.
            ' Otherwise the sender decides whether the foreground or the background changes.
            If .Color <> bt.BackColor Then
                If sender Is ButLexForeColor Then
                    Styl.ForeColor = .Color
                    ButLexForeColor.BackColor = .Color
                ElseIf sender Is ButLexBackColor Then
                    Styl.BackColor = .Color
                    ButLexBackColor.BackColor = .Color
                End If
            End If
            Document.EditorControl.Refresh()
        End With

        
    End Sub

   
    ''' <summary>
    ''' Each picker handler follows one pattern: apply the color through the shared helper, which
    ''' LoadSchema also uses, then repaint the editor.
    ''' </summary>
    Private Sub ColBackColor_ColorChanged() Handles ColBackColor.ColorChanged
        LoadBackColor(Me.ColBackColor.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub
    Private Sub ColForeColor_Changed() Handles ColForeColor.ColorChanged
        LoadForeColor(Me.ColForeColor.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub
    ''' <summary>
    ''' View2 is given View1's value, so both views of the split editor always show the same
    ''' background.
    ''' </summary>
    Friend Shared Sub LoadBackColor(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.BackColor = Color
        document.EditorControl.View2.BackColor = document.EditorControl.View1.BackColor
    End Sub
    Friend Shared Sub LoadForeColor(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.ForeColor = Color
        document.EditorControl.View2.ForeColor = document.EditorControl.View1.ForeColor
    End Sub
    Private Sub ColGutterBack_ColorChanged() Handles ColGutterBack.ColorChanged
        LoadGutterBack(ColGutterBack.Color, Document)
        Me.Document.EditorControl.Refresh()
    End Sub
    Friend Shared Sub LoadGutterBack(ByVal Color As Color, ByVal Document As BaseLanguage)
        Document.EditorControl.View1.Gutter.BrushColor = Color
        Document.EditorControl.View2.Gutter.BrushColor = Color
    End Sub
    Private Sub ColGutterFore_ColorChanged() Handles ColGutterFore.ColorChanged
        LoadColGutterFore(Me.ColGutterFore.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    ''' <summary>
    ''' The gutter foreground also colors the outlining marks and the content divider in both views.
    ''' </summary>
    Friend Shared Sub LoadColGutterFore(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Gutter.PenColor = Color
        document.EditorControl.View1.Outlining.OutlineColor = Color
        document.EditorControl.View1.LineSeparator.ContentDividerColor = Color

        document.EditorControl.View2.Gutter.PenColor = Color
        document.EditorControl.View2.Outlining.OutlineColor = Color
        document.EditorControl.View2.LineSeparator.ContentDividerColor = Color
    End Sub

    Private Sub ColLineChanged_ColorChanged() Handles ColLineChanged.ColorChanged
        LoadColLineChanged(Me.ColLineChanged.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColLineChanged(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Gutter.LineModificatorChangedColor = Color
        document.EditorControl.View2.Gutter.LineModificatorChangedColor = Color
    End Sub

    Private Sub ColLineNumsBack_ColorChanged() Handles ColLineNumsBack.ColorChanged
        LoadColLineNumsBack(Me.ColLineNumsBack.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub
  
    Friend Shared Sub LoadColLineNumsBack(ByVal color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Gutter.LineNumbersBackColor = color
        document.EditorControl.View2.Gutter.LineNumbersBackColor = color
    End Sub

    Private Sub ColLineNumsFore_ColorChanged() Handles ColLineNumsfore.ColorChanged
        LoadColLineNumsFore(Me.ColLineNumsfore.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColLineNumsFore(ByVal color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Gutter.LineNumbersForeColor = color
        document.EditorControl.View2.Gutter.LineNumbersForeColor = color
    End Sub

    Private Sub ColLineSaved_ColorChanged() Handles ColLineSaved.ColorChanged
        LoadColLinesSaved(Me.ColLineSaved.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColLinesSaved(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Gutter.LineModificatorSavedColor = Color
        document.EditorControl.View2.Gutter.LineModificatorSavedColor = Color
    End Sub
    Private Sub ColSelBack_ColorChanged() Handles ColSelBack.ColorChanged
        LoadColSelBack(Me.ColSelBack.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub
   
    Friend Shared Sub LoadColSelBack(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.Selection.BackColor = Color
        document.EditorControl.View2.Selection.BackColor = Color
    End Sub

    Private Sub ColSelFore_ColorChanged() Handles ColSelFore.ColorChanged
        LoadColSelFore(Me.ColSelFore.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColSelFore(ByVal Color As Color, ByVal Document As BaseLanguage)
        Document.EditorControl.View1.Selection.ForeColor = Color
        Document.EditorControl.View2.Selection.ForeColor = Color
    End Sub

    Private Sub ColTabColor_ColorChanged() Handles ColTabColor.ColorChanged
        LoadColTabColor(Me.ColTabColor.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColTabColor(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.SyntaxPaint.ColumnsIndentForeColor = Color
        document.EditorControl.View2.SyntaxPaint.ColumnsIndentForeColor = Color
    End Sub

    Private Sub ColUrl_ColorChanged() Handles ColUrl.ColorChanged
        LoadColUrl(Me.ColUrl.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColUrl(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.HyperText.UrlColor = Color
        document.EditorControl.View2.HyperText.UrlColor = Color
    End Sub

    Private Sub ColCurrentLine_ColorChanged() Handles ColCurrentLine.ColorChanged
        LoadColCurrentLine(Me.ColCurrentLine.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Friend Shared Sub LoadColCurrentLine(ByVal Color As Color, ByVal document As BaseLanguage)
        document.EditorControl.View1.LineSeparator.HighlightBackColor = Color
        document.EditorControl.View2.LineSeparator.HighlightBackColor = Color
    End Sub

    ''' <summary>
    ''' Unlike the other helpers, this sets one editor-level property rather than a color per view.
    ''' </summary>
    Friend Shared Sub LoadColHiliteCurrentword(ByVal color As Color, ByVal document As BaseLanguage)
        document.EditorControl.HighlitCurrentwordColor = color
    End Sub

    ''' <summary>
    ''' Cancel: reloads the snapshot saved in the constructor, which undoes every live edit, and
    ''' then closes.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        LoadSchema(Persistence.Folders.Temp & "\cancelcolorschema.xml", Document)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Save: writes the scheme to the per-language settings file and reloads it into every other
    ''' open document with the same prefix. This document is skipped because it already shows the
    ''' colors.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim filename As String = GetCurrentSchemaFileName(Document)
        SaveSchema(filename, Document)
        For Each doc As BaseLanguage In DocCollection.Files
            If doc.EditorOpen AndAlso doc.ColorSchemaPrefix = Document.ColorSchemaPrefix And Not doc Is Document Then LoadSchema(filename, doc)
        Next
        Close()
    End Sub


    ''' <summary>
    ''' Per-user scheme for a language, stored in the settings folder and named after the language's
    ''' prefix. ApplyColors tries it first.
    ''' </summary>
    Private Shared Function GetCurrentSchemaFileName(ByVal Document As BaseLanguage) As String
        Return Persistence.Folders.Settings() & "\text colors for " & Document.ColorSchemaPrefix & ".xml"
    End Function
    ''' <summary>
    ''' Bundled default scheme for the language. A trailing backslash is added to the application
    ''' path only when it lacks one.
    ''' </summary>
    Private Shared Function GetDefaultSchemaFileName(ByVal Document As BaseLanguage) As String
        Dim p As String = StartUp.AppPath()
        If Not p.EndsWith("\") Then p &= "\"
        p &= "ColorDefinitions\Default." & Document.ColorSchemaPrefix & ".JCS"
        Return p
    End Function
    ''' <summary>
    ''' Prefers the user's settings file and falls back to the bundled default. When neither exists,
    ''' no scheme is loaded, but EV_ColorSchemaLoaded is still raised.
    ''' </summary>
    Friend Shared Sub ApplyColors(ByVal Document As BaseLanguage)
        If IO.File.Exists(ColorSchemaEditor.GetCurrentSchemaFileName(Document)) Then LoadSchema(ColorSchemaEditor.GetCurrentSchemaFileName(Document), Document) Else If IO.File.Exists(ColorSchemaEditor.GetDefaultSchemaFileName(Document)) Then LoadSchema(ColorSchemaEditor.GetDefaultSchemaFileName(Document), Document)
        Document.EV_ColorSchemaLoaded()
    End Sub

    ''' <summary>
    ''' Saves the current colors as a named preset in the user's color-definitions folder. Names may
    ''' hold only ASCII letters, digits, underscore and space, so "My Dark_2" is accepted and "a.b"
    ''' is rejected with a message.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Pr As String = UltraStrings.MTrim(InputBox("Give the new preset a name", "Save color definition"))
        If Not Pr = "" Then
            For Each chrr As Char In Pr
                If Not ((chrr >= "a"c AndAlso chrr <= "z"c) OrElse (chrr >= "A"c AndAlso chrr <= "Z"c) OrElse (chrr >= "0"c AndAlso chrr <= "9"c) OrElse chrr = "_"c OrElse chrr = " "c) Then MsgBox("The preset name is not valid.") : Exit Sub
            Next
            SaveSchema(Persistence.Folders.ColorDefinitions & "\" & Pr & Extension, Document)
            Me.FillPresetsList()
        End If
    End Sub
    Private Sub FillPresetsList()
        Me.PresetsList.Items.Clear()
        Dim Folder As String = Persistence.Folders.ColorDefinitions()

        ' Only files ending in this language's Extension are listed, so presets of other languages
        ' stay hidden.
        Dim ColorList As String() = IO.Directory.GetFiles(Folder, "*" & Extension)
        ' Mid is 1-based, so adding 2 skips both the folder path and its backslash. With folder
        ' "C:\C" (length 4), the file "C:\C\Dark.VB.JCS" gives s = 6 and "Dark.VB.JCS", and
        ' removing the 7-character extension leaves "Dark".
        Dim s As Integer = Persistence.Folders.ColorDefinitions.Length + 2
        Dim ee As Integer = Extension.Length
        For Each sr As String In ColorList
            Dim p As String = Mid(sr, s)
            p = Strings.Left(p, Len(p) - ee)
            Me.PresetsList.Items.Add(p)
        Next
    End Sub

    ''' <summary>
    ''' Picking a preset applies it to the document at once, then re-reads the pickers from the
    ''' editor. Setting StylesList to -1 triggers its handler, which reselects the first style so
    ''' the style controls match the new scheme.
    ''' </summary>
    Private Sub PresetsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PresetsList.SelectedIndexChanged
        If Me.PresetsList.SelectedIndex = -1 Then Exit Sub

        LoadSchema(Persistence.Folders.ColorDefinitions & "\" & Me.PresetsList.SelectedItem.ToString & Extension, Document)
        LoadAdditionalColors()
        Me.StylesList.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Clears the selected style's background by acting as a right click on the background button.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim s As New System.Windows.Forms.MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)
        ButLexForeColor_Click(ButLexBackColor, s)
    End Sub


    Private Sub TabAdditionalColors_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TabAdditionalColors.Paint

    End Sub

    Private Sub ColCurrentLine_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColCurrentLine.Load


    End Sub

    Private Sub ColHiliteWordColor_ColorChanged() Handles ColHiliteWordColor.ColorChanged
        LoadColHiliteCurrentword(Me.ColHiliteWordColor.Color, Me.Document)
        Me.Document.EditorControl.Refresh()
    End Sub

    Private Sub ColHiliteWordColor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColHiliteWordColor.Load


    End Sub
End Class
