' Provides a two-combo navigation bar for an editor: the left list holds class-level keywords and
' the right list holds the members of the current one, each item stored as a "kind|line|text"
' string built by GenerateKWString. Owner drawing splits that string to show an icon for the kind
' next to the trailing text, and a user selection splits it again to jump the editor to the
' keyword's line. UpdateClasses and SetCurrentWords refill and select items while raising
' UpdatingClasses, which the selection handler checks so that these changes never cause a jump.
' EditorParent must be set before the user picks an item, since the jump reads its document.
Imports System.Drawing, JungleCore.UltraStrings, SDS

Namespace MonkeyLanguage
Public Class ComboJumper : Implements iLangTool

#Region "Private Fields"

    ''' <summary>
    ''' Shared by every instance; DrawItem picks icons from it by fixed index.
    ''' </summary>
    Private Shared ReadOnly Images As ImageList = StartUp.Padre.AutolistImages
    Private _EditorParent As EditorControl

    ''' <summary>
    ''' True while items are changed from code, so CmbClass_SelectedIndexChanged ignores the
    ''' resulting selection events.
    ''' </summary>
    Private UpdatingClasses As Boolean = False

#End Region

#Region "Properties"

    ''' <summary>
    ''' Resize only uses it when set, but the selection handler dereferences it unconditionally.
    ''' </summary>
    Friend Property EditorParent() As EditorControl
        Get
            Return _EditorParent
        End Get
        Set(ByVal value As EditorControl)
            _EditorParent = value
        End Set
    End Property

#End Region

    Private Sub ComboJumper_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each combo takes half the width, class on the left and member on the right; a 301-pixel
        ' bar gives CInt(150.5) = 150, so the member combo starts at 150.
        CmbClass.Width = CInt(Me.Width / 2)
        CmbMember.Width = CmbClass.Width
        CmbMember.Left = CmbClass.Width
        CmbClass.Left = 0
        CmbClass.Height = CInt(CmbClass.Font.GetHeight())
        ' Keeps the bar at least one line of the combo font tall.
        If Me.Height < CmbClass.Height Then
            Me.Height = CmbClass.Height
        End If

        If EditorParent IsNot Nothing Then
            ' Keeps the editor's header container as tall as this bar and the line below it.
            EditorParent.HeaderContainerNT.Height = Me.Height + EditorParent.LinePanelNT.Height
        End If
    End Sub

    ''' <summary>
    ''' Accepts a language only when the Instanceless document exists and its ParserName equals the
    ''' language's.
    ''' </summary>
    Friend Function ValidateLangTool(ByVal Language As BaseLanguage) As Boolean Implements iLangTool.ValidateLangTool
        If MonkeyLanguageDocument.Instanceless Is Nothing Then
            Return False
        ElseIf Language.ParserName <> MonkeyLanguageDocument.Instanceless.ParserName Then
            Return False
        Else
            Return True
        End If
    End Function

#Region "Public Functions"

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Fills the parent unless the designer already assigned another dock style.
        If Me.Dock = DockStyle.None Then
            Me.Dock = DockStyle.Fill
        End If
    End Sub

    ''' <summary>
    ''' Refills the class list with encoded strings for each keyword, in list order.
    ''' </summary>
    Public Sub UpdateClasses(ByVal ClassList As List(Of KeyWord))
        Dim CurrentText As String

        UpdatingClasses = True

        ' Clear drops the selection, so the text is kept and reassigned afterwards; any failure
        ' while restoring it is ignored.
        CurrentText = CmbClass.Text

        'Delete all the items
        CmbClass.Items.Clear()

        'Add Classes

        For Each Kw As KeyWord In ClassList
            CmbClass.Items.Add(GenerateKWString(Kw))
        Next

        'Restore text
        Try
            CmbClass.Text = CurrentText
        Catch
        End Try

        UpdatingClasses = False
    End Sub

    Public Sub SetCurrentWords(ByVal MainKW As KeyWord, ByVal SecondKW As KeyWord)
        ' Exits when the combos are not yet created.
        If (CmbClass Is Nothing Or CmbMember Is Nothing) Then Exit Sub

        Dim CurrentText As String
        Dim CurrentMemberIndex As Integer = -1

        UpdatingClasses = True

        Me.SuspendLayout()

        'Kw es null?
        If MainKW Is Nothing Then
            CmbClass.SelectedIndex = -1
            CmbMember.Items.Clear()

            Me.ResumeLayout()

            UpdatingClasses = False

            Return
        End If

        CurrentText = GenerateKWString(MainKW)

        ' Matching compares encoded strings, so kind, line and text must all agree; the loop does
        ' not stop, so the last match wins, and with no match the old selection stays.
        For i As Integer = 0 To CmbClass.Items.Count - 1
            If CmbClass.Items(i).ToString = CurrentText Then
                CmbClass.SelectedIndex = i
            End If
        Next

        'Check si esta en la lista y la ponemos con seleccionado

        CmbMember.SelectedIndex = -1
        CmbMember.Items.Clear()

        'Cargamos los hijos
        If MainKW.Children IsNot Nothing Then
            If SecondKW IsNot Nothing Then
                CurrentText = GenerateKWString(SecondKW)
            Else
                ' An empty string never equals generated text, which always contains "|", so no
                ' member is preselected.
                CurrentText = ""
            End If

            'Cargamos los items
            Dim n As Integer = 0
            For Each Kw As KeyWord In MainKW.Children
                If Not Kw Is Nothing AndAlso Not Kw.Shortname Is Nothing Then
                    Dim TxtToShow As String = GenerateKWString(Kw)

                    ' Hides "self", "super", local-scope and parameter children from the member
                    ' list.
                    If Not StrEquals(Kw.Shortname, "self", -1) AndAlso Not StrEquals(Kw.Shortname, "super", -1) AndAlso Kw.Kind <> eKeywordType.LocalScope AndAlso Kw.Kind <> eKeywordType.Parameter Then
                        'Colocamos la línea...
                        CmbMember.Items.Add(TxtToShow)

                        If TxtToShow = CurrentText Then
                            CurrentMemberIndex = n
                        End If

                        n += 1
                    End If
                End If
            Next
        End If

        ' Stays -1 when SecondKW matched nothing, leaving the member combo unselected.
        If CmbMember.SelectedIndex <> CurrentMemberIndex Then
            CmbMember.SelectedIndex = CurrentMemberIndex
        End If

        Me.ResumeLayout()

        UpdatingClasses = False
    End Sub

#End Region

#Region "Private Functions"

    Private Function GenerateKWString(ByVal TargetKeyword As KeyWord) As String
        If TargetKeyword Is Nothing Then
            Return ""
        ElseIf TargetKeyword.Kind = eKeywordType.Function Or TargetKeyword.Kind = eKeywordType.Method Then
            Return String.Join("|", New Object() {CInt(TargetKeyword.Kind), TargetKeyword.DefinitionLine, TargetKeyword.Declaration})
        ElseIf TargetKeyword.Kind = eKeywordType.Local Then
            Return String.Join("|", New Object() {CInt(TargetKeyword.Kind), TargetKeyword.DefinitionLine, TargetKeyword.Shortname})
        ElseIf TargetKeyword.Kind = eKeywordType.Parameter Then
            Return String.Join("|", New Object() {CInt(TargetKeyword.Kind), TargetKeyword.DefinitionLine, TargetKeyword.Shortname})
        ElseIf TargetKeyword.Kind = eKeywordType.Const Then
            Return String.Join("|", New Object() {CInt(TargetKeyword.Kind), TargetKeyword.DefinitionLine, TargetKeyword.Shortname})
        Else
            Return String.Join("|", New Object() {CInt(TargetKeyword.Kind), TargetKeyword.DefinitionLine, TargetKeyword.Shortname})
        End If
    End Function

    ''' <summary>
    ''' Owner-draws items of both combos by decoding the key string; any exception while drawing is
    ''' swallowed, leaving what was drawn so far.
    ''' </summary>
    Private Sub CmbClass_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CmbClass.DrawItem, CmbMember.DrawItem
        Try
            e.DrawBackground()

            Dim KeyText As String

            Dim MyCmb As ComboBox = TryCast(sender, ComboBox)

            If e.Index = -1 Then
                e.DrawBackground()
                e.DrawFocusRectangle()
                Exit Sub
            End If

            KeyText = MyCmb.Items(e.Index).ToString

            ' Items without a separator get only the focus rectangle and no text.
            If InStr(KeyText, "|") = 0 Then
                e.DrawFocusRectangle()
                Exit Sub
            End If

            ' The first field selects the icon; "5|12|count" gives 5.
            Dim KeyImage As Integer = CType(Strings.Left(KeyText, InStr(KeyText, "|") - 1), Integer)

            ' Two passes drop the kind and the line fields: "5|12|count" becomes "12|count" and
            ' then "count".
            KeyText = MTrim(Mid(KeyText, InStr(KeyText, "|") + 1))

            KeyText = MTrim(Mid(KeyText, InStr(KeyText, "|") + 1))

            Dim BMP As Image = Nothing
            Select Case KeyImage
                Case 1
                    'Class
                    BMP = Images.Images(1)
                Case 7
                    'Structure
                    BMP = Images.Images(2)
                Case 2
                    'Function
                    BMP = Images.Images(5)
                Case 9
                    'Namespace
                    BMP = Images.Images(0)
                ' Kinds 3 and 4 also drop the first 9 or 7 characters of the remaining text.
                Case 3
                    BMP = Images.Images(3)

                    'Private Variables
                    KeyText = MTrim(Mid(KeyText, 10))
                Case 6
                    BMP = Images.Images(7)
                Case 5
                    BMP = Images.Images(6)
                Case 10 'Constante
                    BMP = Images.Images(6)
                Case 4
                    BMP = Images.Images(4)

                    'Private Variables
                    KeyText = MTrim(Mid(KeyText, 8))
                Case 0
                    BMP = Images.Images(0)
                Case 8
                    BMP = Images.Images(6)
                Case 12
                    BMP = Images.Images(8)
            End Select

            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

            ' The icon is 14 pixels scaled by the DPI factors, and the text box starts 22 scaled
            ' pixels in, to the right of it.
            e.Graphics.DrawImage(BMP, e.Bounds.X + 4, e.Bounds.Y + 1, 14 * StartUp.Padre.DPIScaling.Width, 14 * StartUp.Padre.DPIScaling.Height)

            'Text
            Dim BG As New System.Drawing.SolidBrush(e.ForeColor)
            Dim TEXTBMP As Rectangle = New System.Drawing.Rectangle(CInt(e.Bounds.X + 22 * StartUp.Padre.DPIScaling.Width), e.Bounds.Y, CInt(e.Bounds.Width - 22 * StartUp.Padre.DPIScaling.Height), e.Bounds.Height)
            Dim StringOptions As StringFormat
            StringOptions = New StringFormat(System.Drawing.StringFormatFlags.FitBlackBox Or System.Drawing.StringFormatFlags.DisplayFormatControl Or System.Drawing.StringFormatFlags.NoWrap Or System.Drawing.StringFormatFlags.NoClip)
            e.Graphics.DrawString(KeyText, e.Font, BG, TEXTBMP, StringOptions)

            ' Brush and format are created on each draw, so they are disposed here.
            StringOptions.Dispose()
            BG.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Jumps to the line of the item the user picked in either combo; every failure is swallowed.
    ''' </summary>
    Private Sub CmbClass_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbClass.SelectedIndexChanged, CmbMember.SelectedIndexChanged
        Try
            ' Selections caused by UpdateClasses or SetCurrentWords must not move the editor.
            If UpdatingClasses Then Exit Sub
            Dim ComboText As String = TryCast(sender, ComboBox).Text
            If InStr(ComboText, "|") = 0 Then Exit Sub

            Dim NumKeyType As Integer = CType(Strings.Left(ComboText, InStr(ComboText, "|") - 1), Integer)

            ComboText = Mid(ComboText, InStr(ComboText, "|") + 1)
            ' The stored line is one-based and the jump point zero-based: "5|12|count" yields
            ' LinePos 11.
            Dim LinePos As Integer = CType(Strings.Left(ComboText, InStr(ComboText, "|") - 1), Integer) - 1

            StartUp.Padre.Jumps.JumpTo(EditorParent.Document.FileName, New Point(0, LinePos), JumpManager.JumpPosition.Centered, True)
            ' Asks the document to refresh the combos after the caret moved.
            EditorParent.Document.UpdateLangToolCombos()
            Try
                ' Returns keyboard focus to the editor's Codigo2 control; failures here are
                ' ignored separately so the jump still counts.
                Dim TopForm As Form = TryCast(EditorParent.TopLevelControl, Form)
                If TopForm IsNot Nothing Then
                    TopForm.ActiveControl = EditorParent.Codigo2
                End If
            Catch
            End Try
        Catch
        End Try
    End Sub

#End Region

End Class
End Namespace
