''' <summary>
''' Keeps a back/forward history of editor positions as a list of file-and-caret locations plus an
''' index to the current entry. JumpTo records both where the caret was and where it goes, and
''' JustJump then loads or activates the file and places the caret. NavigateBack and NavigateForward
''' first call CheckBreak, so that a spot reached by plain editing is stored, and then step the
''' index past entries equal to the caret before jumping. The CanNavigateBack and CanNavigateForward
''' events tell listeners whether history remains in each direction. AppendJump drops all forward
''' entries, while CheckBreak inserts an entry without dropping them.
''' </summary>
Public Class JumpManager
    Public Delegate Sub CanNavigateBackEventHandler(ByVal enabled As Boolean)
    Public Event CanNavigateBack As CanNavigateBackEventHandler

    Public Delegate Sub CanNavigateForwardEventHandler(ByVal enabled As Boolean)
    Public Event CanNavigateForward As CanNavigateForwardEventHandler
    Private Jumps As New List(Of JumpLocation)
    ''' <summary>
    ''' Index of the current entry in Jumps; -1 means no entry is current, and Peek returns Nothing
    ''' in that case.
    ''' </summary>
    Private JumpIndex As Int32 = -1
    ''' <summary>
    ''' Once the list grows past this size, CheckLimits trims the oldest entries.
    ''' </summary>
    Private Const JumpLimit As Integer = 4096
    Public Enum JumpPosition As Integer
        Centered = 0
        [Default] = 1
        Top = 2
    End Enum

    ''' <summary>
    ''' Location is the caret Position of the editor, so Y is the line used when JumpTo compares
    ''' places.
    ''' </summary>
    Public Class JumpLocation
        Public Property File As String
        Public Property Location As System.Drawing.Point
        Public Sub New(ByVal file As String, ByVal location As System.Drawing.Point)
            Me.File = file
            Me.Location = location
        End Sub
        Public Sub New(ByVal file As String, ByVal x As Int32, ByVal y As Int32)
            Me.File = file
            Me.Location = New Point(x, y)
        End Sub
    End Class
    Public Sub JumpTo(ByVal File As String, ByVal Location As System.Drawing.Point, ByVal jumplocation As JumpManager.JumpPosition, Optional ByVal LoadIfRequired As Boolean = True)

        ' Before moving, the caret's present spot is stored unless it already equals the current
        ' entry by file and line; column changes alone do not add an entry.
        Dim last As JumpLocation = Peek()
        Dim qhere As JumpLocation = GetCurrentLocation()
        If (last IsNot Nothing) AndAlso (qhere IsNot Nothing) Then
            If (last.File <> qhere.File) Or (last.Location.Y <> qhere.Location.Y) Then
                AppendJump(qhere)
            End If
        ElseIf (last Is Nothing) And (qhere IsNot Nothing) Then
            AppendJump(qhere)
        End If


        ' Nothing is recorded or jumped to when no code editor is active, or when the target is on
        ' the same file and line as the caret.
        If qhere IsNot Nothing Then
            If (qhere.File <> File) Or (qhere.Location.Y <> Location.Y) Then
                AppendJump(New JumpLocation(File, Location))
                JustJump(File, Location, jumplocation, LoadIfRequired)
            End If
        End If


    End Sub

    Private Sub JustJump(ByVal file As String, ByVal location As System.Drawing.Point, ByVal JumpPos As JumpManager.JumpPosition, ByVal LoadIfRequired As Boolean)
        ' A file loaded here for the first time also gets InternalDefs run on it before the caret
        ' is placed.
        Dim doc As BaseLanguage = DocCollection.GetFileLoaded(file)
        If doc Is Nothing Then
            doc = DocCollection.LoadAFile(file, True)
            If doc IsNot Nothing Then
                doc.InternalDefs()
            End If
        End If

        If Not doc Is Nothing Then
            If doc.EditorOpen Then
                ' An editor that is already open is only brought forward again when the active
                ' code control shows some other document.
                If StartUp.Padre.GetCodeControl IsNot Nothing AndAlso Not StartUp.Padre.GetCodeControl.Document Is doc Then
                    doc.EditorControl.Open()
                End If
            Else
                doc.EditorOpen = True
            End If

            Select Case JumpPos
                Case JumpManager.JumpPosition.Centered
                    ' Centered moves the caret to the line count first and then asks the editor to
                    ' make the target visible with centering before placing the caret there.
                    doc.EditorControl.Codigo2.Position = New Point(location.X, doc.EditorControl.Codigo2.Source.Lines.Count)
                    doc.EditorControl.Codigo2.MakeVisible(New Point(location.X, location.Y), True)
                    doc.EditorControl.Codigo2.Position = New Point(location.X, location.Y)
                Case JumpManager.JumpPosition.Top
                    ' Top also moves the caret to the end first, so the caret reaches the target
                    ' line from below rather than from above.
                    doc.EditorControl.Codigo2.Position = New Point(location.X, doc.EditorControl.Codigo2.Source.Lines.Count)
                    doc.EditorControl.Codigo2.Position = New Point(location.X, location.Y)
                Case JumpManager.JumpPosition.Default

                    doc.EditorControl.Codigo2.Position = New Point(location.X, location.Y)

            End Select

            doc.UpdateLangToolCombos()

        End If


    End Sub
    Public Function GetCurrentLocation() As JumpLocation
        Dim ce As EditorControl = StartUp.Padre.GetCodeControl()
        ' Returns Nothing when no code editor is active; callers treat that as an unknown
        ' location.
        If StartUp.Padre.GetCodeControl Is Nothing Then Return Nothing
        Return New JumpLocation(ce.Document.FileName, ce.Codigo2.Position)
    End Function
    Public Sub AppendJump(ByVal location As JumpLocation)
        ' Appending makes the new entry the last one, so forward navigation is no longer possible
        ' and back is always enabled afterwards.
        EraseForward()
        Jumps.Add(location)
        JumpIndex = Jumps.Count - 1
        RaiseEvent CanNavigateForward(False)
        If JumpIndex >= 0 Then
            RaiseEvent CanNavigateBack(True)
        End If

        CheckLimits()

    End Sub
    Public Sub CheckLimits()
        ' Entries are dropped in blocks of 100 and the index is shifted to match; for example,
        ' 4097 entries with index 4096 become 3997 entries with index 3996.
        If (Jumps.Count > JumpLimit) And (JumpIndex > 100) Then
            Jumps.RemoveRange(0, 100)
            JumpIndex -= 100
        End If
    End Sub
    Public Sub BulkDebug(ByVal hd As historydebug)
        hd.ListBox1.Items.Clear()
        Dim i As Integer = 0
        For Each jl As JumpLocation In Jumps
            If i = JumpIndex Then
                hd.ListBox1.Items.Add("-->" & i & " " & jl.Location.ToString & "," & jl.File)
            Else

                hd.ListBox1.Items.Add("   " & i & " " & jl.Location.ToString & "," & jl.File)

            End If

            i += 1
        Next

    End Sub
    Public Sub FileRenamed(ByVal OldName As String, ByVal NewName As String)
        ' Entries are updated in place, so history keeps pointing at the renamed file.
        For Each jl As JumpLocation In Jumps
            If jl.File = OldName Then
                jl.File = NewName

            End If
        Next
    End Sub

    Public Function Peek() As JumpLocation
        If Jumps.Count = 0 Then Return Nothing
        If JumpIndex = -1 Then
            Return Nothing
        ElseIf JumpIndex >= Jumps.Count Then
            Return Nothing
        Else
            Return Jumps(JumpIndex)
        End If

    End Function
    Public Sub NavigateBack()
        CheckBreak()
        Dim current As JumpLocation = GetCurrentLocation()
        Dim last As JumpLocation = Peek()
        Dim encontrado As Boolean = False

        ' Entries equal to the caret (same file and same point) are skipped. For example, with
        ' history [A,B] at index 1 and the caret at a new spot C, CheckBreak first gives [A,B,C]
        ' at index 2; this loop then steps back to B and jumps there.
        While (JumpIndex > 0) AndAlso (last IsNot Nothing) AndAlso (current IsNot Nothing) AndAlso ((last.File = current.File) And (last.Location = current.Location))
            JumpIndex -= 1
            last = Peek()
            encontrado = True
        End While

        ' When the current entry is not where the caret is, a single step back is enough.
        If Not encontrado And (JumpIndex > 0) Then
            JumpIndex -= 1
            last = Peek()
        End If

        If last IsNot Nothing Then
            JustJump(last.File, last.Location, JumpManager.JumpPosition.Default, True)
        End If


        If JumpIndex <= 0 Then
            RaiseEvent CanNavigateBack(False)
        End If


        If JumpIndex < Jumps.Count - 1 Then
            RaiseEvent CanNavigateForward(True)
        End If

    End Sub
    Public Sub NavigateForward()
        CheckBreak()
        Dim current As JumpLocation = GetCurrentLocation()
        Dim last As JumpLocation = Peek()
        ' The maximum is taken after CheckBreak, because CheckBreak may have inserted an entry.
        Dim max As Int32 = Jumps.Count - 1
        Dim encontrado As Boolean = False
        While (JumpIndex < max) AndAlso (last IsNot Nothing) AndAlso (current IsNot Nothing) AndAlso ((last.File = current.File) And (last.Location = current.Location))
            JumpIndex += 1
            last = Peek()

            encontrado = True
        End While


        If Not encontrado And (JumpIndex < max) Then
            JumpIndex += 1
            last = Peek()
        End If

        If last IsNot Nothing Then
            JustJump(last.File, last.Location, JumpManager.JumpPosition.Default, True)
        End If

        If JumpIndex = max Then
            RaiseEvent CanNavigateForward(False)
        End If

        If JumpIndex > 0 Then
            RaiseEvent CanNavigateBack(True)
        End If

    End Sub

    Public Sub CheckBreak()
        Dim current As JumpLocation = GetCurrentLocation()
        Dim last As JumpLocation = Peek()
        If (last IsNot Nothing) AndAlso (current IsNot Nothing) Then
            ' The caret is recorded only when it differs from both the current entry and the one
            ' right after it, which avoids a duplicate next to either neighbour.
            If (current.File <> last.File) Or (current.Location <> last.Location) Then
                If JumpIndex < (Jumps.Count - 1) Then
                    Dim aelante As JumpLocation = Jumps(JumpIndex + 1)
                    If (aelante IsNot Nothing) Then
                        If (aelante.File <> current.File) Or (aelante.Location <> current.Location) Then
                            InsertCurrentLocation()

                        End If
                    End If
                Else
                    InsertCurrentLocation()
                End If


            End If
        End If

    End Sub

    Public Sub InsertCurrentLocation()
        Dim current As JumpLocation = GetCurrentLocation()
        ' Unlike AppendJump, this inserts after the index and keeps the forward entries.
        Jumps.Insert(JumpIndex + 1, current)
        JumpIndex += 1
    End Sub

    Public Sub EraseForward()
        If JumpIndex = -1 Then
            Jumps.Clear()
        Else
            ' Removes everything after the index; for example, with 5 entries and index 2, entries
            ' 3 and 4 go.
            Jumps.RemoveRange(JumpIndex + 1, Jumps.Count - JumpIndex - 1)
        End If
    End Sub

    ''' <summary>
    ''' Raises no CanNavigate events, so listeners keep their last state.
    ''' </summary>
    Public Sub Clear()
        Jumps.Clear()
        JumpIndex = -1
    End Sub

End Class
