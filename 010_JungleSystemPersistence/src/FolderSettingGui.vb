Imports System.IO
Public Class FolderSettingGui
    Implements SettingGui


    ''' <summary>
    ''' Create a new FolderSetingsGui
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Manage the Events on this control "

    Private Sub ButSelectFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSelectFolder.Click
        Dim fb As New FolderBrowserDialog

        With fb
            .Description = Label1.Text
            ' Only an existing folder is preselected. Any other stored value opens the dialog
            ' without a preset path.
            If Directory.Exists(Setting.Value) Then .SelectedPath = Setting.Value
            .ShowDialog()
            ' An empty path leaves the text unchanged. Setting the text raises TextChanged, which
            ' stores the path.
            If .SelectedPath <> "" Then
                SelectedFolder.Text = .SelectedPath
            End If
        End With
    End Sub



    Private _Setting As Setting
    ''' <summary>
    ''' the linked setting setting gui
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            Label1.Text = value.Label
            _Setting = value
            ' _Setting must already be assigned here, because changing the text raises TextChanged,
            ' which writes into _Setting.
            SelectedFolder.Text = _Setting.Value
            ButReset.Visible = _Setting.AllowReset
        End Set
    End Property
    
    Private Sub SelectedFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedFolder.TextChanged
        ' Every edit, typed or chosen, is stored at once, with no check that the folder exists.
        _Setting.Value = SelectedFolder.Text
    End Sub

#End Region

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = Me.ButSelectFolder
    End Sub

    Private Sub ButReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButReset.Click
        ' Clearing the text also raises TextChanged, which writes "" again.
        Me.Setting.Value = ""
        Me.SelectedFolder.Text = ""
    End Sub


    ''' <summary>
    ''' Defines whether the value of the setting can be reinitialized
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AllowReset() As Boolean
        Get
            ' Reading or setting this needs Setting assigned first.
            Return _Setting.AllowReset
        End Get
        Set(ByVal b As Boolean)
            _Setting.AllowReset = b
            Me.ButReset.Visible = _Setting.AllowReset
        End Set
    End Property

    Private Sub FolderSettingGui_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The reset button starts hidden. This shows it to match the setting; where the control
        ' loads as soon as it gets a parent (Mono), before Setting is assigned, the setter does.
        If _Setting IsNot Nothing Then AllowReset = _Setting.AllowReset
    End Sub
End Class
