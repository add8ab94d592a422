' Scans Monkey-style source text one logical statement at a time and builds a tree of KeyWord
' entries under ParserData.KeywordResult: the module, classes, interfaces, functions, methods,
' fields, globals, consts, locals and block scopes. ParseDoc reads statements through nested
' lambdas that split physical lines at unquoted semicolons, strip comments while capturing
' summary, hidden and note markers, and join lines that end in an operator. It matches each
' statement by its first word and pushes or pops entries on the shared Stack. ProcessType,
' ParseProcedure, ParseVarList and ParseVariable fill in names, types, parameters, generics and
' base types on the entry at the top of that Stack, so they depend on the state ParseDoc has set
' up. Stack, currentParserData and the two visibility flags are Shared, so every call works on the
' same copies.
Imports System.Text
Imports JungleCore
Imports Jungle.Expressions
Imports Jungle.Expressions.SyntacticAnalysis
Imports Jungle.StartUp

Namespace MonkeyLanguage
	Friend Class MonkeyDocParser
		''' <summary>
		''' Open scopes, with the module root at the bottom. ParseDoc replaces it on each call, and
		''' ProcessType, ParseVarList and ParseProcedure read or change its top entry, so they only
		''' work during a ParseDoc run.
		''' </summary>
		Private Shared Stack As Generic.Stack(Of KeyWord)
		''' <summary>
		''' Set by ParseDoc so that AppenParsingError can reach the current result and file name
		''' without taking a parameter.
		''' </summary>
		Private Shared currentParserData As MonkeyParserData
		''' <summary>
		''' Visibility for members declared inside a type. A Public or Private line changes it
		''' whenever anything above the module root is on the Stack.
		''' </summary>
		Private Shared ClassPublic As Boolean = True
		''' <summary>
		''' Module-level visibility. It is changed by Public, Private or "Extern Private" while only
		''' the root is on the Stack, and imports, module functions and module variables read it.
		''' </summary>
		Private Shared PublicOn As Boolean = True

		''' <summary>
		'''Analyze a MonkeyDocument and extract KeyWords
		''' </summary>
		Public Shared Sub ParseDoc(ByVal ParserData As MonkeyParserData)
			' The caller's root entry is reused when one is given, so its other properties survive
			' a reparse; otherwise a fresh root is created.
			If ParserData.KeywordResult Is Nothing Then
				ParserData.KeywordResult = New KeyWord
			End If
			currentParserData = ParserData
			' The imports list is replaced on every call, so a reparse does not accumulate
			' entries. The first entry is the default import from the preferences, marked
			' non-public.
			ParserData.KeywordResult.Imports = New Generic.List(Of ImportDef)
			Dim Imp As New ImportDef

			Imp.Name = Preferences.Prefs.Page("Monkey").Value("DefaultImport", "")
			Imp.Public = False
			ParserData.KeywordResult.Imports.Add(Imp)
			ParserData.KeywordResult.Shortname = ParserData.ModuleName
			' With an empty or null ContextPath the join yields a leading dot, which is stripped:
			' ContextPath "" and ModuleName "app" give ".app", then "app".
			ParserData.KeywordResult.ModulePath = String.Join(".", ParserData.ContextPath, ParserData.ModuleName)
			If ParserData.KeywordResult.ModulePath.StartsWith(".") Then
				ParserData.KeywordResult.ModulePath = Mid(ParserData.KeywordResult.ModulePath, 2)
			End If
			' Saved so the module path can be put back as the last step of ParseDoc.
			Dim ModPath As String = ParserData.KeywordResult.ModulePath

			ParserData.KeywordResult.Kind = eKeywordType.Module
			' The module's type text is its full path plus its short name: ContextPath "mojo" and
			' ModuleName "app" give "mojo.app.app".
			ParserData.KeywordResult.UnlexedReturns = String.Join(".", ParserData.KeywordResult.ModulePath, ParserData.KeywordResult.Shortname)
			ParserData.KeywordResult.DefinitionFile = ParserData.FileOnDisk

			Dim Reader As New IO.StringReader(ParserData.Text)
			Dim LineNumber As Integer = 0

			' StringReader.Peek returns -1 once the text is used up.
			Dim HasMoreLines = Function() As Boolean
								   Return Not (Reader.Peek() = -1)
							   End Function

			' A Static local in a Shared method is a single buffer reused by every call, so it is
			' cleared before each use.
			Static sb As New StringBuilder(1024)
			sb.Clear()

			' When a physical line is split at a semicolon, this is set to -1 so the next read's
			' increment cancels out and both statements report the same LineNumber.
			Dim LineOffset As Integer = 0
			' Summary and IsHidden are captured by the lambdas below. Comment markers or a #rem
			' block set them, the next statement's entry consumes them, and they are reset at the
			' bottom of the main loop.
			Dim Summary As String = ""
			Dim IsHidden As Boolean = False

			' Returns the next non-empty logical statement: a raw read with the comment stripped,
			' trimmed, and tabs turned into spaces.
			Dim CodeLineReader = Function() As String
									 Dim CommentStripper = Function(ByVal CodeLine As String) As String
															   ' A 1-based position, as Mid and Left expect; 0
															   ' means no apostrophe outside quotes.
															   Dim commentPos As Integer = UltraStrings.InStrOutsideQuotes(CodeLine, "'")
															   If Not commentPos = 0 Then
																   Dim comment As String = Mid(CodeLine, commentPos)
																   ' The Mid offsets skip exactly the marker:
																   ' "'summary:" is 9 characters so text starts at 10,
																   ' "'hidden:" is 8 so 9, and "'note:" is 6 so 7.
																   If UltraStrings.Begins(comment, "'summary:") Then
																	   Summary = UltraStrings.MTrim(Mid(comment, 10))
																   ElseIf UltraStrings.Begins(comment, "'hidden:") Then
																	   Summary = UltraStrings.MTrim(Mid(comment, 9))
																	   IsHidden = True
																   ElseIf UltraStrings.Begins(comment, "'note:") Then
																	   ' Notes become separate KeyWords in DocumentNotes,
																	   ' stamped with the current file and line, and are
																	   ' not attached to any declaration.
																	   Dim newNote As New KeyWord
																	   newNote.Declaration = UltraStrings.MTrim(Mid(comment, 7))
																	   newNote.DefinitionFile = ParserData.FileOnDisk
																	   newNote.DefinitionLine = LineNumber
																	   ParserData.KeywordResult.DocumentNotes.AddLast(newNote)
																   End If
																   ' Only the code before the apostrophe is kept:
																   ' "Local a:Int 'count" becomes "Local a:Int ".
																   CodeLine = Left(CodeLine, commentPos - 1)
															   End If
															   Return CodeLine
														   End Function

									 ' Reads characters up to a line feed or up to a semicolon
									 ' outside quotes and comments. Carriage returns are dropped,
									 ' and an empty string comes back when the text is exhausted.
									 Dim RawLineReader = Function() As String
															 Dim QuotOpen As Boolean = False
															 Dim commentOpen As Boolean = False

															 sb.Clear()

															 If HasMoreLines() Then

																 Dim ending As Boolean = False
																 ' The counter moves on before any character is read.
																 ' LineOffset is added and then cleared, so a
																 ' split-off statement stays on its original line.
																 LineNumber += 1
																 LineNumber += LineOffset
																 LineOffset = 0

																 Do Until ending
																	 Dim c As Char = ChrW(Reader.Read())
																	 If c = ControlChars.Lf Then
																		 Return sb.ToString
																	 End If
																	 If c = ControlChars.Cr Then
																		 'ignore a cr
																	 ElseIf (c = ";"c) And (Not QuotOpen And Not commentOpen) Then
																		 LineOffset = -1
																		 Return sb.ToString
																	 Else
																		 sb.Append(c)
																	 End If
																	 ' The quote state flips after the character is
																	 ' stored, so it affects only the characters that
																	 ' follow it.
																	 If c = """"c Then
																		 QuotOpen = Not QuotOpen
																	 End If
																	 ' Once an apostrophe is seen outside quotes, the
																	 ' rest of the physical line counts as comment and
																	 ' its semicolons stay in the text.
																	 If Not QuotOpen And c = "'"c Then
																		 commentOpen = True
																	 End If
																	 If Not HasMoreLines() Then
																		 ending = True
																	 End If
																 Loop
															 Else
																 Return ""
															 End If
															 Return sb.ToString
														 End Function

									 Dim Sentence As String = UltraStrings.MTrim(CommentStripper(RawLineReader())).Replace(ControlChars.Tab, " "c)
									 ' Blank and comment-only statements are skipped. The result
									 ' can still be "" when the text runs out.
									 While (Sentence.Length = 0) And HasMoreLines()
										 Sentence = UltraStrings.MTrim(CommentStripper(RawLineReader())).Replace(ControlChars.Tab, " "c)
									 End While
									 Return Sentence
								 End Function

			Static SentenceToCheck As New StringBuilder(4096)
			SentenceToCheck.Clear()

			' Joins continuation lines. While the statement ends in something IsOperator accepts,
			' the next statement is appended after a space, and this repeats until the text ends.
			Dim NormalizeSentence = Sub(ByRef Sentence As String)
										If Sentence.Length > 0 Then
											Dim LastWord As String

											SentenceToCheck.Clear()
											SentenceToCheck.Append(Sentence)

											' The candidate last word starts as the final
											' character alone, so "a = b +" gives "+", which
											' counts as an operator.
											LastWord = SentenceToCheck(SentenceToCheck.Length - 1)
											' A trailing "r" may end "or". The last three
											' characters are taken and trimmed, " Or" becomes
											' "Or", and a leading bracket is dropped, so ")or"
											' becomes "or". On a statement of three characters or
											' fewer, the candidate stays the single "r".
											If LastWord = "r"c Or LastWord = "R"c Then
												If SentenceToCheck.Length > 3 Then
													LastWord = UltraStrings.MTrim(Right(SentenceToCheck.ToString, 3))
												End If
												If LastWord.Length = 3 Then
													Select Case LastWord(0)
														Case "("c, "["c, "]"c, ")"c : LastWord = Mid(LastWord, 2)
													End Select
												End If
											ElseIf LastWord = "d"c Or LastWord = "D"c Then
												If SentenceToCheck.Length > 4 Then
													LastWord = UltraStrings.MTrim(Right(SentenceToCheck.ToString, 4))
												End If
												If LastWord.Length = 4 Then
													Select Case LastWord(0)
														Case "("c, "["c, "]"c, ")"c : LastWord = Mid(LastWord, 2)
													End Select
												End If
											End If
											' After each join the last word is worked out again
											' from the new ending, so a chain of lines that each
											' end in an operator is folded into one statement.
											While IsOperator(LastWord) And HasMoreLines()
												SentenceToCheck.Append(" ")
												SentenceToCheck.Append(CodeLineReader())
												LastWord = SentenceToCheck(SentenceToCheck.Length - 1)
												If LastWord = "r"c Or LastWord = "R"c Then
													If SentenceToCheck.Length > 3 Then
														LastWord = UltraStrings.MTrim(Right(SentenceToCheck.ToString, 3))
													End If
													If LastWord.Length = 3 Then
														Select Case LastWord(1)
															Case "("c, "["c, "]"c, ")"c : LastWord = Mid(LastWord, 2)
														End Select
													End If
												ElseIf LastWord = "d"c Or LastWord = "D"c Then
													If SentenceToCheck.Length > 4 Then
														LastWord = UltraStrings.MTrim(Right(SentenceToCheck.ToString, 4))
													End If
													If LastWord.Length = 4 Then
														Select Case LastWord(1)
															Case "("c, "["c, "]"c, ")"c : LastWord = Mid(LastWord, 2)
														End Select
													End If
												End If
											End While
											Sentence = SentenceToCheck.ToString
										End If
									End Sub

			' A fresh stack for each parse with the module root at the bottom. The main loop only
			' runs while it is non-empty.
			Stack = New Generic.Stack(Of KeyWord)
			Stack.Push(ParserData.KeywordResult)

			' Makes Item a child of the current top and then makes it the top. It stamps the
			' current line, file, declaration text and the pending Summary and IsHidden, and
			' builds ModulePath from the context and module names with any leading dots removed.
			Dim PushKeyWord =
			Sub(ByVal Item As KeyWord, ByVal sentence As String)
				If Stack.Count > 0 Then
					If Stack.Peek.Children Is Nothing Then
						Stack.Peek.Children = New Generic.List(Of KeyWord)
					End If
					Stack.Peek.Children.Add(Item)
					Stack.Push(Item)

					Item.DefinitionLine = LineNumber
					Item.DefinitionFile = ParserData.FileOnDisk
					Item.Declaration = sentence
					Item.Docs = Summary
					Item.Hidden = IsHidden

					If ParserData.ContextPath IsNot Nothing AndAlso ParserData.ContextPath <> "" Then
						Item.ModulePath = String.Join(".", ParserData.ContextPath, ParserData.ModuleName)
					Else
						Item.ModulePath = ParserData.ModuleName
					End If
					While Item.ModulePath.StartsWith(".")
						Item.ModulePath = Mid(Item.ModulePath, 2)
					End While
				Else
					' Reached only after closers have emptied the stack. The item is neither
					' attached nor pushed, and a warning is written.
					WriteInConsole("Attention!! PUSH Item out of stack:" + ParserData.ContextPath + "." + ParserData.ModuleName + " at line " + CStr(LineNumber), True)
				End If
			End Sub

			' Closes the top entry at the current line. It returns Nothing on an empty stack, so
			' callers that use the result need at least one open entry.
			Dim PopKeyWord =
			Function() As KeyWord
				If Stack.Count > 0 Then
					Dim kw = Stack.Pop
					kw.ClosureLine = LineNumber
					Return kw
				Else
					WriteInConsole("Attention!! POP Item out of stack: " + ParserData.ContextPath + "." + ParserData.ModuleName + " at line " + CStr(LineNumber), True)
					Return Nothing
				End If
			End Function

			' Used before a Method or Function. It closes every open non-type entry, for example
			' an unterminated earlier function, so the new one nests in the enclosing class,
			' interface or module. From [Module, Class, Method, If], it pops If and Method with
			' closure LineNumber-1 and leaves Class on top.
			Dim PopUntilTypeScope =
			Sub()
				' Peek needs a non-empty stack; the main loop only runs while one exists.
				Select Case Stack.Peek.Kind

					Case eKeywordType.Class, eKeywordType.Module, eKeywordType.Interface

					Case Else

						Dim kwFound As Boolean = False

						Stack.Pop.ClosureLine = LineNumber - 1

						While Stack.Count > 0 And Not kwFound
							Dim stackItem = Stack.Peek
							' The type left on top also gets LineNumber-1 for now. Its own closer,
							' or the final sweep, sets its closure line again later.
							stackItem.ClosureLine = LineNumber - 1

							Select Case stackItem.Kind

								Case eKeywordType.Class, eKeywordType.Module, eKeywordType.Interface
									kwFound = True

								Case Else
									Stack.Pop()
							End Select
						End While

				End Select
			End Sub

			' Used before Class and Interface. It closes everything down to the module root so
			' that types are always direct children of the module.
			Dim PopUntilRoot =
			Sub()
				Select Case Stack.Peek.Kind

					Case eKeywordType.Module

					Case Else
						Dim kwFound As Boolean = False

						Stack.Pop.ClosureLine = LineNumber - 1

						While Stack.Count > 0 And Not kwFound

							Dim stackItem = Stack.Peek
							stackItem.ClosureLine = LineNumber - 1

							Select Case stackItem.Kind
								Case eKeywordType.Module
									kwFound = True
								Case Else

									Stack.Pop()
							End Select
						End While

				End Select
			End Sub

			Dim currentLine As String
			Dim Name As String

			' Set by an Extern line so that later function and method headers are pushed and
			' immediately popped, since they have no body. A module-level Public or Private line
			' clears it.
			Dim lastPushedWasExtern As Boolean = False
			PublicOn = True
			ClassPublic = True
			' Each pass handles one logical statement. The loop ends at the end of the text or
			' when closers have emptied the stack.
			While HasMoreLines() And Stack.Count > 0
				Dim LowerSentence As String

				currentLine = CodeLineReader()

				' A #rem block is read raw with ReadLine up to a line starting "#end" or
				' "#endrem", bypassing the comment and semicolon handling. Only its first line can
				' set the docs: a "summary:" or "hidden:" prefix, or any non-blank line when the
				' block was opened with the doc marker.
				If UltraStrings.Begins(currentLine & " ", "#rem ") Then
					Dim SkipFirstTime As Boolean = True
					Dim ThisIsCerberusDoc As Boolean = False

					' Mid from 6 is the text after "#rem ".
					If UltraStrings.MTrim(Mid(currentLine, 6)).Equals("cerberusdoc", StringComparison.InvariantCultureIgnoreCase) Then
						ThisIsCerberusDoc = True
					End If

					Do While HasMoreLines()
						' ReadLine bypasses RawLineReader, so LineNumber has to be advanced here
						' by hand.
						currentLine = Reader.ReadLine() : LineNumber += 1
						Dim remLine As String = UltraStrings.MTrim(currentLine) & " "
						' In VB, Continue While inside this Do loop continues the enclosing While,
						' so the end marker ends the block and parsing resumes with the next
						' statement. Nested #rem blocks are not counted.
						If UltraStrings.Begins(remLine, "#end ") Or UltraStrings.Begins(remLine, "#endrem ") Then
							Continue While
						ElseIf SkipFirstTime Then
							SkipFirstTime = False
							If UltraStrings.Begins(remLine, "summary:") Then
								Summary = UltraStrings.MTrim(Mid(UltraStrings.MTrim(currentLine), 9))
							ElseIf UltraStrings.Begins(remLine, "hidden:") Then
								Summary = UltraStrings.MTrim(Mid(UltraStrings.MTrim(currentLine), 8))
								IsHidden = True
							ElseIf ThisIsCerberusDoc = True And remLine <> " " Then
								Summary = UltraStrings.MTrim(currentLine)
								ThisIsCerberusDoc = False
							End If
						End If
					Loop
					' Reached only when the text ends inside the block; the outer loop condition
					' then stops.
					Continue While
				End If

				' Continuation lines are joined before any keyword test, so a declaration split
				' after a trailing operator is seen whole.
				NormalizeSentence(currentLine)

				' The trailing space lets the exact tests below, such as "repeat ", match a
				' keyword that stands alone, and lets StartsWith("end ") match a bare "End".
				LowerSentence = currentLine & " "
				Dim sentence2 As String = LowerSentence
				' Unquoted semicolons become " ; " and double spaces collapse. The semicolons are
				' first swapped for ChrW(3): replacing ";" with " ; " directly would leave a
				' semicolon behind on every pass and never stop.
				While UltraStrings.InStrOutsideQuotes(sentence2, ";") > 0
					sentence2 = UltraStrings.ReplaceB(sentence2, ";", ChrW(3))
				End While
				While UltraStrings.InStrOutsideQuotes(sentence2, ChrW(3)) > 0
					sentence2 = UltraStrings.ReplaceB(sentence2, ChrW(3), " ; ")
				End While
				While UltraStrings.InStrOutsideQuotes(sentence2, "  ") > 0
					sentence2 = UltraStrings.ReplaceB(sentence2, "  ", " ")
				End While

				If currentLine.StartsWith("Import ") Or currentLine.StartsWith("import ") Then
					While InStr(currentLine, "  ") <> 0
						currentLine = currentLine.Replace("  ", " ")
					End While

					' After the spaces are collapsed, "Import" is 6 characters. A quote at
					' position 7 or 8, right after the keyword with or without the space, marks a
					' quoted import, which is skipped and not added to Imports.
					If Mid(currentLine, 8, 1) = """" Or Mid(currentLine, 7, 1) = """" Then
						Continue While
					End If

					If ParserData.KeywordResult.Imports Is Nothing Then
						ParserData.KeywordResult.Imports = New Generic.List(Of ImportDef)
					End If
					Dim impor As New ImportDef
					' The name is everything after "Import", and its visibility is the
					' module-level flag at this point, so imports inside a Private section are
					' stored as non-public.
					impor.Name = UltraStrings.MTrim(Mid(currentLine, 7))
					impor.Public = PublicOn
					ParserData.KeywordResult.Imports.Add(impor)
					Continue While
				End If

				' Lowercase 5- and 6-character prefixes are used as quick filters before the exact
				' spelling tests in each branch.
				Dim firstWord = Left(currentLine, 5).ToLowerInvariant()
				Dim longFirstWord = Left(currentLine, 6).ToLowerInvariant()

				If longFirstWord = "extern" AndAlso (sentence2.StartsWith("extern ") Or sentence2.StartsWith("Extern ") Or sentence2.StartsWith("EXTERN ")) Then
					lastPushedWasExtern = True
					' "Extern Private" also switches module-level visibility off for the
					' declarations that follow.
					If UltraStrings.Begins(sentence2, "extern private ") Then
						PublicOn = False
					End If

				ElseIf longFirstWord = "public" AndAlso (sentence2.StartsWith("public ") Or sentence2.StartsWith("Public ") Or sentence2.StartsWith("PUBLIC ")) Then
					' With only the root on the stack the module flag changes; inside any other
					' scope the member flag changes.
					If Stack.Count = 1 Then
						lastPushedWasExtern = False
						PublicOn = True
					Else
						ClassPublic = True
					End If

				ElseIf firstWord = "priva" AndAlso (sentence2.StartsWith("private ") Or sentence2.StartsWith("Private ") Or sentence2.StartsWith("PRIVATE ")) Then
					If Stack.Count = 1 Then
						lastPushedWasExtern = False
						PublicOn = False
					Else
						ClassPublic = False
					End If

				ElseIf firstWord = "class" AndAlso FirstWordIs(sentence2, "Class", "CLASS", "class") Then
					' The type closes back to the module root, is pushed, and ProcessType then
					' parses its name, generics, modifiers and base types from the normalized
					' text.
					PopUntilRoot()
					Dim mType As KeyWord = New KeyWord With {.Kind = eKeywordType.Class}
					PushKeyWord(mType, currentLine)
					ProcessType(mType, sentence2, eKeywordType.Class)
					ClassPublic = PublicOn
					ClassPublic = True
					mType.Public = ClassPublic

				ElseIf firstWord = "inter" AndAlso FirstWordIs(sentence2, "Interface", "interface", "INTERFACE") Then
					PopUntilRoot()
					Dim mType As KeyWord = New KeyWord With {.Kind = eKeywordType.Interface}
					PushKeyWord(mType, currentLine)
					ProcessType(mType, sentence2, eKeywordType.Interface)
					ClassPublic = True
					mType.Public = ClassPublic

				ElseIf longFirstWord = "method" AndAlso FirstWordIs(currentLine, "method", "Method", "METHOD") Then
					' Mid from 8 skips "Method " (7 characters).
					PopUntilTypeScope()

					Dim KW As New KeyWord With {.Kind = eKeywordType.Method}
					' The top is captured before the push so it is known whether the method
					' belongs to an interface. Interface and extern methods have no body, so they
					' are popped at once.
					Dim lastItem = Stack.Peek
					PushKeyWord(KW, currentLine)
					ParseProcedure(UltraStrings.MTrim(Mid(currentLine, 8)), LineNumber, eKeywordType.Method)

					If lastPushedWasExtern Or (lastItem IsNot Nothing AndAlso lastItem.Kind = eKeywordType.Interface) Then
						PopKeyWord()
					Else
						' Abstract methods also have no body, so they are popped at once and
						' flagged. The search needs spaces around the word, which the trailing
						' space of sentence2 provides at the end of the line.
						If UltraStrings.InStrOutsideQuotes(sentence2, " abstract ") > 0 Or UltraStrings.InStrOutsideQuotes(sentence2, " Abstract ") > 0 Then
							PopKeyWord()
							KW.Abstract = True
						End If
					End If
					' Methods always take the member visibility, whatever the module flag says.
					KW.Public = ClassPublic

				ElseIf longFirstWord = "functi" AndAlso (currentLine.StartsWith("function ") Or currentLine.StartsWith("Function ") Or currentLine.StartsWith("FUNCTION ")) Then
					PopUntilTypeScope()
					Dim KW As New KeyWord With {.Kind = eKeywordType.Function}
					PushKeyWord(KW, currentLine)
					' Mid from 9 skips "Function " (8 characters).
					ParseProcedure(UltraStrings.MTrim(Mid(currentLine, 9)), LineNumber, eKeywordType.Function)
					If lastPushedWasExtern Then
						PopKeyWord()
					Else
						If UltraStrings.InStrOutsideQuotes(sentence2, " abstract ") > 0 Or UltraStrings.InStrOutsideQuotes(sentence2, " Abstract ") > 0 Then
							PopKeyWord()
							KW.Abstract = True
						End If
					End If
					' The member flag applies only when the top is a class, which happens here
					' once an extern or abstract function has been popped back off. Otherwise the
					' top is the function itself and the module flag applies.
					If Stack.Count > 1 AndAlso Stack.Peek.Kind = eKeywordType.Class Then
						KW.Public = ClassPublic
					Else
						KW.Public = PublicOn
					End If

				ElseIf firstWord = "while" AndAlso FirstWordIs(currentLine, "while", "While", "WHILE") Then

					' Block statements push LocalScope entries whose Shortname names the keyword,
					' so the Case, Default and End handling below can recognize them.
					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "While"
					PushKeyWord(KW, currentLine)

				ElseIf currentLine.StartsWith("for ") Or currentLine.StartsWith("For ") Or currentLine.StartsWith("FOR ") Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "For"
					PushKeyWord(KW, currentLine)

					' Mid from 5 skips "For ". A "Local" loop variable is declared inside the new
					' For scope, and module databases skip locals.
					Name = Mid(currentLine, 5)

					If Not ParserData.IsModuleDatabase Then
						If UltraStrings.MTrim(Name.ToLowerInvariant()).StartsWith("local ") Then
							ParseVarList(Name, LineNumber, eKeywordType.Local, Summary, IsHidden)
						End If
					End If

					' The For scope's only children at this point are the loop variables just
					' declared, and each is given one counted use.
					If KW IsNot Nothing AndAlso KW.Children IsNot Nothing Then
						For Each child In KW.Children
							child.knownUses += 1
						Next
					End If

				ElseIf longFirstWord = "repeat" AndAlso ((LowerSentence = "repeat ") Or (LowerSentence = "Repeat ") Or (LowerSentence = "REPEAT ")) Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "Repeat"
					PushKeyWord(KW, currentLine)

				ElseIf firstWord = "selec" AndAlso FirstWordIs(currentLine, "select", "Select", "SELECT") Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "Select"
					PushKeyWord(KW, currentLine)

				ElseIf FirstWordIs(currentLine, "if", "If", "IF") Then

					' A single-line If such as "If a Then b = 1" has no EndIf, so it opens no
					' scope; IsMultilineIf decides which kind the line is.
					If IsMultilineIf(currentLine) Then
						Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
						KW.Shortname = "If"
						PushKeyWord(KW, currentLine)
					End If

				ElseIf firstWord = "field" AndAlso (currentLine.StartsWith("field ") Or currentLine.StartsWith("Field ") Or currentLine.StartsWith("FIELD ")) Then
					' ParseVarList strips the keyword at a fixed offset for each kind and adds one
					' child per comma-separated item to the current top.
					ParseVarList(currentLine, LineNumber, eKeywordType.Field, Summary, IsHidden)

				ElseIf longFirstWord = "global" AndAlso (currentLine.StartsWith("global ") Or currentLine.StartsWith("Global ") Or currentLine.StartsWith("GLOBAL ")) Then
					ParseVarList(currentLine, LineNumber, eKeywordType.Global, Summary, IsHidden)

				ElseIf firstWord = "const" AndAlso (currentLine.StartsWith("const ") Or currentLine.StartsWith("Const ") Or currentLine.StartsWith("CONST ")) Then
					ParseVarList(currentLine, LineNumber, eKeywordType.Const, Summary, IsHidden)

				ElseIf firstWord = "enume" AndAlso (currentLine.StartsWith("enumerate ") Or currentLine.StartsWith("Enumerate ") Or currentLine.StartsWith("ENUMERATE ")) Then
					' Enumerate reuses the Const path. Mid from 5 leaves "erate a, b", and the
					' Const offset then drops 6 more characters, so "Enumerate a, b" yields the
					' consts "a" and "b".
					ParseVarList(Mid(currentLine, 5), LineNumber, eKeywordType.Const, Summary, IsHidden)

				ElseIf Not ParserData.IsModuleDatabase AndAlso firstWord = "local" AndAlso (currentLine.StartsWith("local ") Or currentLine.StartsWith("Local ") Or currentLine.StartsWith("LOCAL ")) Then
					ParseVarList(currentLine, LineNumber, eKeywordType.Local, Summary, IsHidden)

				ElseIf (LowerSentence = "next ") OrElse (LowerSentence = "Next ") OrElse (LowerSentence = "NEXT ") OrElse firstWord = "next " Then

					PopKeyWord()

				ElseIf longFirstWord = "foreve" AndAlso ((LowerSentence = "forever ") OrElse (LowerSentence = "Forever ") OrElse (LowerSentence = "FOREVER ")) Then

					PopKeyWord()

				ElseIf (LowerSentence = "wend ") OrElse (LowerSentence = "Wend ") OrElse (LowerSentence = "WEND ") Then

					PopKeyWord()

				ElseIf (LowerSentence = "end ") OrElse (LowerSentence = "End ") OrElse (LowerSentence = "END ") OrElse sentence2.StartsWith("end ") OrElse sentence2.StartsWith("End ") OrElse sentence2.StartsWith("END ") Then

					If Stack.Count > 0 Then
						Dim item = Stack.Peek
						If item.Shortname = "Case" OrElse item.Shortname = "Default" Then
							PopKeyWord()
						End If
					End If

					PopKeyWord()

				ElseIf longFirstWord = "endcla" AndAlso (sentence2 = "endclass " Or sentence2 = "EndClass " Or sentence2 = "Endclass " Or sentence2 = "ENDCLASS ") Then
					PopKeyWord()

				ElseIf longFirstWord = "endrep" AndAlso (sentence2 = "endrepeat " Or sentence2 = "EndRepeat " Or sentence2 = "Endrepeat " Or sentence2 = "ENDREPEAT ") Then
					PopKeyWord()

				ElseIf longFirstWord = "endfun" AndAlso (sentence2 = "endfunction " Or sentence2 = "EndFunction " Or sentence2 = "Endfunction " Or sentence2 = "ENDFUNCTION ") Then
					PopKeyWord()

				ElseIf longFirstWord = "endmet" AndAlso (sentence2 = "endmethod " Or sentence2 = "EndMethod " Or sentence2 = "Endmethod " Or sentence2 = "ENDMETHOD ") Then
					PopKeyWord()

				ElseIf firstWord = "until" AndAlso FirstWordIs(sentence2, "until", "Until", "UNTIL") Then
					PopKeyWord()

				ElseIf sentence2.StartsWith("case ") Or sentence2.StartsWith("Case ") Or sentence2.StartsWith("CASE ") Then

					' Unless the top is the Select itself, it is the previous Case or Default,
					' which is closed first so that every branch is a sibling under the Select. At
					' "Case 2" after "Case 1", the Case 1 entry is popped.
					If Stack.Count > 0 Then
						Dim item = Stack.Peek()
						If Not item.Shortname = "Select" Then
							PopKeyWord()
						End If
					End If

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "Case"
					PushKeyWord(KW, currentLine)

				ElseIf longFirstWord = "defaul" AndAlso (sentence2.StartsWith("default ") OrElse sentence2.StartsWith("Default ") OrElse sentence2.StartsWith("DEFAULT ")) Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}

					If Stack.Count > 0 Then
						Dim item = Stack.Peek()
						If Not item.Shortname = "Select" Then
							PopKeyWord()
						End If
					End If

					KW.Shortname = "Default"
					PushKeyWord(KW, currentLine)

				ElseIf longFirstWord = "elseif" AndAlso FirstWordIs(sentence2, "elseif", "ElseIf", "ELSEIF", "Elseif") Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}

					PopKeyWord()
					PushKeyWord(KW, currentLine)

				ElseIf sentence2.StartsWith("else ") OrElse sentence2.StartsWith("Else ") OrElse sentence2.StartsWith("ELSE ") Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}

					PopKeyWord()
					PushKeyWord(KW, currentLine)

				ElseIf longFirstWord = "endsel" AndAlso (sentence2 = "endselect " Or sentence2 = "EndSelect " Or sentence2 = "Endselect " Or sentence2 = "ENDSELECT ") Then

					If Stack.Count > 0 Then
						Dim item = Stack.Peek

						If item.Shortname = "Case" Or item.Shortname = "Default" Then
							PopKeyWord()
						End If
					End If
					PopKeyWord()

				ElseIf firstWord = "endif" AndAlso (sentence2 = "endif " Or sentence2 = "EndIf " Or sentence2 = "Endif " Or sentence2 = "ENDIF " Or sentence2 = "EndIF ") Then

					PopKeyWord()

				ElseIf LowerSentence = "try " Or LowerSentence = "Try " Or LowerSentence = "TRY " Then

					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					KW.Shortname = "Try"
					PushKeyWord(KW, currentLine)

				ElseIf longFirstWord = "catch " OrElse longFirstWord = "Catch " OrElse longFirstWord = "CATCH " Then
					' Catch closes the Try or the previous Catch one line early, opens a Catch
					' scope and declares its variable as a Local. Offset 6 turns "Catch
					' e:Throwable" into "e:Throwable" after trimming.
					Dim last = PopKeyWord()
					last.ClosureLine -= 1
					last.VisualArrangeCloseLines = 1 ' fecha 'end' por dentro del 'catch '
					Dim KW As New KeyWord() With {.Kind = eKeywordType.LocalScope}
					PushKeyWord(KW, currentLine)
					KW.Shortname = "Catch"
					ParseVarList(currentLine, LineNumber, eKeywordType.Local, Summary, IsHidden)

				End If

				' Pending docs belong to one statement only, so a summary that is not followed
				' directly by a declaration is dropped.
				Summary = ""
				IsHidden = False

			End While
			Reader.Close()

			' Scopes still open at the end, including the module root, close at the last line
			' read.
			While Stack.Count > 0
				Stack.Pop.ClosureLine = LineNumber
			End While


			' The built-in type entries are added only for the one module whose joined context and
			' name equal this literal.
			If ParserData.ContextPath & "." & ParserData.ModuleName = "cerberus.lang" Then
				AddBuiltIn(ParserData)
			End If

			' For a module database the tree is cut down to its public surface. Non-public
			' top-level entries go, locals and local scopes are removed from functions and from
			' class methods and functions, and non-public class members and the self and super
			' pseudo-fields are dropped. Removals are collected first, or via ToList copies,
			' because changing a list during its own For Each throws.
			If ParserData.IsModuleDatabase AndAlso ParserData.KeywordResult IsNot Nothing AndAlso ParserData.KeywordResult.Children IsNot Nothing Then
				Dim deleteKeywordsArray As New List(Of KeyWord)
				For Each topKW In ParserData.KeywordResult.Children
					If Not topKW.Public Then 'Si el method/function/class no es publico
						deleteKeywordsArray.Add(topKW)
					ElseIf topKW.Kind = eKeywordType.Function Then 'Si es un function
						If topKW.Children IsNot Nothing Then 'Si tiene definiciones internas
							For Each localKW In (From kw2 In topKW.Children Where kw2.Kind = eKeywordType.LocalScope Or kw2.Kind = eKeywordType.Local).ToList
								topKW.Children.Remove(localKW)
							Next
						End If
					ElseIf topKW.Kind = eKeywordType.Class Then
						If topKW.Children IsNot Nothing Then
							Dim deleteChildren As New List(Of KeyWord)
							For Each memberKW In topKW.Children
								' And binds tighter than Or here, so the test is "a Function, or a
								' public Method". A private Method falls through to the next
								' branch and is removed, while a Function of either visibility
								' only has its locals stripped.
								If memberKW.Kind = eKeywordType.Function Or memberKW.Kind = eKeywordType.Method And memberKW.Public Then
									If memberKW IsNot Nothing AndAlso memberKW.Children IsNot Nothing Then

										For Each localKW In (From KW3 In memberKW.Children Where KW3.Kind = eKeywordType.LocalScope Or KW3.Kind = eKeywordType.Local).ToList
											memberKW.Children.Remove(localKW)
										Next
									End If
								ElseIf Not memberKW.Public Then
									deleteChildren.Add(memberKW)
								ElseIf memberKW.Kind = eKeywordType.Field Then
									If String.Equals(memberKW.Shortname, "self", StringComparison.InvariantCultureIgnoreCase) OrElse
										String.Equals(memberKW.Shortname, "super", StringComparison.InvariantCultureIgnoreCase) Then
										deleteChildren.Add(memberKW)
									End If
								End If
							Next

							For Each d3 In deleteChildren
								topKW.Children.Remove(d3)
							Next
						End If
					End If
				Next
				For Each kw2 In deleteKeywordsArray
					ParserData.KeywordResult.Children.Remove(kw2)
				Next
			End If
			' The module path saved before the scan is written back.
			ParserData.KeywordResult.ModulePath = ModPath
		End Sub

		''' <summary>
		''' Tells NormalizeSentence whether a trailing word continues the statement on the next
		''' line, by comparing it with the listed spellings.
		''' </summary>
		Public Shared Function IsOperator(ByVal Operation As String) As Boolean
			Select Case Operation
				Case "+", "-", "*", "/", "^", ",", "(", "[", "|", "&", "or", "and", "Or", "OR", "And", "AND", "ANd", "aDN", "AnD", "aNd", "not", "Not", "NOT", "=", ":"
					Return True
				Case Else
					Return False
			End Select
		End Function

		''' <summary>
		''' Adds class-kind entries for the built-in type names, each in three casings, to the
		''' module root. Each entry after the first is derived from the previous one with SemiClone,
		''' and then only its name, plus its declaration and docs when a new type begins, is set.
		''' </summary>
		Private Shared Sub AddBuiltIn(ByVal Target As MonkeyParserData)
			Dim NewKW As New KeyWord

			NewKW.Shortname = "Int"
			NewKW.Abstract = False
			NewKW.Final = True
			NewKW.Array = False
			NewKW.Children = New Generic.List(Of KeyWord)
			NewKW.ClosureLine = 0
			NewKW.Declaration = "Integer number"
			NewKW.DefinitionFile = Target.KeywordResult.DefinitionFile
			NewKW.DefinitionLine = 0
			NewKW.Docs = "This is the built-in Integer data type. It's not a class"
			NewKW.InheritsFrom.Clear()
			NewKW.Final = True
			NewKW.Kind = eKeywordType.Class
			NewKW.ModPrefix = Target.KeywordResult.ModPrefix
			NewKW.ModulePath = Target.KeywordResult.ModulePath
			NewKW.Property = False
			If Target.KeywordResult.Children Is Nothing Then
				Target.KeywordResult.Children = New Generic.List(Of KeyWord)
			End If
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "int"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "INT"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "Float"
			NewKW.Declaration = "Float number"
			NewKW.Docs = "This is the built-in Floating Point data type. It's not a class"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "float"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "FLOAT"
			Target.KeywordResult.Children.Add(NewKW)


			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "Void"
			NewKW.Declaration = "Empty data type. Represents 'no value'"
			NewKW.Docs = "This is the built-in representation of the Void data type. This data type represents an empty return value"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "void"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "VOID"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "Bool"
			NewKW.Declaration = "Boolean value"
			NewKW.Docs = "This is the built-in Boolean data type. It's not a class"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "bool"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "BOOL"
			Target.KeywordResult.Children.Add(NewKW)


			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "Object"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "OBJECT"
			Target.KeywordResult.Children.Add(NewKW)

			NewKW = NewKW.SemiClone(False)
			NewKW.Shortname = "object"
			Target.KeywordResult.Children.Add(NewKW)

		End Sub

		''' <summary>
		''' Sentence is the normalized statement. "Class " is 6 characters, so its name starts at
		''' offset 6; "Interface " is 10 characters, so at 11. The name is cut at the first space,
		''' "=" or "&lt;": "Class Stack&lt;T&gt; Extends List&lt;T&gt;" gives "Stack".
		''' </summary>
		Public Shared Sub ProcessType(ByVal KW As KeyWord, ByVal Sentence As String, ByVal Kind As eKeywordType)
			Dim Name As String
			Dim NameEnd As Integer = 0
			Select Case Kind
				Case eKeywordType.Class
					Name = UltraStrings.MTrim(Mid(Sentence, 6))
					NameEnd = 6
				Case eKeywordType.Interface
					Name = UltraStrings.MTrim(Mid(Sentence, 11))
					NameEnd = 10
				Case Else
					Throw New Exception("Wrong kind for process class or interface")
			End Select

			If InStr(Name, " ") > 0 Then
				Name = UltraStrings.MTrim(Left(Name, InStr(Name, " ") - 1))
			End If
			If InStr(Name, "=") > 0 Then
				Name = UltraStrings.MTrim(Left(Name, InStr(Name, "=") - 1))
			End If


			If InStr(Name, "<") > 0 Then
				Name = UltraStrings.MTrim(Left(Name, InStr(Name, "<") - 1))
			End If


			KW.Shortname = Name
			KW.Declaration = Sentence

			' The text right after the name. For "Stack" this is Mid from 6+5+1 = 12, which gives
			' "<T> Extends List<T>". The part up to the first ">" without its "<", here "T", is
			' split into generic parameters.
			Dim TemplatePartAndMayBeInheritance As String =
			UltraStrings.MTrim(Mid(Sentence, NameEnd + Name.Length + 1))

			If Left(TemplatePartAndMayBeInheritance, 1) = "<" AndAlso InStr(TemplatePartAndMayBeInheritance, ">") > 0 Then
				TemplatePartAndMayBeInheritance = Left(TemplatePartAndMayBeInheritance, InStr(TemplatePartAndMayBeInheritance, ">") - 1)
				If TemplatePartAndMayBeInheritance.StartsWith("<") Then
					TemplatePartAndMayBeInheritance = Mid(TemplatePartAndMayBeInheritance, 2)
				End If
				TemplatePartAndMayBeInheritance = UltraStrings.MTrim(TemplatePartAndMayBeInheritance)
				Dim p_arams() As String = UltraStrings.Parametrize(TemplatePartAndMayBeInheritance, False, False)
				AppendGenericsTemplate(KW, p_arams)
			End If

			' Modifiers are found in lowercase with a space on each side. The trailing space that
			' ParseDoc adds lets a modifier at the very end of the line match.
			Dim nSentence As String = Sentence.ToLowerInvariant()
			If UltraStrings.InStrOutsideQuotes(nSentence, " abstract ") > 0 Then
				KW.Abstract = True
			Else
				KW.Abstract = False
			End If
			If UltraStrings.InStrOutsideQuotes(nSentence, " final ") > 0 Then
				KW.Final = True
			Else
				KW.Final = False
			End If
			If UltraStrings.InStrOutsideQuotes(nSentence, " extends ") > 0 Then
				' InStr gives the 1-based position of the space before "extends", so adding 9, the
				' length of " extends ", starts right after the keyword.
				Dim extensions As String = UltraStrings.MTrim(Mid(Sentence, InStr(nSentence, " extends ") + 9))
				ProcessTypeExtension(KW, extensions)
			Else
				' Without Extends, an interface's base list is cleared, while a class keeps
				' whatever it already holds.
				If Not Kind = eKeywordType.Class Then
					KW.InheritsFrom.Clear()
				End If
			End If
			KW.InheritsFrom.TrimExcess()

			If KW.Children Is Nothing Then
				KW.Children = New Generic.List(Of KeyWord)(25)
			End If

			KW.UnlexedReturns = KW.Shortname

			' A class gets pseudo-field children with DefinitionLine -1: Self in three casings,
			' typed as the class, and Super in three casings, typed as the first base's name, or
			' left unset when there is none.
			If Kind = eKeywordType.Class Then
				Dim KW2 As New KeyWord

				KW2.Shortname = "Self"
				KW2.Kind = eKeywordType.Field
				KW2.ModulePath = KW.ModulePath
				KW2.Optional = False
				KW2.DefinitionLine = -1
				KW2.UnlexedReturns = KW.Shortname
				KW.Children.Add(KW2)

				KW2 = New KeyWord
				KW2.Shortname = "self"
				KW2.Kind = eKeywordType.Field
				KW2.ModulePath = KW.ModulePath
				KW2.Optional = False
				KW2.DefinitionLine = -1
				KW2.UnlexedReturns = KW.Shortname
				KW.Children.Add(KW2)

				KW2 = New KeyWord
				KW2.Shortname = "SELF"
				KW2.Kind = eKeywordType.Field
				KW2.ModulePath = KW.ModulePath
				KW2.Optional = False
				KW2.DefinitionLine = -1
				KW2.UnlexedReturns = KW.Shortname
				KW.Children.Add(KW2)

				Dim KW3 As New KeyWord
				KW3.Shortname = "Super"
				KW3.Kind = eKeywordType.Field
				KW3.DefinitionLine = -1
				If KW.InheritsFrom.Count > 0 Then
					KW3.UnlexedReturns = UltraStrings.MTrim(KW.InheritsFrom(0).Shortname)
				End If
				KW.Children.Add(KW3)

				KW3 = New KeyWord
				KW3.Shortname = "SUPER"
				KW3.DefinitionLine = -1
				KW3.Kind = eKeywordType.Field
				If KW.InheritsFrom.Count > 0 Then
					KW3.UnlexedReturns = UltraStrings.MTrim(KW.InheritsFrom(0).Shortname)
				End If
				KW.Children.Add(KW3)
				' The last segment of ModulePath. LastIndexOf is 0-based, so adding 2 gives the
				' 1-based position after the dot: "mojo.app" gives index 4 and Mid from 6, which
				' is "app". With no dot, -1+2 = 1 keeps the whole path.
				KW.ModPrefix = Mid(KW.ModulePath, KW.ModulePath.LastIndexOf("."c) + 2)

				KW3 = New KeyWord
				KW3.Shortname = "super"
				KW3.DefinitionLine = -1
				KW3.Kind = eKeywordType.Field
				If KW.InheritsFrom.Count > 0 Then
					KW3.UnlexedReturns = UltraStrings.MTrim(KW.InheritsFrom(0).Shortname)
				End If
				KW.Children.Add(KW3)

				'Tratamiento de extension a Primitive
				If KW.Shortname.StartsWith("@") Then
					Dim Closing As KeyWord = Stack.Pop
					KW.Shortname = Mid(KW.Shortname, 2)
					KW = KW.SemiClone(False)
					KW.Shortname = KW.Shortname.ToLowerInvariant
					Stack.Peek.Children.Add(KW)
					KW = KW.SemiClone(False)
					KW.Shortname = KW.Shortname.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
					Stack.Peek.Children.Add(KW)
					Stack.Push(Closing)
				End If
			End If
		End Sub

		''' <summary>
		''' Each template parameter becomes a KeyWord of the owner's Kind that carries the owner's
		''' docs, file, line and hidden flag. ParseGenericIdentifier fills it, and recurses for
		''' nested parameters.
		''' </summary>
		Private Shared Sub AppendGenericsTemplate(KW As KeyWord, lista() As String)
			For Each p_aram As String In lista
				p_aram = UltraStrings.MTrim(p_aram)
				Dim kwgen As New KeyWord
				kwgen.Kind = KW.Kind
				kwgen.Docs = KW.Docs
				kwgen.DefinitionFile = KW.DefinitionFile
				kwgen.DefinitionLine = KW.DefinitionLine
				kwgen.Hidden = KW.Hidden

				ParseGenericIdentifier(kwgen, p_aram)

				KW.GenericsTemplate.Add(kwgen)
			Next
		End Sub

		''' <summary>
		''' "Map&lt;K,V&gt;" has "&lt;" at 0-based index 3, so the name is "Map" and Mid from 5
		''' gives "K,V&gt;". The last character is dropped, and GetGenericsList splits "K,V" into
		''' "K" and "V", each added as a nested template entry. A "&lt;" at index 0 is not treated
		''' as an opener.
		''' </summary>
		Private Shared Sub ParseGenericIdentifier(genericKW As KeyWord, genericString As String)
			Dim foundLT = genericString.IndexOf("<"c)

			If foundLT > 0 Then
				genericKW.Shortname = UltraStrings.MTrim(Left(genericString, foundLT))
				genericKW.UnlexedReturns = genericKW.Shortname

				Dim r_estPart = Mid(genericString, foundLT + 2)
				Dim GenericsList = GetGenericsList(UltraStrings.MTrim(Left(r_estPart, Len(r_estPart) - 1)))
				AppendGenericsTemplate(genericKW, GenericsList.ToArray)

			Else
				genericKW.Shortname = UltraStrings.MTrim(genericString)
				genericKW.UnlexedReturns = genericKW.Shortname

			End If

		End Sub


		''' <summary>
		''' Splits on commas at bracket depth 0 and keeps nested groups whole: "A&lt;B,C&gt;, D"
		''' gives "A&lt;B,C&gt;" and "D". Characters other than letters, digits, underscore, angle
		''' brackets and commas, such as spaces and dots, are dropped. The Static builder is shared
		''' by every call.
		''' </summary>
		Private Shared Function GetGenericsList(params As String) As List(Of String)

			Dim BracketCount As Integer = 0
			Static genericsList As New StringBuilder(50)

			genericsList.Clear()

			Dim Result As New List(Of String)

			For n = 0 To params.Length - 1
				Select Case params(n)
					Case "<"c
						BracketCount += 1
						genericsList.Append(params(n))
					Case ">"c
						BracketCount -= 1
						genericsList.Append(params(n))
					Case ","c
						If BracketCount = 0 Then
							Result.Add(genericsList.ToString)
							genericsList.Clear()
						Else
							genericsList.Append(params(n))
						End If
					Case "a"c To "z"c, "A"c To "Z"c, "0"c To "9"c, "_"c
						genericsList.Append(params(n))
				End Select
			Next
			If genericsList.Length > 0 Then Result.Add(UltraStrings.MTrim(genericsList.ToString))
			Return Result
		End Function

		''' <summary>
		''' Reads a leading identifier (letters, digits, underscore, dot) as one base-type node,
		''' then an optional balanced &lt;...&gt; as that node's generics, then recurses on the text
		''' after a comma. "Base&lt;T&gt;, IFoo" gives Base with template T, then IFoo; any other
		''' character after the generics ends the list.
		''' </summary>
		Private Shared Sub ProcessTypeExtension(ByVal kw As KeyWord, ByVal Text As String)
			Dim Position As Integer = 0
			Dim ExtensionFinished As Boolean = False
			Dim SkipBlanks =
			Sub()
				While Position < Text.Length
					Dim c As Char = Text(Position)
					If c = " "c Or c = ControlChars.Tab Then
						Position += 1
					Else
						Exit While
					End If
				End While
			End Sub

			Dim InheritanceText As String
			Do While Position < Text.Length And Not ExtensionFinished
				Dim C As Char = Text(Position)
				Dim IsText As Boolean = (C >= "0"c And C <= "9"c) Or (C >= "a"c And C <= "z"c) Or (C >= "A"c And C <= "Z"c) Or C = "_"c Or C = "."c
				If IsText Then
					Position += 1
				Else
					ExtensionFinished = True
				End If
			Loop
			InheritanceText = Text.Substring(0, Position)

			Dim kwIRet As New KeyWord
			kwIRet.Shortname = InheritanceText
			kwIRet.UnlexedReturns = InheritanceText
			kwIRet.Kind = eKeywordType.InheritanceChainNode

			kwIRet.Declaration = kw.Declaration
			kwIRet.DefinitionFile = kw.DefinitionFile
			kwIRet.DefinitionLine = kw.DefinitionLine
			kw.InheritsFrom.Add(kwIRet)

			SkipBlanks()

			' The walk stops just past the matching ">". The 0-based start plus 2 is the 1-based
			' character after "<", and the length leaves out both brackets: "B<T>" has start 1 and
			' end 4, so Mid(3, 1) is "T".
			If Position < Text.Length AndAlso Text(Position) = "<" Then
				Dim GenericStartPos As Integer = Position
				ExtensionFinished = False
				Dim BracketCounter As Integer = 0

				While Position < Text.Length And Not ExtensionFinished
					Dim bracketChar As Char = Text(Position)

					Select Case bracketChar

						Case "<"c
							BracketCounter += 1

						Case ">"c
							BracketCounter -= 1
					End Select

					If BracketCounter = 0 Then
						ExtensionFinished = True
					End If
					Position += 1
				End While

				Dim GenericsList = GetGenericsList(Mid(Text, GenericStartPos + 2, Position - GenericStartPos - 2))

				AppendGenericsTemplate(kwIRet, GenericsList.ToArray)

			End If

			SkipBlanks()

			' The comma's 0-based index plus 2 is the 1-based position just after it.
			If Position <> Text.Length AndAlso Text(Position) = "," Then
				ProcessTypeExtension(kw, UltraStrings.MTrim(Mid(Text, Position + 2)))
			End If

		End Sub

		''' <summary>
		''' Fills Shortname, UnlexedReturns, Array, ModPrefix, generics and Infer from a declaration
		''' such as "name:Type", "name$" or "name:=value". The first loop scans the name and
		''' rewrites a type sigil into ":Type " form: "count% = 3" becomes "count:Int  = 3".
		''' </summary>
		Public Shared Sub ParseVariable(ByVal KW As KeyWord, ByVal Parameter As String, ByVal showerror As Boolean)
			'First step: make Parameter Monkey-Compliant
			Dim Pos2 As Integer
			While Pos2 < Parameter.Length
				Dim C As Char = Parameter(Pos2)
				If (C >= "a"c AndAlso C <= "z"c) OrElse (C >= "A"c AndAlso C <= "Z"c) OrElse C = "_"c OrElse (C >= "0"c AndAlso C <= "9"c) OrElse C = " "c OrElse C = ControlChars.Tab Then
					Pos2 += 1
				Else
					If C = "$"c Then
						Parameter = Left(Parameter, Pos2) + ":String " + Mid(Parameter, Pos2 + 2)
						Exit While
					ElseIf C = "?"c Then
						Parameter = Left(Parameter, Pos2) + ":Bool " + Mid(Parameter, Pos2 + 2)
						Exit While
					ElseIf C = "%"c Then
						Parameter = Left(Parameter, Pos2) + ":Int " + Mid(Parameter, Pos2 + 2)
						Exit While
					ElseIf C = "#"c Then
						Parameter = Left(Parameter, Pos2) + ":Float " + Mid(Parameter, Pos2 + 2)
						Exit While
					ElseIf C = "="c Then
						' A plain "=" inserts ":Int=", so "a = 1.5" is typed Int. Only the ":="
						' form reaches the value-based inference further down.
						Parameter = Left(Parameter, Pos2) + ":Int=" + Mid(Parameter, Pos2 + 2)
						Exit While
					ElseIf C = ":"c Then
						Exit While
					ElseIf C = "["c Then
						' "[" inserts ":Int" and goes on scanning from the same index, which now
						' holds ":", so "a[10]" becomes "a:Int[10]" and then an array of Int.
						Parameter = Left(Parameter, Pos2) + ":Int" + Mid(Parameter, Pos2 + 1)
					Else
						If showerror Then
							WriteInConsole("Syntax error in data definition: " + Parameter + " at line " + CStr(KW.DefinitionLine) + " on file " + KW.ModulePath, True)
						End If

						AppenParsingError(KW, String.Format("Unexpected {0} char in definition.", Parameter(Pos2)))
						Exit Sub
					End If
				End If
			End While

			' Pos2 now points at ":" or at the end, so the name is the text before it. Pos2 then
			' moves past the colon, and begin marks where the type text starts.
			KW.Shortname = UltraStrings.MTrim(Left(Parameter, Pos2))
			Pos2 += 1


			Dim begin As Integer = Pos2
			Dim treturn As Boolean = True
			Dim genericArguments As String = ""
			While Pos2 < Parameter.Length
				Dim C As Char = Parameter(Pos2)
				If (C >= "a"c And C <= "z"c) Or (C >= "A"c And C <= "Z"c) Or C = "_"c Or (C >= "0"c And C <= "9"c) Then
					Pos2 += 1
					treturn = False
				ElseIf C = "<"c Then
					' The type name before "<": in "l:List<Int>", begin is 2 and "<" is at 6, so
					' Mid(3, 4) gives "List". The bracket walk ends at 11, and Mid(8, 4) gives
					' "Int>", whose trailing ">" is then dropped, leaving "Int".
					KW.UnlexedReturns = UltraStrings.MTrim(Mid(Parameter, begin + 1, Pos2 - begin))
					Dim brcount As Integer = 0
					Dim genstartpos As Integer = Pos2
					While Pos2 < Parameter.Length
						Select Case Parameter(Pos2)

							Case "<"c
								brcount += 1

							Case ">"c
								brcount -= 1
								If brcount = 0 Then
									Pos2 += 1
									Exit While
								End If
						End Select
						Pos2 += 1
					End While

					genericArguments = UltraStrings.MTrim(Mid(Parameter, genstartpos + 2, Pos2 - genstartpos - 1))
					If genericArguments.EndsWith(">") Then
						genericArguments = Left(genericArguments, Len(genericArguments) - 1)
					End If
					' An unbalanced count is recorded as an error and no template is added.
					If brcount > 0 Then
						Dim errorMessage = String.Format("Expecting {0} additional > operator on a generics definition", brcount)
						AppenParsingError(KW, errorMessage)
					ElseIf brcount < 0 Then
						Dim errorMessage = String.Format("Expecting {0} additinoal < operator on a generics definition", (-brcount))
						AppenParsingError(KW, errorMessage)
					Else
						AppendGenericsTemplate(KW, UltraStrings.Parametrize(genericArguments, True, False))
					End If

				ElseIf C = "["c Then

					KW.UnlexedReturns = UltraStrings.MTrim(Mid(Parameter, begin + 1, Pos2 - begin - genericArguments.Length))
					KW.Array = True
					Exit While
				ElseIf C = " "c OrElse C = ControlChars.Tab Then
					Pos2 += 1
				ElseIf C = "="c Then
					If treturn Then
						' treturn is still True only when no type letters came before "=", as in
						' "a:=1.5". The value decides the type: a quote gives String and a leading
						' digit gives Float. "new T(...)" rewrites the text to "a:T" and keeps
						' scanning. Anything else is stored in Infer, with "@unk" as a marker that
						' is cleared at the end.
						KW.UnlexedReturns = ":=" + UltraStrings.MTrim(Mid(Parameter, Pos2 + 2))
						If KW.UnlexedReturns.Length > 2 Then
							If KW.UnlexedReturns(2) = """"c Then
								KW.UnlexedReturns = "String"
							ElseIf KW.UnlexedReturns(2) >= "0"c And KW.UnlexedReturns(2) <= "9" Then
								KW.UnlexedReturns = "Float"
							Else
								If UltraStrings.Begins(KW.UnlexedReturns, ":=new ") Then
									Dim ReturnType As String = UltraStrings.MTrim(Mid(KW.UnlexedReturns, 7))
									If InStr(ReturnType, "(") > 0 Then
										ReturnType = Left(ReturnType, InStr(ReturnType, "(") - 1)
									End If
									' For "o:=new Foo()", Left up to the "=" is "o:", so the
									' parameter becomes "o:Foo" and the loop goes on to read "Foo"
									' as the type.
									Parameter = Left(Parameter, Pos2) + ReturnType
									KW.UnlexedReturns = ""
									Continue While
								Else
									KW.Infer = UltraStrings.MTrim(Mid(KW.UnlexedReturns, 3))
									KW.UnlexedReturns = "@unk"
								End If
							End If
						End If
						Exit While
					Else
						Exit While
					End If
				ElseIf C = "."c Then
					' A dot qualifies the type. The text so far becomes the module prefix and
					' scanning restarts after it: "x:mojo.Image" gives ModPrefix "mojo" and type
					' "Image".
					KW.ModPrefix = UltraStrings.MTrim(Mid(Parameter, begin + 1, Pos2 - begin - genericArguments.Length))
					Pos2 += 1
					begin = Pos2
				Else

					WriteInConsole("Syntax error in data definition: " + Parameter + " at line " + CStr(KW.DefinitionLine) + " on file " + KW.ModulePath, True)
					AppenParsingError(KW, String.Format("Unexpected {0} in in data definition: {1} ", Parameter(Pos2), Parameter))
					Exit While
				End If
			End While

			' With no type recorded, the text from begin to the stop point is used, and an empty
			' result defaults to Int. A bare "n" has begin and Pos2 both past the end, Mid gives
			' "", and so the type is "Int".
			If KW.UnlexedReturns Is Nothing Or KW.UnlexedReturns = "" Then

				KW.UnlexedReturns = UltraStrings.MTrim(Mid(Parameter, begin + 1, Pos2 - begin - genericArguments.Length))
				If KW.UnlexedReturns = "" Then
					KW.UnlexedReturns = "Int"
				End If
				KW.Array = False
			Else
				If KW.UnlexedReturns = "@unk" Then
					KW.UnlexedReturns = ""
				End If
			End If

		End Sub

		Private Shared Sub AppenParsingError(KW As KeyWord, text As String)
			' The error is stored on the current parse's result with the keyword's definition line
			' and the file on disk.
			currentParserData.KeywordResult.KnownParsingErrors.Add(
				New MonkeyAdvancedAnalyzer.FoundError With
				{.line = KW.DefinitionLine, .isWarning = False, .document = currentParserData.FileOnDisk, .Text = text})
		End Sub

		''' <summary>
		''' Adds one child to the current top for each comma-separated item. The offsets strip the
		''' keyword: Mid from 7 follows "Field ", "Const " and "Global", Mid from 6 follows "Local",
		''' and trimming removes any leftover space; parameters use the whole text. Inside a class
		''' the member flag applies, elsewhere the module flag.
		''' </summary>
		Public Shared Sub ParseVarList(ByVal sentence As String, ByVal line As Integer, ByVal Kind As eKeywordType, ByVal Docs As String, ByVal hidden As Boolean)
			If Stack.Count = 0 Then Exit Sub
			If Stack.Peek Is Nothing Then Exit Sub

			Dim varString As String = ""
			Select Case Kind
				Case eKeywordType.Field, eKeywordType.Global, eKeywordType.Const
					varString = UltraStrings.MTrim(Mid(sentence, 7))
				Case eKeywordType.Local
					varString = UltraStrings.MTrim(Mid(sentence, 6))
				Case eKeywordType.Parameter
					varString = UltraStrings.MTrim(sentence)
			End Select

			Dim VariablesList As String() = UltraStrings.Parametrize(varString, True, False)
			For Each Item As String In VariablesList
				Dim NewKW As New KeyWord

				NewKW.Kind = Kind
				NewKW.DefinitionLine = line
				NewKW.Docs = Docs
				NewKW.Hidden = hidden

				Select Case Kind
					Case eKeywordType.Const
						NewKW.Declaration = "Const " + Item
					Case eKeywordType.Field
						NewKW.Declaration = "Field " + Item
					Case eKeywordType.Global
						NewKW.Declaration = "Global " + Item
					Case eKeywordType.Local
						NewKW.Declaration = "Local " + Item
					Case eKeywordType.Parameter
						NewKW.Declaration = Item
				End Select

				NewKW.ClosureLine = line
				NewKW.ModulePath = Stack.Peek.ModulePath
				NewKW.DefinitionFile = Stack.Peek.DefinitionFile

				If Stack.Count > 1 AndAlso Stack.Peek.Kind = eKeywordType.Class Then
					NewKW.Public = ClassPublic
				Else
					NewKW.Public = PublicOn
				End If


				' ParseVariable runs after ModulePath and DefinitionLine are set, because its
				' error messages and recorded errors use them.
				ParseVariable(NewKW, Item, True)

				If Stack.Peek.Children Is Nothing Then
					Stack.Peek.Children = New Generic.List(Of KeyWord)
				End If

				Stack.Peek.Children.Add(NewKW)

			Next

		End Sub

		''' <summary>
		''' Sentence is the text after the keyword. The part before "(" is parsed as the procedure's
		''' own "name:ReturnType", which defaults to Int. A bracket count over (), [] and {} that
		''' skips string literals then finds the end of the parameter list, and the text after it is
		''' checked for "abstract" and "property".
		''' </summary>
		Public Shared Sub ParseProcedure(ByVal sentence As String, ByVal line As Integer, ByVal Kind As eKeywordType)
			If Stack.Peek Is Nothing Then Exit Sub

			Dim FunkPos As Integer = 0
			While FunkPos < sentence.Length
				Dim c As Char = sentence(FunkPos)
				If c = "("c Then
					FunkPos += 1
					Exit While
				End If
				FunkPos += 1
			End While

			' When "(" is the first character, or the sentence has at most one character, the
			' whole sentence becomes the name and nothing more is parsed.
			If FunkPos - 1 < 1 Then
				Stack.Peek.Shortname = sentence
				Exit Sub
			End If


			ParseVariable(Stack.Peek, UltraStrings.MTrim(Left(sentence, FunkPos - 1)), True)
			If Stack.Peek.UnlexedReturns = "" Then
				Stack.Peek.UnlexedReturns = "Int"
			End If

			Dim pOpen As Integer = FunkPos
			Dim pCount As Integer = 1

			While FunkPos < sentence.Length
				Dim c As Char = sentence(FunkPos)
				If c = "("c Or c = "["c Or c = "{"c Then
					pCount += 1

				ElseIf c = ")"c Or c = "]"c Or c = "}"c Then
					pCount -= 1
					If pCount <= 0 Then
						FunkPos += 1
						Exit While
					End If

				ElseIf c = """"c Then
					While FunkPos < sentence.Length - 1
						FunkPos += 1
						If sentence(FunkPos) = """"c Then
							Exit While
						End If
					End While
				End If
				FunkPos += 1

			End While

			' In "Draw:Void(x:Int, y:Int) Abstract", pOpen is 10 and the scan ends at 23, so
			' Mid(11, 12) gives "x:Int, y:Int". The trailing " Abstract " then sets Abstract.
			Dim Parameters As String
			If FunkPos - pOpen - 1 >= 0 Then
				Parameters = Mid(sentence, pOpen + 1, FunkPos - pOpen - 1)
			Else
				Parameters = ""
			End If
			Dim trailingText As String = " " + UltraStrings.MTrim(Mid(sentence, FunkPos + 1)) + " "
			If trailingText.ToLowerInvariant().Contains(" abstract ") Then
				Stack.Peek.Abstract = True
			End If

			If trailingText.ToLowerInvariant().Contains(" property ") Then
				Stack.Peek.Property = True
			End If

			If Not Parameters = "" Then
				Dim PList() As String = UltraStrings.Parametrize(Parameters, True, False)
				If PList IsNot Nothing Then


					' A lone empty item counts as zero parameters. Each parameter entry is added
					' to both Parameters and Children.
					Stack.Peek.ParamCount = UBound(PList) + 1
					If UBound(PList) = 0 AndAlso PList(0) = "" Then
						Stack.Peek.ParamCount = 0
					End If

					For Each Item As String In PList
						Dim KW As New KeyWord
						KW.Kind = eKeywordType.Parameter
						KW.DefinitionLine = line
						KW.Declaration = Item
						KW.ClosureLine = line
						KW.ModulePath = Stack.Peek.ModulePath
						KW.DefinitionFile = Stack.Peek.DefinitionFile

						ParseVariable(KW, Item, True)

						If Stack.Peek.Parameters Is Nothing Then
							Stack.Peek.Parameters = New Generic.List(Of KeyWord)
						End If
						If Stack.Peek.Children Is Nothing Then
							Stack.Peek.Children = New Generic.List(Of KeyWord)
						End If
						Stack.Peek.Parameters.Add(KW)

						If Stack.Peek.Children IsNot Nothing AndAlso KW IsNot Nothing Then
							Stack.Peek.Children.Add(KW)
						End If
					Next
				End If
			Else
				' An empty parameter list leaves Parameters as Nothing, not as an empty list.
				Stack.Peek.Parameters = Nothing
			End If
		End Sub

		''' <summary>
		''' Decides whether an If needs an EndIf by reducing the condition to tokens. P is a
		''' bracketed group, L is an identifier or literal, and O is a reserved operator; Then, Not,
		''' Len and [..] groups are skipped. "If a = b Then c = 1" gives "LOLLOL", which contains
		''' "LL" and so is single-line, while "If a = b Then" gives "LOL".
		''' </summary>
		Public Shared Function IsMultilineIf(ByVal IfSentence As String) As Boolean
			IfSentence = UltraStrings.MTrim(IfSentence)
			' Mid from 3 drops the "If" itself.
			IfSentence = UltraStrings.MTrim(Mid(IfSentence, 3))
			IfSentence = UCase(IfSentence)

			Static LODOStack As New StringBuilder(80)
			LODOStack.Clear()

			Dim IsReservedWord =
				Function(ident As String) As Boolean
					' The token is wrapped in semicolons so that only whole entries of the list
					' match.
					Return InStr(";.;AND;OR;NOT;=;>;<;MOD;LEN;&;|;~;NEW;SGN;ASC;LEN;^;*;/;SHL;SHR;+;-;", ";" + UCase(UltraStrings.MTrim(ident)) + ";") > 0
				End Function

			Dim EmitToken =
				Sub(CurrentToken As StringBuilder)
					Dim MyToken As String = CurrentToken.ToString
					CurrentToken.Clear()
					MyToken = UltraStrings.MTrim(MyToken)
					If (Not MyToken = "") AndAlso
							(Not MyToken.StartsWith("[")) AndAlso
							(
								Not (MyToken = "not") AndAlso
								   Not (MyToken = "len") AndAlso
								   Not (MyToken = "Then") AndAlso
								   Not (MyToken = "then") AndAlso
								   Not (MyToken = "THEN") AndAlso
								   Not (MyToken = "Not") AndAlso
								   Not (MyToken = "Len") AndAlso
								   Not (MyToken = "NOT") AndAlso
								   Not (MyToken = "LEN")
							 ) Then
						' An emitted token is classed by its first character or by the reserved
						' list, and its letter is appended to the pattern.
						If MyToken.StartsWith("(") Then
							LODOStack.Append("P")
						ElseIf MyToken.StartsWith("""") Then
							LODOStack.Append("L")
						ElseIf IsReservedWord(MyToken) Then
							LODOStack.Append("O")
						Else
							LODOStack.Append("L")
						End If
					End If
				End Sub

			Dim QuotOpen As Boolean = False
			Dim ParenthesisOpen As Integer = 0
			Static TokenText As New StringBuilder(128)
			TokenText.Clear()
			For n = 0 To IfSentence.Length - 1
				Select Case IfSentence(n)
					' A string literal becomes a single token, emitted when its closing quote is
					' reached outside brackets.
					Case """"c
						If Not QuotOpen Then
							If ParenthesisOpen = 0 Then
								EmitToken(TokenText)
							End If
							QuotOpen = Not QuotOpen
						Else
							TokenText.Append(IfSentence(n))
							If ParenthesisOpen = 0 Then
								EmitToken(TokenText)
							End If
							QuotOpen = Not QuotOpen
							Continue For
						End If
				End Select
				If QuotOpen Then
					TokenText.Append(IfSentence(n))
					Continue For
				End If

				Select Case IfSentence(n)
					' An opening bracket at depth 0 first flushes the pending identifier, so
					' "Foo(x)" yields "Foo" and then the group, which becomes "LP".
					Case "("c, "["c, "{"c
						ParenthesisOpen += 1
						If ParenthesisOpen = 1 Then
							EmitToken(TokenText)
						End If
				End Select
				If ParenthesisOpen > 0 Then
					TokenText.Append(IfSentence(n))
					Select Case IfSentence(n)
						Case ")"c, "]"c, "}"c
							ParenthesisOpen -= 1
							If ParenthesisOpen = 0 Then
								EmitToken(TokenText)
							End If
					End Select
				Else

					Select Case IfSentence(n)
						' Identifier characters, type sigils and ":" build up a token, and a space
						' ends it. Any other character becomes a one-character token, so ">="
						' yields two O tokens, merged by the "OO" rule.
						Case "a"c To "z"c, "A"c To "Z"c, "_"c, "0"c To "9"c, """"c, "$"c, "%"c, "#"c, "@"c, "!"c, ":"c, "?"c
							TokenText.Append(IfSentence(n))
						Case " "c
							EmitToken(TokenText)
						Case Else
							EmitToken(TokenText)
							TokenText.Append(IfSentence(n))
							EmitToken(TokenText)
					End Select
				End If
			Next
			EmitToken(TokenText)

			Dim LODOString As String = LODOStack.ToString
			' "LP" (a call) collapses to L, runs of operators collapse to one O, and any remaining
			' group counts as L. Two adjacent values then mean a statement follows the condition.
			While InStr(LODOString, "LP") > 0
				LODOString = Replace(LODOString, "LP", "L")
			End While
			While InStr(LODOString, "OO") > 0
				LODOString = Replace(LODOString, "OO", "O")
			End While
			LODOString = LODOString.Replace("P", "L")

			Return InStr(LODOString, "LL") = 0

		End Function

		''' <summary>
		''' True when Expression begins with one of the given spellings, exactly as passed, and that
		''' spelling is followed by the end of the text or by a dot, space, "(", quote or "[".
		''' "If(x)" matches "If", while "Iffy" does not.
		''' </summary>
		Public Shared Function FirstWordIs(ByVal Expression As String, ByVal ParamArray words() As String) As Boolean
			For Each Item In words
				If Left(Expression, Len(Item)) = Item Then
					If Expression.Length > Item.Length Then
						Select Case CChar(Mid(Expression, Item.Length + 1, 1))
							Case "."c, " "c, "("c, """"c, "["c
								Return True
						End Select
					Else
						Return True
					End If
				End If
			Next
			Return False
		End Function
	End Class
End Namespace
