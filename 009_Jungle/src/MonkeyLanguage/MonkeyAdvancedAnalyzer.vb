' Runs a background static analysis of one source document and reports warnings and errors when
' they change. StartAnalitics takes a snapshot of the parsed keyword tree, text and path, then
' queues AnalyzeCode on the thread pool. AnalyzeCode runs three checks in parallel: shadowing and
' duplicate locals, class inheritance clashes, and unused locals. All three append to one shared
' concurrent bag through AddError. The merged, sorted list is compared with the previous run, and
' NewErrorsFromAnalitics is raised on the main form's thread only when the list differs. The
' Analizing flag keeps a second run from starting while one is still in progress.
Imports QWhale.Syntax
Imports System.Threading
Imports System.Text
Imports Preferences
Imports JungleCore
Namespace MonkeyLanguage
	Public Class MonkeyAdvancedAnalyzer
		''' <summary>
		''' Set True by StartAnalitics and reset by AnalyzeCode when a run finishes; while it is
		''' True, new requests are dropped rather than queued.
		''' </summary>
		Public Analizing As Boolean

		''' <summary>
		''' Shared by the three parallel checks, which add through AddError, so it has to be a
		''' concurrent collection; it is replaced with an empty bag after every run.
		''' </summary>
		Private RunningErrors As New Concurrent.ConcurrentBag(Of FoundError)
		''' <summary>
		''' Sorted result of the last run that differed from its predecessor; the next run is
		''' compared against it item by item.
		''' </summary>
		Public LatestErrors As New List(Of FoundError)
		Public Event NewErrorsFromAnalitics(sender As MonkeyAdvancedAnalyzer, snap As Snapshot)

		''' <summary>
		''' Fixed copy of the document state, so analysis works on stable data while the editor
		''' keeps changing the live tree.
		''' </summary>
		Public Class Snapshot
			Public docKeyword As KeyWord
			Public docText As String
			Public docPath As String
		End Class
		''' <summary>
		''' Request is ignored while a run is active or when the UseAnalyzer preference is off; the
		''' keyword tree is semi-cloned before the work is handed to a pool thread.
		''' </summary>
		Public Sub StartAnalitics(filename As String, kw As KeyWord, txt As String)
			If Analizing Then Exit Sub
			If Not CBool(Prefs.Page("MonkeyAnalyzer").Value("UseAnalyzer", True)) Then Exit Sub
			Analizing = True
			Dim snap As New Snapshot With {.docKeyword = kw.SemiCloneNewList, .docPath = filename, .docText = txt}
			ThreadPool.QueueUserWorkItem(AddressOf AnalyzeCode, snap)
		End Sub

		Public Class FoundError
			Implements IComparable(Of FoundError)
			Public document As String
			Public line As Int32
			Public text As String
			Public isWarning As Boolean = True

			Public Function CompareTo(other As FoundError) As Integer Implements IComparable(Of FoundError).CompareTo
				If isWarning <> other.isWarning Then
					If isWarning Then Return -1
					Return 1
				End If
				Dim dif = String.Compare(other.document, Me.document)
				If dif <> 0 Then Return dif

				If line < other.line Then
					Return -1
				ElseIf line > other.line Then
					Return 1
				End If

				Return String.Compare(text, other.text)
			End Function
		End Class
		''' <summary>
		''' Pool-thread entry point; blocks until the IDE has finished loading and no solution is
		''' loading before any check runs.
		''' </summary>
		Private Sub AnalyzeCode(objSnap As Object)
			Do Until StartUp.Padre.FinishedLoadingJungleIde
				Thread.Sleep(100)
			Loop

			Do While StartUp.Padre.DCSolutionExplorer.Solution.LoadingSolution
				'Being a solution, this can take centuries (of seconds)
				'So lets exit if we finally complete or we get aborted
				Thread.Sleep(100)
			Loop

			Dim snap As Snapshot = TryCast(objSnap, Snapshot)
			If snap Is Nothing Then Exit Sub

			' The three checks run concurrently on the same snapshot and only add to
			' RunningErrors, so their completion order does not affect the sorted result.
			Dim fScop As New Task(Sub() CheckLocalShadowing(snap, snap.docKeyword))
			fScop.Start()

			Dim fClss As New Task(Sub() CheckClassesIssues(snap, snap.docKeyword))
			fClss.Start()

			Dim fLocal As New Task(Sub() ProcessLocalsUsage(LineTokenizing(snap.docText), snap))
			fLocal.Start()


			Try
				' If any task throws, the partial results are discarded and no event is raised.
				Task.WaitAll(fScop, fClss, fLocal)
			Catch
				RunningErrors = New Concurrent.ConcurrentBag(Of FoundError)
				Analizing = False
				Exit Sub
			End Try

			' Parser errors stored on the keyword tree are merged into the same bag, so they take
			' part in sorting and in change detection.
			For Each known As FoundError In snap.docKeyword.KnownParsingErrors
				AddError(known.text, snap, known.line, known.isWarning)
			Next

			Dim nL As New List(Of FoundError)
			For Each fE As FoundError In RunningErrors
				nL.Add(fE)
			Next
			' Bag enumeration order is not fixed, so sorting is needed before comparing element by
			' element with LatestErrors.
			nL.Sort()

			Dim differs As Boolean = False

			'Lets see what hapends if we just compare to the previous check result
			If nL.Count <> LatestErrors.Count Then
				differs = True
			Else
				Dim i As Int32 = 0
				For Each nF In nL
					Dim [oF] As FoundError = LatestErrors(i)
					i += 1
					' Two lists count as equal only if every position matches on text, line,
					' severity and document.
					If nF.text <> [oF].text OrElse nF.line <> [oF].line OrElse [oF].isWarning <> nF.isWarning OrElse nF.document <> [oF].document Then
						differs = True
						Exit For
					End If
				Next
			End If

			If differs Then
				LatestErrors = nL
				RunningErrors = New Concurrent.ConcurrentBag(Of FoundError)
				Analizing = False

				'Lets return the errors snapshot. But just change events if required
				Try
					' Raised through Invoke so handlers run on the main form's thread; the
					' snapshot goes along so handlers know which document the errors belong to.
					StartUp.Padre.Invoke(Sub() RaiseEvent NewErrorsFromAnalitics(Me, snap))
				Catch
					'Padre is missing.
				End Try
			Else
				'These results does not require a change of state
				RunningErrors = New Concurrent.ConcurrentBag(Of FoundError)
				Analizing = False
			End If
		End Sub
		''' <summary>
		''' One statement of source, either a physical line or a semicolon-separated part of one,
		''' with its zero-based line number.
		''' </summary>
		Public Class LineToken
			Public text As String
			Public LineNum As Int32
		End Class

		''' <summary>
		''' Gated by the UnusedLocals preference; any exception is only logged and the run
		''' continues.
		''' </summary>
		Public Sub ProcessLocalsUsage(text As LinkedList(Of LineToken), snap As Snapshot)
			Try
				If Prefs.Page("MonkeyAnalyzer").Value("UnusedLocals", True) = False Then Exit Sub

				' Array bounds make one more slot than there are tokens, so the last element stays
				' Nothing; ProcessLocals stops when it reaches it.
				Dim ar(text.Count) As LineToken
				text.CopyTo(ar, 0)

				Dim locals As New LocalsStack
				Dim stackIndex As Integer = 0
				ProcessLocals(ar, snap.docKeyword, snap, locals, stackIndex)
			Catch ex As Exception
				StartUp.DebugLog("Error checking Locals ussage")
				If Debugger.IsAttached Then Debugger.Break()
			End Try
		End Sub

		''' <summary>
		''' Walks the token array and the keyword tree together. index is ByRef and shared across
		''' recursion, so a nested scope consumes its own lines and the caller resumes after them.
		''' </summary>
		Private Sub ProcessLocals(text() As LineToken, node As KeyWord, snap As Snapshot, stack As LocalsStack, ByRef index As Integer)
			Select Case node.Kind
				Case eKeywordType.Class, eKeywordType.Function, eKeywordType.Method, eKeywordType.Framework, eKeywordType.LocalScope, eKeywordType.Interface, eKeywordType.Module
					'Only evaluate scopes that can hold closures
					If index >= text.Length Then Exit Select

					Dim endL As Int32 = node.DefinitionLine
					' Scanning stops on the line before the scope's closing line.
					Dim closeL As Int32 = node.ClosureLine - 1

					If text Is Nothing OrElse text.Length = 0 Then Exit Select
					Dim line As LineToken = text(index)
					If line Is Nothing Then Exit Select
					Dim nextChild As KeyWord = Nothing
					Dim nChPos As Integer = -1
					' Moves nextChild to the next child keyword in order, or to Nothing when the
					' children are exhausted.
					Dim IncIndex = Sub()
									   If node.Children Is Nothing Then
										   nextChild = Nothing
										   Exit Sub
									   End If
									   nChPos += 1
									   If nChPos < node.Children.Count Then
										   nextChild = node.Children(nChPos)
									   Else
										   nextChild = Nothing
									   End If
								   End Sub
					IncIndex()
					Dim setNew As Integer = 0
					' Advances the index and refreshes line only while in range; the loop
					' condition on index ends the scan past the end.
					Dim passTill = Function(i As Integer)
									   i += 1
									   If i < text.Length Then
										   line = text(i)
									   End If
									   Return i
								   End Function


					'Lets make the list of locals in this block right now
					Dim listThisBlock As New LocalsList
					If node.Children IsNot Nothing Then
						For Each kid As KeyWord In node.Children
							If kid Is Nothing Then Continue For
							If kid.Kind = eKeywordType.Local Or kid.Kind = eKeywordType.Parameter Then
								Dim lc As New LocalVar(kid)
								listThisBlock.Add(lc)
							End If
						Next
					End If
					' Pushing onto the stack marks same-named outer variables as shadowed for as
					' long as this scope is active.
					stack.Add(listThisBlock)


					'Ok, once we made the list, lets check the code 
					While line IsNot Nothing AndAlso line.LineNum < closeL AndAlso index < text.Length
						If line Is Nothing Then
							index = passTill(index)
							Continue While
						End If

						'Check for possible nested scopes
						While nextChild IsNot Nothing AndAlso line.LineNum + 1 >= nextChild.DefinitionLine
							'keyword is nested. recurse!
							If nextChild.DefinitionLine >= 0 Then
								ProcessLocals(text, nextChild, snap, stack, index)
							End If
							IncIndex()
							If index < text.Length Then line = text(index) Else line = Nothing
						End While

						'check for conditional compilation
						If line IsNot Nothing Then
							If line.text.StartsWith("#REM", StringComparison.OrdinalIgnoreCase) _
							 Or line.text.StartsWith("#IF ", StringComparison.OrdinalIgnoreCase) _
							 Or line.text.StartsWith("#IF" & vbTab, StringComparison.OrdinalIgnoreCase) _
							 Or line.text.StartsWith("#IF(", StringComparison.OrdinalIgnoreCase) Then
								' Counts nesting depth of #Rem and #If blocks; identifiers in
								' lines while the depth is above zero are not counted as uses.
								setNew += 1
							ElseIf setNew > 0 AndAlso line.text.StartsWith("#END", StringComparison.OrdinalIgnoreCase) Then
								setNew -= 1
							End If
						End If

						If line IsNot Nothing AndAlso setNew = 0 Then
							'Handle regular code, just check for references to locals.
							Dim locs() As String = TokenizeLocals(line.text)
							If locs.Length > 0 Then
								For Each lc In locs
									stack.IncreaseUsage(lc)
								Next
							End If
						End If

						'PassTill next line is called.
						'Code always continue at the next line after this point. 
						index = passTill(index)
					End While

					Dim thisblockLocals As LocalsList = stack.Remove
					For Each lc As LocalVar In thisblockLocals
						' used starts at the parser's knownUses and gains one per token match,
						' including the match on the declaration line itself. A total of exactly 1
						' therefore means no use beyond that line. Parameters and declarations
						' beginning with "for" followed by a space or tab are excluded.
						If lc.used = 1 AndAlso lc.kw.Kind = eKeywordType.Local AndAlso Not UltraStrings.Begins(lc.kw.Declaration, "for ") AndAlso Not UltraStrings.Begins(lc.kw.Declaration, "for" & vbTab) AndAlso Prefs.Page("MonkeyAnalyzer").Value("UnusedLocals", True) Then
							AddError("Variable """ & lc.kw.Shortname & """ has been declared but never used", snap, lc.kw.DefinitionLine, True)
						End If
					Next
				Case eKeywordType.Field, eKeywordType.Global, eKeywordType.Local, eKeywordType.Const, eKeywordType.Parameter, eKeywordType.ResWord
					'Nothing for you :D
			End Select
		End Sub
		''' <summary>
		''' Extracts identifiers that are not preceded by a dot, skipping string contents and
		''' everything after an apostrophe comment. Example: "a.b + c" yields a and c; b is dropped
		''' because the dot before it set lcd.
		''' </summary>
		Private Function TokenizeLocals(ByVal text As String) As String()
			Dim otp As New List(Of String)

			Dim instring As Boolean = False
			' lc is the start of the current identifier (-1 when none), lcc its length, and lcd
			' marks that a dot ended the previous identifier, so the next one is a member access.
			Dim lc As Integer = -1, lcc As Integer = 0, lcd As Boolean = False

			Dim finiLn = Sub()
							 If lc > -1 And Not lcd Then
								 otp.Add(text.Substring(lc, lcc))
							 End If
							 lcd = False
							 lcc = 0
							 lc = -1
						 End Sub

			For o As Integer = 0 To text.Length - 1
				Dim l As Char = text(o)
				If l = ControlChars.Quote Then
					instring = Not instring
				End If
				If instring Then
					finiLn()
					Continue For
				End If
				Select Case l
					Case "a"c To "z"c, "A"c To "Z"c, "_"c
						If lc = -1 Then lc = o
						lcc += 1
					Case "0"c To "9"c
						' Digits extend an identifier that has already started but never begin
						' one, so "2x" yields only x.
						If lc <> -1 Then lcc += 1
					Case "."c
						If Not lcd Then
							finiLn()
							lcd = True
						End If
					Case "'"c
						Exit For
					Case Else
						finiLn()
				End Select
			Next
			If lc > -1 And Not lcd Then
				otp.Add(text.Substring(lc, lcc))
			End If
			Return otp.ToArray
		End Function
		''' <summary>
		''' Only adds to the concurrent bag, so it can be called from all three parallel checks at
		''' once.
		''' </summary>
		Private Sub AddError(errText As String, snap As Snapshot, line As Int32, Optional isWarning As Boolean = True)
			Dim f As New FoundError With {.document = snap.docPath, .isWarning = isWarning, .line = line, .text = errText}
			RunningErrors.Add(f)
		End Sub
		''' <summary>
		''' Only the direct children of the root are inspected. Classes and interfaces without a
		''' base list are skipped entirely, including the naming check.
		''' </summary>
		Private Sub CheckClassesIssues(snap As Snapshot, node As KeyWord)
			Try
				Dim mcName As String = IO.Path.GetFileNameWithoutExtension(snap.docPath)

				If node Is Nothing OrElse node.Children Is Nothing OrElse node.Children.Count = 0 Then Exit Sub
				For Each kid As KeyWord In node.Children
					If (kid.Kind = eKeywordType.Class Or kid.Kind = eKeywordType.Interface) AndAlso kid.InheritsFrom IsNot Nothing AndAlso kid.InheritsFrom.Count > 0 Then
						Dim ih = kid.InheritsFrom(0)
						If Not ih.Shortname.Equals("object", StringComparison.OrdinalIgnoreCase) Then
							CheckAClass(snap, kid)
						End If
						If kid.Shortname = mcName Then
							' Reported as an error rather than a warning when the class name
							' exactly matches the file name without its extension.
							AddError("Naming clash: Class " & kid.Shortname & " and source code document have the same name. " & vbCr & "Usualy classes start Uppercase and document start lowercase to prevent name clashing.", snap, kid.DefinitionLine, False)
						End If
					End If
				Next
			Catch ex As Exception
				StartUp.DebugLog("Error checking classes issues")
				If Debugger.IsAttached Then Debugger.Break()
			End Try
		End Sub

		Private Sub CheckAClass(snap As Snapshot, sClass As KeyWord)

			For Each inh As KeyWord In sClass.InheritsFrom
				Dim scd As KeyWord = Nothing
				' Stops this worker thread once the main form is gone, since the lookups below
				' depend on it.
				If StartUp.Padre.IsDisposed Then Thread.CurrentThread.Abort()
				scd = Intellisenser.DetermineExtensionProvider(snap.docKeyword, sClass, inh.Shortname)
				If scd IsNot Nothing Then
					Dim dc As KeyWord = Nothing
					Dim trying As Integer = 0
					' GetDocument is tried up to 10 times, 10 ms apart; setting trying to 15 on
					' success leaves the loop.
					While trying < 10
						Try
							dc = Intellisenser.GetDocument(scd)
							trying = 15
						Catch
							trying += 1
							Thread.Sleep(10)
						End Try
					End While
					If dc IsNot Nothing Then
						Dim toinh As KeyWord = Nothing
						Try
							If StartUp.Padre.IsDisposed = False Then
								' The data provider is filled on the main form's thread. Any
								' exception leaves toinh as Nothing, and the base class is then
								' skipped.
								StartUp.Padre.Invoke(Sub() toinh = Intellisenser.FullFillDataProvider(scd, dc))
							End If
						Catch
						End Try

						If toinh IsNot Nothing AndAlso toinh.Children IsNot Nothing AndAlso toinh.Children.Count <> 0 Then
							' The filled base is semi-cloned before comparison, so the checks work
							' on their own copy.
							toinh = toinh.SemiCloneNewList
							CheckAClassExtension(snap, sClass, toinh)
						End If
					End If
				End If
			Next
		End Sub

		Private Sub CheckAClassExtension(snap As Snapshot, sclass As KeyWord, extendedClass As KeyWord)

			' An exact name match with any base member is a hiding warning; Continue For then
			' skips the case-insensitive test for that base member. Otherwise, a case-only match
			' between two public members is reported as too similar.
			Dim correctHiding = Sub(ident As KeyWord)
									For Each upc As KeyWord In extendedClass.Children
										If upc.Shortname = ident.Shortname Then
											If Prefs.Page("MonkeyAnalyzer").Value("VariableShadowing", True) Then
												AddError(ElemKind(ident) & " """ & ident.Shortname & """ hides an inherited " & ElemKind(upc), snap, ident.DefinitionLine, True)
											End If
											Continue For
										End If
										If upc.Shortname.Equals(ident.Shortname, StringComparison.InvariantCultureIgnoreCase) Then
											If ident.Public AndAlso upc.Public AndAlso Prefs.Page("MonkeyAnalyzer").Value("EqualNames", True) Then
												AddError("Public " & ElemKind(ident) & " """ & ident.Shortname & """ is too similar to inherited public " & ElemKind(upc) & " named """ & upc.Shortname & """.", snap, ident.DefinitionLine, True)
											End If
										End If
									Next
								End Sub

			' A method matching a base method's name except for case cannot override it and gets a
			' warning. Example: update beside base Update. An exact match with a public non-method
			' base member is reported as an error.
			Dim correctOverride = Sub(ident As KeyWord)
									  For Each upc As KeyWord In extendedClass.Children
										  If upc.Kind = eKeywordType.Method Then
											  If ident.Shortname <> upc.Shortname Then
												  If ident.Shortname.Equals(upc.Shortname, StringComparison.OrdinalIgnoreCase) Then
													  If Prefs.Page("MonkeyAnalyzer").Value("WrongOverriding", True) Then
														  AddError(ElemKind(ident) & " """ & ident.Shortname & """ is not overriding """ & upc.Shortname & """", snap, ident.DefinitionLine, True)
													  End If
												  End If
											  End If
										  Else
											  If upc.Public AndAlso ident.Public Then
												  If ident.Shortname <> upc.Shortname Then
													  If ident.Shortname.Equals(upc.Shortname, StringComparison.OrdinalIgnoreCase) Then
														  If Prefs.Page("MonkeyAnalyzer").Value("EqualNames", True) Then
															  AddError(ElemKind(ident) & " """ & ident.Shortname & """ is too similar to inherited public " & ElemKind(upc) & " with the name """ & upc.Shortname & """", snap, ident.DefinitionLine, True)
														  End If
													  End If
												  ElseIf upc.Shortname = ident.Shortname Then
													  If Prefs.Page("MonkeyAnalyzer").Value("VariableShadowing", True) Then
														  AddError(ElemKind(ident) & " """ & ident.Shortname & """ shadows inherited " & ElemKind(upc) & ".", snap, ident.DefinitionLine, False)
													  End If
												  End If
											  End If
										  End If
									  Next
								  End Sub

			For Each elem As KeyWord In sclass.Children
				' self, Super and New are always present by convention and would clash with every
				' base, so they are skipped.
				If elem.Shortname.Equals("self", StringComparison.OrdinalIgnoreCase) OrElse elem.Shortname.Equals("Super", StringComparison.OrdinalIgnoreCase) OrElse elem.Shortname.Equals("New", StringComparison.OrdinalIgnoreCase) Then Continue For
				Select Case elem.Kind
					Case eKeywordType.Field, eKeywordType.Function, eKeywordType.Class, eKeywordType.Const
						correctHiding(elem)
					Case eKeywordType.Method
						correctOverride(elem)
					Case Else
				End Select
			Next
		End Sub

		''' <summary>
		''' Turns a keyword kind into the readable label used in messages; Nothing gives "Void" and
		''' unlisted kinds give "Unknown".
		''' </summary>
		Public Function ElemKind(kw As KeyWord) As String
			If kw Is Nothing Then Return "Void"
			Select Case kw.Kind
				Case eKeywordType.Class : Return "Class"
				Case eKeywordType.Const : Return "Const"
				Case eKeywordType.Field : Return "Field"
				Case eKeywordType.Framework : Return "Framework"
				Case eKeywordType.Function : Return "Function"
				Case eKeywordType.Global : Return "Global variable"
				Case eKeywordType.Interface : Return "Interface"
				Case eKeywordType.Local : Return "Local variable"
				Case eKeywordType.LocalScope : Return "Local code block"
				Case eKeywordType.Method : Return "Method"
				Case eKeywordType.Module : Return "Module"
				Case eKeywordType.Parameter : Return "Parameter"
				Case eKeywordType.ResWord : Return "Reserved word"
			End Select
			Return "Unknown"
		End Function
		''' <summary>
		''' Checks one scope's locals and parameters for duplicates, then compares every descendant
		''' of each child scope against them and recurses. In this way each nested name is checked
		''' against every enclosing level.
		''' </summary>
		Private Sub CheckLocalShadowing(snap As Snapshot, kw As KeyWord)
			Try
				If kw Is Nothing Then Exit Sub
				If kw.Children Is Nothing Then Exit Sub
				Dim langC As New Dictionary(Of String, KeyWord)
				Dim nocaC As New Dictionary(Of String, KeyWord)


				For Each K As KeyWord In kw.Children
					If K.Kind = eKeywordType.Local OrElse K.Kind = eKeywordType.Parameter Then
						If Not langC.ContainsKey(K.Shortname) Then
							langC.Add(K.Shortname, K)
						Else
							' Each later duplicate reports both its own line and the first
							' definition's line, so with three copies the first line is reported
							' twice.
							AddError("Duplicated definition " & ControlChars.Quote & K.Shortname & ControlChars.Quote, snap, K.DefinitionLine, False)
							Dim bK As New KeyWord
							langC.TryGetValue(K.Shortname, bK)
							AddError("Duplicated definition " & ControlChars.Quote & K.Shortname & ControlChars.Quote, snap, bK.DefinitionLine, False)
						End If
						' Only the first spelling of a lowercase-equal name is kept for the
						' case-insensitive comparison.
						Dim ukn As String = K.Shortname.ToLowerInvariant
						If Not nocaC.ContainsKey(ukn) Then
							nocaC.Add(ukn, K)
						End If
					End If
				Next

				For Each K As KeyWord In kw.Children
					If K.Children Is Nothing OrElse K.Children.Count = 0 Then Continue For
					CompareShadowing(snap, K, langC, nocaC)
					CheckLocalShadowing(snap, K)
				Next
			Catch ex As Exception
				StartUp.DebugLog("Error checking local shadowing")
				If Debugger.IsAttached Then Debugger.Break()
			End Try
		End Sub

		''' <summary>
		''' Descends through all nested children with the same dictionaries. An exact match is
		''' reported as hiding; otherwise a match after lowercasing is reported as easily confused.
		''' </summary>
		Private Sub CompareShadowing(snap As Snapshot, node As KeyWord, locals As Dictionary(Of String, KeyWord), lcaselocals As Dictionary(Of String, KeyWord))
			For Each kn As KeyWord In node.Children
				If locals.ContainsKey(kn.Shortname) Then
					Dim Lc As New KeyWord
					locals.TryGetValue(kn.Shortname, Lc)
					If Prefs.Page("MonkeyAnalyzer").Value("VariableShadowing", True) Then
						AddError(ElemKind(kn) & " " & ControlChars.Quote & kn.Shortname & ControlChars.Quote & " hides a " & ElemKind(Lc) & " in an enclosing block", snap, kn.DefinitionLine, True)
					End If
				Else
					Dim ukn As String = kn.Shortname.ToLowerInvariant
					If lcaselocals.ContainsKey(ukn) Then
						Dim Lc As New KeyWord
						lcaselocals.TryGetValue(ukn, Lc)
						If Prefs.Page("MonkeyAnalyzer").Value("EqualNames", True) Then
							AddError(ElemKind(kn) & " " & ControlChars.Quote & kn.Shortname & ControlChars.Quote & " could be easily confused with a " & ElemKind(Lc) & " name " & ControlChars.Quote & Lc.Shortname & ControlChars.Quote & " in an enclosing block", snap, kn.DefinitionLine, True)
						End If
					End If
				End If
				If kn.Children IsNot Nothing AndAlso kn.Children.Count > 0 Then CompareShadowing(snap, kn, locals, lcaselocals)
			Next
		End Sub
		''' <summary>
		''' Splits text into statements at line breaks and at semicolons outside double quotes,
		''' trimming each one; empty lines produce no token.
		''' </summary>
		Private Function LineTokenizing(txt As String) As LinkedList(Of LineToken)
			Dim otp As New LinkedList(Of LineToken)
			Dim tmp As New StringBuilder()
			Dim i As Int32 = 0
			Dim streamed As Boolean = False
			Dim ln As Integer = 0
			Dim ln8 As Char = vbNullChar
			Dim BufLine = Sub()
							  Dim ot As New LineToken With {.LineNum = ln, .text = UltraStrings.MTrim(tmp.ToString)}
							  otp.AddLast(ot)
							  tmp.Clear()
						  End Sub
			While i < txt.Length
				Dim l As Char = txt(i)
				Dim addit As Boolean = True
				Select Case l
					Case ControlChars.Lf, ControlChars.Cr
						If tmp.Length > 0 Then BufLine()
						addit = False
						If ln8 = vbNullChar Then ln8 = l
						If ln8 = l Then ln += 1
					Case ControlChars.Quote
						streamed = Not streamed
					Case ";"c
						If streamed = False Then
							addit = False
							BufLine()
						End If
				End Select
				If addit Then
					tmp.Append(l)
				End If
				i += 1
			End While
			If tmp.Length > 0 Then 'finish it
				BufLine()
			End If
			Return otp
		End Function
		Public Class LocalVar
			''' <summary>
			''' shadowed counts active inner scopes that declare the same name; while it is above
			''' zero, references are credited to the inner variable instead.
			''' </summary>
			Public shadowed As Int32 = 0
			Public kw As KeyWord
			Public used As Int32 = 0
			Public Sub New(kw As KeyWord)
				If kw Is Nothing Then Throw New Exception("Tried to create a LocalVar without a Local parser keyword.")
				Me.kw = kw
				used = kw.knownUses
			End Sub

		End Class

		Public Class LocalsList
			Inherits List(Of LocalVar)
		End Class

		Public Class LocalsStack
			''' <summary>
			''' One LocalsList per open scope, innermost on top.
			''' </summary>
			Dim stack As New Stack(Of LocalsList)

			Public Sub Add(list As LocalsList)
				If list Is Nothing Then Throw New Exception("Can't add a null LocalsList")
				' Shadowing is updated before the push, so the new list does not mark itself.
				' Example: outer x and an inner block declaring x makes outer x.shadowed 1 until
				' Remove brings it back to 0.
				IncreaseShadowing(list, 1)
				stack.Push(list)
			End Sub

			Public Function Remove() As LocalsList
				Dim list = stack.Pop
				IncreaseShadowing(list, -1)
				Return list
			End Function

			''' <summary>
			''' Compares by exact name every variable already on the stack against each variable in
			''' list, adding amount to the stack variable for each match.
			''' </summary>
			Public Sub IncreaseShadowing(list As LocalsList, amount As Int32)
				For Each Item In stack
					For Each all In Item
						For Each nitem In list
							If nitem.kw.Shortname = all.kw.Shortname Then
								all.shadowed += amount
							End If
						Next
					Next
				Next
			End Sub

			''' <summary>
			''' Credits a reference to every unshadowed variable with that exact name at any level
			''' of the stack.
			''' </summary>
			Friend Sub IncreaseUsage(local As String)
				For Each Item In stack
					For Each all In Item
						If all.kw.Shortname = local AndAlso all.shadowed = 0 Then
							all.used += 1
						End If
					Next
				Next
			End Sub
		End Class
	End Class
End Namespace
