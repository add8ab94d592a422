' Finds text matches and lets the caller step through them one at a time, in one editor or across
' many documents. RefreshSearch collects each file's matches into Files and places a cursor, made
' of CurrentPosKey and CurrentPosIndex, near the active editor's caret. GetRanges does the
' searching on a shared hidden SyntaxEdit loaded with a copy of each document's text. GetNextRange
' advances the cursor and calls GetNextFile to move to the next key, wrapping round to the first.
' Before any refresh, Files is Nothing and the key is empty, so GetNextRange returns Nothing.
Imports QWhale.Editor
Imports QWhale.Common
Imports JungleCore
Imports System.Text.RegularExpressions

Friend Class SearchManager

    ''' <summary>
    ''' Matches per document, keyed by FileName and kept in Find's order; the active file's list may
    ''' be rotated at the end of RefreshSearch.
    ''' </summary>
    Public Files As Dictionary(Of String, LinkedList(Of IRange))
    Public SearchPerformed As Boolean = False
    Public Options As TextSource.SearchOptions
    Public Scope As SearchScope
    Public SearchText As String

    ''' <summary>
    ''' Cursor into Files: the current file key and the index of the last match handed out.
    ''' GetNextRange reads the entry at index + 1.
    ''' </summary>
    Public CurrentPosKey As String
    Public CurrentPosIndex As Int32

    Public FirstPosKey As String
    Public FirstPosIndex As Int32

    ''' <summary>
    ''' A single editor shared by every instance and every GetRanges call; each call overwrites its
    ''' text and selection.
    ''' </summary>
    Private Shared Source As SyntaxEdit

    ''' <summary>
    ''' Performs a search using the same parameters used in the last search
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshSearch()
        RefreshSearch(SearchText, Scope, Options)
    End Sub

    ''' <summary>
    ''' Performs a search
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshSearch(ByVal Text As String, ByVal NewScope As SearchScope, ByVal FindOptions As TextSource.SearchOptions)

        'reseting the old search results
        Files = New Dictionary(Of String, LinkedList(Of IRange))

        'Controls the search ranging (which lines to search in)
        Options = FindOptions
        Scope = NewScope
        SearchText = Text

        'Storing all results to the dictionary
        Select Case Scope

            ' SelectedText takes the same path as ThisFile, so only the active editor is searched.
            ' Any narrowing to its selection comes from the options plus the selection that
            ' GetRanges copies.
            Case SearchScope.ThisFile, SearchScope.SelectedText

                Dim ctrl As EditorControl = StartUp.Padre.GetCodeControl
                If ctrl Is Nothing Then
                    IOUtils.Msg("No file selected to perform the search.")
                    Return
                End If

                Dim results As IList(Of IRange) = SearchManager.GetRanges(ctrl.Document, Text, FindOptions)

                Dim lista = New LinkedList(Of IRange)

                For Each r In results
                    lista.AddLast(r)
                Next

                Me.Files.Add(ctrl.Document.FileName, lista)
                SearchPerformed = True

                Me.CurrentPosKey = ctrl.Document.FileName
                Me.CurrentPosIndex = 0

                'Selecting the proper starting point
                Dim i As Int32 = 0
                For Each rango In Me.Files(ctrl.Document.FileName)
                    If rango.StartPoint.Y >= ctrl.TextSource.Position.Y Then
                        Me.CurrentPosIndex = i
                        Exit For
                    End If
                    i += 1
                Next

            Case SearchScope.AllTabbedDocuments

                'saving the results in the Range collection
                Dim FirstKey As String = ""
                For Each d As BaseLanguage In DocCollection.Files

                    If d Is Nothing OrElse Not d.EditorOpen Then Continue For

                    Dim ctrl As EditorControl = d.EditorControl
                    If ctrl Is Nothing Then
                        Continue For
                    End If

                    Dim ranges = GetRanges(ctrl.Document, Text, FindOptions)
                    Dim lista = New LinkedList(Of IRange)

                    For Each r In ranges
                        lista.AddLast(r)
                    Next

                    ' When two open documents share a FileName, only the first one's matches are
                    ' kept. FirstKey is used when no editor is active.
                    If Not Me.Files.ContainsKey(ctrl.Document.FileName) Then
                        Me.Files.Add(ctrl.Document.FileName, lista)

                        If FirstKey = "" Then
                            FirstKey = ctrl.Document.FileName
                        End If
                    End If

                Next

                SearchPerformed = True


                Dim ctrl00 As EditorControl = StartUp.Padre.GetCodeControl
                If ctrl00 Is Nothing Then
                    Me.CurrentPosKey = FirstKey
                Else
                    Me.CurrentPosKey = ctrl00.Document.FileName
                    Me.CurrentPosIndex = 0


                    'Selecting the proper starting point
                    Dim i As Int32 = 0
                    For Each rango In Me.Files(ctrl00.Document.FileName)
                        If rango.StartPoint.Y >= ctrl00.Codigo2.Position.Y Then
                            Me.CurrentPosIndex = i
                            Exit For
                        End If
                        i += 1
                    Next
                End If


                'Selects the next file if the actual one is empty
                If Me.Files.Count > 0 Then
                    ' If the active file has no matches, the cursor moves forward one key only;
                    ' GetNextRange skips any further empty files.
                    If Me.Files(Me.CurrentPosKey).Count = 0 Then
                        Me.GetNextFile()
                        Me.CurrentPosIndex = 0
                    End If
                End If

            ' Searches every document in the collection, open or not, by passing the BaseLanguage
            ' itself to GetRanges.
            Case SearchScope.AllFiles
                'saving the results in the range collection
                Dim FirstKey As String = ""
                For Each d As BaseLanguage In DocCollection.Files
                    If d Is Nothing Then Continue For
                    Dim ranges = GetRanges(d, Text, FindOptions)
                    Dim lista = New LinkedList(Of IRange)

                    For Each r In ranges
                        lista.AddLast(r)
                    Next

                    ' When two project files share a FileName, only the first file's matches are
                    ' kept.
                    If Not Me.Files.ContainsKey(d.FileName) Then
                        Me.Files.Add(d.FileName, lista)

                        If FirstKey = "" Then
                            FirstKey = d.FileName
                        End If
                    End If
                Next

                Dim ctrl00 As EditorControl = StartUp.Padre.GetCodeControl
                If ctrl00 Is Nothing Then
                    CurrentPosKey = FirstKey
                Else
                    CurrentPosKey = ctrl00.Document.FileName
                End If
                CurrentPosIndex = 0
                SearchPerformed = True
                If CurrentPosKey <> "" Then
                    If Me.Files(CurrentPosKey).Count = 0 Then
                        Me.GetNextFile()
                        Me.CurrentPosIndex = 0
                    End If
                End If
        End Select


        ' Selecting the same starting point
        Me.FirstPosKey = Me.CurrentPosKey
        Me.FirstPosIndex = Me.CurrentPosIndex

        Dim currCtrl As EditorControl = StartUp.Padre.GetCodeControl

        If currCtrl Is Nothing Then Exit Sub
        If Not Me.Files.ContainsKey(currCtrl.Document.FileName) Then Exit Sub

        Dim lista2 = Me.Files(currCtrl.Document.FileName)
        Dim newlist = New LinkedList(Of IRange)

        If lista2 Is Nothing Then Exit Sub
        If currCtrl.Codigo2 Is Nothing Then Exit Sub
        If lista2.First Is Nothing Then Exit Sub
        If lista2.First.Value Is Nothing Then Exit Sub

        While lista2.Count > 0 AndAlso lista2.First.Value.StartPoint.Y < currCtrl.Codigo2.Position.Y
            newlist.AddLast(lista2.First.Value)
            lista2.Remove(lista2.First)
        End While

        For Each r In newlist
            lista2.AddLast(r)
        Next

        ' Index 0 now points at the rotated first match, whichever file CurrentPosKey names.
        ' GetNextRange reads index + 1, so entry 0 counts as already handed out.
        Me.CurrentPosIndex = 0
        Me.FirstPosIndex = Me.CurrentPosIndex

    End Sub

    ''' <summary>
    ''' Gets all ranges found in a document
    ''' </summary>
    ''' <param name="Language"></param>
    ''' <param name="Text"></param>
    ''' <param name="Options"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRanges(ByVal Language As BaseLanguage, ByVal Text As String, ByVal Options As TextSource.SearchOptions) As IList(Of IRange)

        Dim rangos As IList(Of IRange) = New List(Of IRange)
        If Language Is Nothing Then Return rangos

        Dim reg As Regex
        ' A Regex is built only when UseRegex is set, and MatchCase is the only option turned into
        ' RegexOptions.
        If (Options And TextSource.SearchOptions.UseRegex) <> 0 Then
            Try
                reg = New Regex(Text, If((Options And TextSource.SearchOptions.MatchCase) <> 0, RegexOptions.None, RegexOptions.IgnoreCase))

            Catch ex As Exception
                ' A bad pattern shows the message and yields an empty list. With a multi-file
                ' scope, the message appears once for each document searched.
                IOUtils.Msg("Error compiling the regex expression." & ex.Message)
                Return New List(Of IRange)
            End Try
        Else
            reg = Nothing

        End If

        ' FindAll and EntireScope are added to whatever the caller passed, so Find collects every
        ' match over the whole text into rangos. Options is ByVal, so the caller's value is
        ' unchanged.
        Options = Options Or TextSource.SearchOptions.FindAll
        Options = Options Or TextSource.SearchOptions.EntireScope

        If Source Is Nothing Then
            Source = New SyntaxEdit()
        End If

        Source.Source.Text = Language.TextSource.Text

        Try
            ' Copies the outlining state so that collapsed regions in the copy match the original.
            ' Any exception is swallowed and the search goes on without it.
            If Not Language?.TextSource?.ActiveEdit?.Outlining?.SerializationInfo Is Nothing Then
                If Not Source?.Source?.ActiveEdit?.Outlining Is Nothing Then
                    Source.Source.ActiveEdit.Outlining.SerializationInfo = Language.TextSource.ActiveEdit.Outlining.SerializationInfo
                End If
            End If
        Catch
        End Try

        Try
            If Language.EditorOpen Then
                Dim selstart = Language.EditorControl.Codigo2.Selection.SelectionStart
                Dim sellen = Language.EditorControl.Codigo2.Selection.SelectionLength

                ' The shared SelectionChanged flag is saved and restored so that mirroring the
                ' user's selection onto the hidden editor leaves the flag as it was.
                Dim prevSelchanged As Boolean = EditorControl.SelectionChanged

                Source.Selection.SelectionStart = selstart
                Source.Selection.SelectionLength = sellen

                EditorControl.SelectionChanged = prevSelchanged
            End If
        Catch
        End Try

        Source.Find(Text, Options, reg, rangos)

        Return rangos
    End Function

    ''' <summary>
    ''' Gets the next in the search results
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextRange() As IRange
        'Retrieving the next match
        If CurrentPosKey = "" Then
            Return Nothing
        End If

        Dim d As LinkedList(Of IRange) = Files(CurrentPosKey)
        Dim CurrentPos As Int32 = CurrentPosIndex + 1 '+1 to get the next

        'Selecting the next match
        If CurrentPos >= d.Count Then
            CurrentPos = 0

            'selects the next document with non-zero matches
            Dim NextFile As String = GetNextFile()

            If NextFile = "" Then
                CurrentPosIndex = 0
                Return Nothing
            End If

            d = Files(NextFile)
            Dim Checked As New Collection

            'Prventing infinite loop
            While d.Count = 0 And Not Checked.Contains(NextFile)
                Checked.Add(NextFile, NextFile)

                NextFile = GetNextFile()
                CurrentPosKey = NextFile
                d = Files(NextFile)
            End While

            If d.Count = 0 Then
                CurrentPosIndex = CurrentPos
                Return Nothing

            Else
                CurrentPosIndex = CurrentPos
                Return d.First.Value
            End If

        End If

        CurrentPosIndex = CurrentPos

        ' VB array bounds are inclusive, so the array has Count + 1 slots. CurrentPos is below
        ' Count here, so only filled slots are read.
        Dim array(d.Count) As IRange
        d.CopyTo(array, 0)

        Return array(CurrentPos)

    End Function

    ''' <summary>
    ''' Selects the name of the next file containing matches
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextFile() As String

        'Selects the name of the next file containing Match objects
        'locating the actual one, then using the next
        Dim x As Boolean = False
        ' Returns the key that follows CurrentPosKey in enumeration order, wrapping from the last
        ' key to the first (keys A, B, C give B→C and C→A). An unknown key gives "". Each path
        ' also stores the result in CurrentPosKey.
        Dim FirstKey As String = ""

        For Each p As KeyValuePair(Of String, LinkedList(Of IRange)) In Me.Files

            If x = True Then
                CurrentPosKey = p.Key
                Return p.Key
            Else
                If p.Key = CurrentPosKey Then
                    x = True
                End If

                If FirstKey = "" Then
                    FirstKey = p.Key
                End If
            End If
        Next

        If x = False Then
            CurrentPosKey = ""
            Return ""
        Else
            CurrentPosKey = FirstKey
            Return FirstKey
        End If
    End Function

End Class
