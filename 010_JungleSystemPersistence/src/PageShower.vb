''' <summary>
''' Builds the scrollable editor panel for one settings page. LoadPage disposes the editors shown
''' before, then walks the page's settings in order. For each visible setting it creates the editor
''' that matches its Kind, binds the setting to it and stacks it at the top, with separators where a
''' group begins. AddToolTips attaches each setting's tooltip to its editor and to that editor's
''' direct child controls, so the hint appears wherever the pointer rests inside it.
''' </summary>
Public Class PageShower


    Public Sub LoadPage(ByVal page As SettingsPage)
        ' Scroll back to the origin first, so the rebuilt page starts at its top rather than at
        ' the previous page's scroll offset.
        Me.AutoScrollPosition = New System.Drawing.Point(0, 0)
        ' Hidden while controls are torn down and rebuilt, so the partial layout is not drawn; it
        ' is shown again at the end.
        Me.Visible = False
        ' Controls are copied to an array before clearing because disposing while walking
        ' Me.Controls would change the collection being walked. With no controls the upper bound
        ' is -1, which gives an empty array.
        Dim oldControls(Me.Controls.Count - 1) As Control
        Me.Controls.CopyTo(oldControls, 0)
        Me.Controls.Clear()
        For Each oldControl As Control In oldControls
            oldControl.Dispose()
        Next
        ' Running total of stacked heights. Besides feeding each editor's Top, it tells whether
        ' anything has been placed yet, so a group at the very top gets no leading spacer.
        Dim maxHeight As Integer = 0
        Me.InfoTip.RemoveAll()
        For Each s As Setting In page.Settings
            ' A setting with an empty label gets no editor and no separator, though it stays in
            ' page.Settings.
            If s.Label = "" Then Continue For 'Hidden Setting
            ' A group start adds a 10-pixel blank spacer, a 2-pixel sunken line and another
            ' 10-pixel spacer. The lower spacer always appears because the line has already raised
            ' maxHeight above zero. For example, a group as the first shown setting adds 2 + 10 =
            ' 12 pixels, and a later one adds 10 + 2 + 10 = 22.
            If s.BeginGroup Then
                Dim separator As New System.Windows.Forms.Label
                If maxHeight > 0 Then
                    separator.Parent = Me
                    separator.BorderStyle = Windows.Forms.BorderStyle.None
                    separator.AutoSize = False
                    separator.Dock = DockStyle.Top
                    separator.BringToFront()
                    separator.Height = 10
                    maxHeight += separator.Height
                End If
                separator = New System.Windows.Forms.Label
                separator.Parent = Me
                separator.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
                separator.AutoSize = False
                separator.Dock = DockStyle.Top
                separator.BringToFront()
                separator.Height = 2
                maxHeight += separator.Height
                separator = New System.Windows.Forms.Label
                If maxHeight > 0 Then
                    separator.Parent = Me
                    separator.BorderStyle = Windows.Forms.BorderStyle.None
                    separator.AutoSize = False
                    separator.Dock = DockStyle.Top
                    separator.BringToFront()
                    separator.Height = 10
                    maxHeight += separator.Height
                End If
            End If
            ' Each branch creates the editor for the Kind, parents it, then assigns Setting so the
            ' editor fills in its own label and value. Controls docked to Top are laid out in
            ' reverse z-order, so BringToFront puts each new control beneath those added before it
            ' and keeps page order. A Kind with no case here gets no editor, though any group
            ' separator for it has already been added.
            Select Case s.Kind
                Case eKind.Check
                    Dim editor As New CheckSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.Combo
                    Dim editor As New ComboSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                ' Both font kinds share one editor; EditorFont additionally turns on
                ' ShowEditorCompatible.
                Case eKind.Font, eKind.EditorFont
                    Dim editor As New FontSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                    If s.Kind = eKind.EditorFont Then
                        editor.ShowEditorCompatible = True
                    End If
                Case eKind.Folder
                    Dim editor As New FolderSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.InputField
                    Dim editor As New InputSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.PasswordInputField
                    Dim editor As New PasswordSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.Slider
                    Dim editor As New SliderSettingGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.FontSize
                    Dim editor As New FontSizeGui
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.Color
                    Dim editor As New GuiColor
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
                Case eKind.MultilineInput
                    Dim editor As New MultilineTextSetting
                    editor.Parent = Me
                    editor.Top = maxHeight
                    maxHeight += editor.Height
                    editor.Setting = s
                    editor.Dock = DockStyle.Top
                    editor.BringToFront()
                    AddToolTips(editor, s.ToolTip)
            End Select
        Next
        Me.ResumeLayout(False)
        Me.Visible = True
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Only the control and its immediate children get the tip; controls nested deeper inside child
    ''' containers do not.
    ''' </summary>
    Public Sub AddToolTips(ByVal C As Control, ByVal Text As String)
        Me.InfoTip.SetToolTip(C, Text)
        If C.Controls IsNot Nothing Then
            Dim o As Object
            For Each o In C.Controls
                Me.InfoTip.SetToolTip(o, Text)
            Next
        End If
    End Sub


End Class
