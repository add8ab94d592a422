' Provides a plain-text editor language, a snapshot of an editor's two views, and app-wide startup
' state and helpers. The text language shares one lexer across all instances. The editor snapshot
' is filled by StoreData and later written back onto an editor by RestoreData. The module routes
' console output to the main form's console once Padre is set, and caches the application folder.
Imports System.ComponentModel
Imports JungleCore.UltraStrings
Imports JungleCore
Imports JungleCore.JSuperTree
Imports JungleIdeSE
Imports Divelements.WizardFramework
Imports JungleFS
Imports TD.SandBar
Imports QWhale.Editor
Imports QWhale.Editor.TextSource
Imports QWhale.Common
Imports QWhale.Common.HashString

Imports System.IO.Compression
Imports JungleCore.UltraStrings.Parser
Imports QWhale.Syntax
Imports QWhale.Syntax.MidLevel
Imports QWhale.Syntax.Lexer
Imports System.CodeDom.Compiler
Imports QWhale.Syntax.Parsers
Imports System.Runtime.CompilerServices

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    Public Delegate Sub DocChangedEventHandler()
    Public Delegate Sub JungleClosesEventHandler()
End Class

''' <summary>
''' The lexer is a single shared parser, created by the first instance and reused by every later
''' one.
''' </summary>
Friend Class TXTLanguage
    Inherits SchemeBasedLanguage

    Private Shared TXTLexer As QWhale.Syntax.Parser

    Public Overrides ReadOnly Property Lexer As QWhale.Syntax.Lexer.Lexer
        Get
            Return TXTLexer
        End Get
    End Property

    ''' <summary>
    ''' Left empty, so the shared lexer stays alive for the other instances.
    ''' </summary>
    Public Overrides Sub KillLexer()
        'nop
    End Sub

    Public Sub New()
        MyBase.New
        If TXTLexer Is Nothing Then
            TXTLexer = New QWhale.Syntax.SyntaxParser
        End If
        ' Each instance gets its own text source, seeded with a sample line that ends with
        ' AppName.
        TextSource = New QWhale.Editor.TextSource.TextSource
        TextSource.Text = "This text was edited with " + AppName

        AllowOutlining = False
    End Sub

    ''' <summary>
    ''' Loading the parser only registers the "Txt" extension with the languages manager.
    ''' </summary>
    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides Sub RegisterDefaultExtensions()
        LanguagesManager.RegLangExtension(Me, "Txt")
    End Sub

    Public Overrides ReadOnly Property ParserName As String
        Get
            Return "TXT"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function

End Class

''' <summary>
''' Keeps each view's outlining, position and selection length, plus whether the second view is
''' shown and how it is split.
''' </summary>
Friend Class EditorStatusPersistence

    Private selection1, selection2 As Integer
    Public Split, SplitIsHorizontal As Boolean
    Public SplitSize As Integer
    Public Outlining1, Outlining2 As OutliningSerializer
    Public SerializerDocPos1, SerializerDocPos2 As Point

    Public Sub New()
        SplitIsHorizontal = False
    End Sub

    Public Sub StoreData(ByVal Editor As EditorControl)
        ' Serializers are created once and reused, so a second StoreData overwrites the earlier
        ' ranges.
        If Outlining1 Is Nothing Then
            Outlining1 = New OutliningSerializer
        End If
        Outlining1.LoadRanges(Editor.View1)

        If Outlining2 Is Nothing Then
            Outlining2 = New OutliningSerializer
        End If
        Outlining2.LoadRanges(Editor.View2)

        Me.SerializerDocPos1 = Editor.View1.Position
        Me.SerializerDocPos2 = Editor.View2.Position

        selection1 = Editor.View1.Selection.SelectionLength
        selection2 = Editor.View2.Selection.SelectionLength
        Me.Split = Editor.View2.Visible

        ' A second view docked at the top means the panes are stacked, so its height is kept. Any
        ' other dock is treated as side by side, and its width is kept.
        If Editor.View2.Dock = DockStyle.Top Then
            Me.SplitSize = Editor.View2.Height
            Me.SplitIsHorizontal = True
        Else
            Me.SplitSize = Editor.View2.Width
            Me.SplitIsHorizontal = False
        End If
    End Sub

    Public Sub RestoreData(ByVal Editor As EditorControl)
        If Me.Outlining1 IsNot Nothing Then
            Me.Outlining1.ApplyRanges(Editor.View1)
        End If
        If Me.Outlining2 IsNot Nothing Then
            Me.Outlining2.ApplyRanges(Editor.View2)
        End If

        ' Any failure while restoring positions or selections is ignored, so the split layout
        ' below is still applied.
        Try
            Editor.View1.Position = Me.SerializerDocPos1
            Editor.View1.Selection.SelectionLength = Me.selection1

            ' The second pane is restored unless its stored position is (0, 0), which leaves
            ' View2 where it is. Or evaluates both sides.
            If Me.SerializerDocPos2.X <> 0 Or Me.SerializerDocPos2.Y <> 0 Then
                Editor.View2.Position = Me.SerializerDocPos2
                Editor.View2.Selection.SelectionLength = Me.selection2
            End If
        Catch
        End Try

        ' When the stored state has no split, the editor's current split is left unchanged.
        If Me.Split Then
            Editor.Splitter1NT.Visible = True
            Editor.View2.Visible = True
            If Not Me.SplitIsHorizontal Then
                ' For a side-by-side split, the view and splitter are docked left before the width
                ' is set. The stacked case only sets the height and keeps the existing dock.
                Editor.View2.Dock = DockStyle.Left
                Editor.Splitter1NT.Dock = DockStyle.Left
                Editor.View2.Width = Me.SplitSize
            Else
                Editor.View2.Height = Me.SplitSize
            End If
        End If

    End Sub

End Class

Module StartUp
    Friend Property Registered As Boolean = True
    Friend OfficialVersion As String
    Friend Padre As MainForm
    Friend Property JungleLiteMessage As String = ""
    Friend MaxFreeFiles As Int32 = 1024
    Friend Const LiteName = "Jungle Lite"
    Friend SDK_Mode As Boolean = False

    ''' <summary>
    ''' Caches the application folder; an empty value means it has not been computed yet.
    ''' </summary>
    Private FoundPath As String = ""

    Public ReadOnly Property AppName As String
        Get
            Return "Jungle Ide"
        End Get
    End Property

    Public Sub WriteInConsole(Text As String, Optional CR As Boolean = True)
        ' Until Padre is assigned, output goes to the standard console, and the CR flag is
        ' ignored.
        If Padre Is Nothing Then
            Console.WriteLine(Text)
        Else
            Padre.DCConsole.WriteInConsole(Text, CR)
        End If
    End Sub

    Public Sub DebugLog(text As String)
        'Debug Disabled
    End Sub

    Public Sub SelectConsole()
        ' Requires Padre to be set, unlike WriteInConsole.
        Padre.DCConsole.SelectConsole()
    End Sub

    Public Function AppPath() As String
        If FoundPath <> "" Then
            Return FoundPath
        End If
        ' Computed once, from the folder of the assembly that holds the main form's type.
        FoundPath = GetFolder(My.Forms.MainForm.GetType().Assembly.Location)

        Return FoundPath
    End Function

    Public Function DownloadFile(RemoteFileLocation As String, LocalDiskDestination As String) As Boolean
        ' Passes empty strings for the two middle arguments and returns the download's result
        ' unchanged.
        Return FrmDownloading.Download(RemoteFileLocation, "", "", LocalDiskDestination)
    End Function

End Module
