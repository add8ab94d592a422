''' <summary>
''' Turns source text into linked lists of Token objects. Tokenize works in two passes. The first is
''' a character scan that emits identifiers (optionally with type suffixes converted), decimal,
''' binary and hex numbers, string literals, operators, comments and whitespace; an inside_decl flag
''' and an angle-bracket depth keep &lt; and &gt; as single operators inside declarations. The
''' second walks the list, folds a leading dot into a number, attaches unary signs to numbers and
''' drops whitespace tokens. TokenizeIdentifiers is a lighter scan that returns only identifiers,
''' keeping its cursor, text and output in shared fields that Init resets on each call.
''' </summary>
Friend Class TokenizedParser
    ''' <summary>
    ''' symbol is given to characters no other case recognises and to a lone % that does not start a
    ''' binary number.
    ''' </summary>
    Enum TokenKind
        Number
        Literal
        Identifier
        [Operator]
        Comment
        EndSentence
        WhiteSpace
        symbol
    End Enum
    ''' <summary>
    ''' Tokens are mutable: the second pass of Tokenize rewrites the text and kind of existing
    ''' tokens in place rather than replacing nodes.
    ''' </summary>
    Public Class Token
        Public kind As TokenKind

        Public text As String

        Public Sub New(ByVal text As String, ByVal kind As TokenKind)
            Me.kind = kind
            Me.text = text
        End Sub

    End Class



    Private Shared Quotes As Boolean
    ''' <summary>
    ''' Cursor, source text and result list for TokenizeIdentifiers and its helpers; being Shared,
    ''' they hold one scan at a time and are valid only after Init.
    ''' </summary>
    Private Shared index As Integer = 0
    Private Shared txt As String = ""
    Private Shared Tokens As New LinkedList(Of Token)


    Private Shared InsideDecl As Boolean = False


    ''' <summary>
    ''' Collects only identifiers and skips everything else one character at a time, so "a1 + b"
    ''' yields "a1" and "b", and "9x" yields just "x" because the digit is skipped and x then starts
    ''' a new identifier.
    ''' </summary>
    Public Shared Function TokenizeIdentifiers(source As String) As LinkedList(Of Token)

        ' VB string equality treats Nothing and "" alike, so an empty source throws here as well.
        If source = Nothing Then Throw New Exception("Tried to arrange a null string!")

        Init(source)
        While Not EOL()
            Select Case Letter()
                Case "a"c To "z"c, "A"c To "Z"c, "_"c
                    ProcessIdent()
                Case Else
                    NextLetter()
            End Select
        End While

        Return Tokens

    End Function

    ''' <summary>
    ''' Called with index on a letter or underscore; consumes letters, digits and underscores and
    ''' leaves index on the first other character, which the main loop then examines itself.
    ''' </summary>
    Private Shared Sub ProcessIdent()
        Dim Start As Integer = index
        index += 1
        While Not EOL()
            Select Case Letter()
                Case "a"c To "z"c, "A"c To "Z"c, "_"c, "0"c To "9"c
                    index += 1
                Case Else
                    Exit While
            End Select
        End While
        Dim tk As Token = New Token(txt.Substring(Start, index - Start), TokenKind.Identifier)
        Tokens.AddLast(tk)
    End Sub

    Private Shared Function EOL() As Boolean
        Return index >= txt.Length
    End Function

    ''' <summary>
    ''' Precondition: EOL() is False, otherwise the indexer throws.
    ''' </summary>
    Private Shared Function Letter() As Char
        Return txt(index)
    End Function

    ''' <summary>
    ''' Always moves at least one character, then keeps skipping spaces, tabs and line breaks, so it
    ''' stops on the next non-blank character or at the end of the text.
    ''' </summary>
    Private Shared Sub NextLetter()
        While index < txt.Length
            index += 1
            If EOL() Then Exit Sub

            Select Case txt(index)
                Case " "c, vbTab, vbLf, vbCr
                Case Else
                    Exit Sub
            End Select
        End While
    End Sub

    ''' <summary>
    ''' TokenizeIdentifiers keeps all scan state in shared fields; this resets them at the start of
    ''' every call.
    ''' </summary>
    Private Shared Sub Init(source As String)
        Tokens = New LinkedList(Of Token)
        index = 0
        txt = source
        InsideDecl = False
        Quotes = False
    End Sub

    ''' <summary>
    ''' Every case in the scan leaves x on the last character it consumed, because x += 1 at the
    ''' bottom of the loop moves past it; cases that stop on a character they don't own step x back
    ''' by one.
    ''' </summary>
    Public Shared Function Tokenize(txtStream As String) As LinkedList(Of Token)

        Dim x As Integer = 0
        Dim tkns As New LinkedList(Of Token)
        ' Set by New/Extends/Implements and by ":", and cleared by "=", ";", a number, most other
        ' operators and a top-level comma; while set, "<" and ">" never combine, so in
        ' "a:List<Int>=1" the ">" and "=" stay separate tokens.
        Dim inside_decl As Boolean = False

        ' Depth of unmatched "<" inside a declaration, so that a comma inside "Map<String,Int>"
        ' does not end the declaration.
        Dim parenthesis As Integer = 0
        While x < txtStream.Length

            Select Case txtStream.Chars(x)
                Case "a"c To "z"c, "A"c To "Z"c, "_"c

                    Dim identEnded As Boolean = False
                    Dim typeSuffix As String = ""
                    Dim oldsx As Integer = x
                    ' identEnded only ends the scan. It is set on the first character that is not a
                    ' letter, digit or underscore.
                    While x < txtStream.Length AndAlso Not identEnded
                        If Not IsAValidIdentifierChar(txtStream.Chars(x)) Then
                            identEnded = True
                            ' Only $ % # ? count as type suffixes; any other stopping character
                            ' leaves typeSuffix empty.
                            If txtStream.Chars(x) = "$"c Then
                                'String
                                If CBool(Preferences.Prefs.Page("Monkey").Value("ConvertTypes", True)) Then
                                    ' With the Monkey page's ConvertTypes preference on, the
                                    ' suffix becomes a type annotation, so "Name$" gives
                                    ' "Name:String"; otherwise the raw suffix character is kept.
                                    typeSuffix = ":String"
                                Else
                                    typeSuffix = "$"
                                End If
                            ElseIf txtStream.Chars(x) = "%"c Then
                                'Integer
                                If CBool(Preferences.Prefs.Page("Monkey").Value("ConvertTypes", True)) Then
                                    typeSuffix = ":Int"
                                Else
                                    typeSuffix = "%"
                                End If
                            ElseIf txtStream.Chars(x) = "#"c Then
                                'Float
                                If CBool(Preferences.Prefs.Page("Monkey").Value("ConvertTypes", True)) Then
                                    typeSuffix = ":Float"
                                Else
                                    typeSuffix = "#"
                                End If
                            ElseIf txtStream.Chars(x) = "?"c Then
                                'Bool
                                If CBool(Preferences.Prefs.Page("Monkey").Value("ConvertTypes", True)) Then
                                    typeSuffix = ":Bool"
                                Else
                                    typeSuffix = "?"
                                End If
                            End If
                        Else
                            x += 1
                        End If
                    End While
                    ' Mid is 1-based, hence oldsx + 1; for "Name$" oldsx = 0 and x = 4, giving
                    ' "Name" followed by the suffix.
                    Dim lbl As String = Mid(txtStream, oldsx + 1, x - oldsx) & typeSuffix

                    Dim add As New Token(lbl, TokenKind.Identifier)

                    Select Case lbl
                        ' Only these three casings are matched; each starts a declaration context
                        ' with zero bracket depth.
                        Case "new", "extends", "implements", "New", "Extends", "Implements", "NEW", "EXTENDS", "IMPLEMENTS"
                            inside_decl = True
                            parenthesis = 0
                    End Select

                    ' Relabels and/or/not/shr/shl/mod as Operator in place; the Boolean result is
                    ' not needed here.
                    IsATextualOperator(add)

                    tkns.AddLast(add)

                    ' With a suffix, x stays on the suffix character so the loop's increment
                    ' consumes it; without one, x steps back so the stopping character is scanned
                    ' by its own case.
                    If typeSuffix = "" Then
                        x -= 1
                    End If
                Case "0"c To "9"c, "%"c
                    ' A % starts a binary number only when the next character is 0 or 1; otherwise
                    ' it becomes a one-character symbol, and Exit Select still lets the loop's
                    ' increment move past it.
                    If txtStream.Chars(x) = "%"c AndAlso Not (x + 1 < txtStream.Length AndAlso (txtStream.Chars(x + 1) = "0"c Or txtStream.Chars(x + 1) = "1"c)) Then
                        Dim sym As New Token(txtStream.Substring(x, 1), TokenKind.symbol)
                        tkns.AddLast(sym)
                        Exit Select
                    End If
                    ' punt records a decimal point, expo an exponent letter and expon a minus sign
                    ' after that letter, each allowed once per number.
                    Dim brk As Boolean = False
                    Dim punt As Boolean = False
                    Dim expo As Boolean = False
                    Dim expon As Boolean = False
                    brk = False
                    Dim start As Integer = x
                    While x < txtStream.Length AndAlso Not brk
                        If txtStream.Chars(x) >= "0"c AndAlso txtStream.Chars(x) <= "9"c Then
                            x += 1
                        Else
                            If txtStream.Chars(x) = "."c Then
                                ' A second decimal point ends the number.
                                If punt Then
                                    brk = True
                                Else
                                    punt = True
                                    x += 1
                                    If x < txtStream.Length Then
                                        ' A dot followed by another dot is the ".." operator, not
                                        ' a decimal point: for "1..5" x goes back to the first
                                        ' dot, so the number is "1" and ".." is scanned next.
                                        If txtStream.Chars(x) = "."c Then
                                            x -= 1
                                            punt = False
                                            brk = True
                                        End If
                                    End If
                                End If
                            ElseIf (txtStream(x) = "e"c Or txtStream.Chars(x) = "E"c) And expo = False Then
                                expo = True
                                x += 1
                            Else
                                If txtStream.Chars(x) = "-"c Then
                                    ' A minus counts as part of the number only directly after
                                    ' e/E, and only once.
                                    If txtStream(x - 1) = "e"c OrElse txtStream(x - 1) = "E"c Then
                                        If expon = False Then
                                            x += 1
                                            expon = True
                                            Continue While
                                        End If
                                    End If
                                End If
                                ' % is accepted only as the first character, which lets "%101"
                                ' scan as one number.
                                If txtStream.Chars(x) = "%"c And x = start Then
                                    x += 1
                                Else
                                    brk = True
                                End If
                            End If
                        End If
                        ' Any number cancels a pending declaration context.
                        inside_decl = False
                    End While

                    ' Uppercasing makes "1e5" and "1E5" produce the same text; x then steps back
                    ' from the first character after the number.
                    Dim numberToken As New Token(txtStream.Substring(start, x - start).ToUpperInvariant, TokenKind.Number)
                    tkns.AddLast(numberToken)
                    x -= 1
                ' The token keeps the $ and runs over every following letter or digit; a $ right
                ' after an identifier never gets here, because the identifier case takes it as a
                ' type suffix.
                Case "$"c 'Hex Numbers
                    Dim brk As Boolean = False
                    brk = False
                    Dim start As Integer = x
                    x += 1
                    While x < txtStream.Length AndAlso Not brk
                        If (txtStream.Chars(x) >= "0"c AndAlso txtStream.Chars(x) <= "9"c) OrElse (txtStream.Chars(x) >= "A"c AndAlso txtStream.Chars(x) <= "Z"c) OrElse (txtStream.Chars(x) >= "a"c AndAlso txtStream.Chars(x) <= "z"c) Then
                            x += 1
                        Else
                            brk = True
                        End If
                    End While
                    Dim res As String = txtStream.Substring(start, x - start)

                    Dim kw As New Token(res, TokenKind.Number)
                    tkns.AddLast(kw)
                    x -= 1

                ' There is no escape handling: the literal ends at the next double quote, and the
                ' token includes both quotes.
                Case """"c 'String
                    Dim is_end_quote As Boolean = False
                    Dim start As Integer = x
                    x += 1
                    While x < txtStream.Length AndAlso Not is_end_quote
                        If txtStream.Chars(x) = """"c Then
                            is_end_quote = True
                        Else
                            x += 1
                        End If
                    End While
                    ' Unterminated literal: x goes back to the last character, so for '"ab' the
                    ' token is the whole remaining text, length x - start + 1 = 3.
                    If Not is_end_quote Then
                        x -= 1
                    End If
                    Dim tkn As New Token(txtStream.Substring(start, x - start + 1), TokenKind.Literal)
                    tkns.AddLast(tkn)
                ' Line breaks produce no token.
                Case vbCr, vbLf

                ' A semicolon ends the statement and any declaration context.
                Case ";"c
                    Dim tkn As New Token(";", TokenKind.EndSentence)
                    tkns.AddLast(tkn)
                    inside_decl = False
                    parenthesis = 0
                Case "+"c, "-"c, "*"c, "/"c, "^"c, "&"c, "|"c, ">"c, "<"c, "="c, "("c, ")"c, "["c, "]"c, "."c, ","c, "~"c, ":"c 'ops
                    Select Case txtStream.Chars(x)
                        Case "."c
                            ' x < Length - 1 guards the look-ahead; ".." is emitted as one
                            ' operator and x moves onto the second dot.
                            If x < txtStream.Length AndAlso x < txtStream.Length - 1 AndAlso txtStream.Chars(x + 1) = "."c Then
                                Dim tkn As New Token(txtStream.Substring(x, 2), TokenKind.Operator)
                                tkns.AddLast(tkn)
                                x += 1
                            Else
                                Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                                tkns.AddLast(tkn)
                            End If
                        Case "<"c
                            ' "<>" and "<=" combine only outside declarations; inside one, a lone
                            ' "<" opens a generic bracket level.
                            If x < txtStream.Length AndAlso x < txtStream.Length - 1 AndAlso (txtStream.Chars(x + 1) = ">" OrElse txtStream.Chars(x + 1) = "=") AndAlso Not inside_decl Then
                                Dim tkn As New Token(txtStream.Substring(x, 2), TokenKind.Operator)
                                tkns.AddLast(tkn)
                                x += 1
                            Else
                                Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                                tkns.AddLast(tkn)
                                If inside_decl Then
                                    parenthesis += 1
                                End If
                            End If
                        Case ">"c
                            ' Mirrors the "<" case: "><" and ">=" combine only outside
                            ' declarations, and inside one a lone ">" closes a bracket level.
                            If x < txtStream.Length AndAlso x < txtStream.Length - 1 AndAlso (txtStream.Chars(x + 1) = "<" OrElse txtStream.Chars(x + 1) = "=") AndAlso Not inside_decl Then
                                Dim tkn As New Token(txtStream.Substring(x, 2), TokenKind.Operator)
                                tkns.AddLast(tkn)
                                x += 1
                            Else
                                Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                                tkns.AddLast(tkn)
                                If inside_decl Then
                                    parenthesis -= 1
                                End If
                            End If
                        Case "="c
                            ' An initializer follows, so the declaration context and depth are
                            ' cleared.
                            inside_decl = False
                            Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                            parenthesis = 0
                            tkns.AddLast(tkn)
                        Case ":"c
                            ' A colon begins a type annotation such as "a:List<Int>", so the
                            ' brackets that follow count as generic brackets.
                            inside_decl = True
                            Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                            tkns.AddLast(tkn)
                        Case ","c
                            ' Only a comma outside all generic brackets ends the declaration
                            ' context.
                            If inside_decl AndAlso parenthesis = 0 Then
                                inside_decl = False
                            End If
                            Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                            tkns.AddLast(tkn)
                        Case Else
                            Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.Operator)
                            tkns.AddLast(tkn)
                            ' Any other operator, including parentheses and brackets, ends the
                            ' declaration context.
                            inside_decl = False
                    End Select
                ' A run of blanks becomes a WhiteSpace token, or a Comment token if a quote
                ' appears in it; on any other character x steps back so that character is
                ' rescanned.
                Case " "c, vbTab 'whitespaces
                    Dim brk As Boolean = False
                    Dim start As Integer = x
                    Dim spaceKind As TokenKind = TokenKind.WhiteSpace
                    While Not brk And x < txtStream.Length
                        Select Case txtStream.Chars(x)
                            Case vbTab, " "c
                                x += 1
                            ' The comment token runs from the first blank to the end of the line,
                            ' and keeps the leading blanks. RTrim then
                            ' drops trailing spaces.
                            Case "'"c
                                'Monkey comment... Man! Inside Whitespaces?!
                                x = txtStream.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}, x)
                                ' IndexOfAny returns -1 when no line break follows, so the comment
                                ' then runs to the end of the text; otherwise x rests on the
                                ' break, which the loop's increment skips.
                                If x < 0 Then x = txtStream.Length
                                spaceKind = TokenKind.Comment
                                brk = True
                            Case Else
                                x -= 1
                                brk = True
                        End Select
                    End While
                    Dim tkn As New Token(txtStream.Substring(start, x - start), spaceKind)
                    ' RTrim removes only trailing spaces from the comment text.
                    If spaceKind = TokenKind.Comment Then tkn.text = RTrim(tkn.text)
                    tkns.AddLast(tkn)
                ' A comment starting with no blanks before it runs up to, but not including, the
                ' line break.
                Case "'"c
                    Dim lineEnded As Boolean = False
                    Dim start As Integer = x
                    x += 1
                    While x < txtStream.Length AndAlso Not lineEnded
                        If txtStream.Chars(x) = vbCr OrElse txtStream.Chars(x) = vbLf Then
                            lineEnded = True
                        Else
                            x += 1
                        End If
                    End While
                    Dim tkn As New Token(txtStream.Substring(start, x - start), TokenKind.Comment)
                    tkns.AddLast(tkn)
                Case Else
                    ' Any unrecognised character, for example "@", becomes a one-character symbol
                    ' token.
                    Dim tkn As New Token(txtStream.Substring(x, 1), TokenKind.symbol)
                    tkns.AddLast(tkn)
            End Select
            x += 1
        End While

        ' The walk below starts by dereferencing tkns.First, so an empty list must return before
        ' it.
        If tkns.Count = 0 Then Return tkns

        'Fase 3 - Joining Negative Numbers
        Dim current As LinkedListNode(Of TokenizedParser.Token) = tkns.First

        Do
            ' put stays True when current should move on; it is False when current was already
            ' moved or when the same number must be rechecked after a sign was removed.
            Dim put As Boolean = True
            Dim envelope As TokenizedParser.Token = current.Value

            Select Case envelope.kind
                Case TokenizedParser.TokenKind.[Operator] 'Support for Numbers starting with a comma
                    ' Folds ".5" into the number "0.5", but only when the following number has no
                    ' decimal point of its own.
                    If envelope.text = "." Then
                        Dim following As LinkedListNode(Of TokenizedParser.Token) = current.Next
                        If following IsNot Nothing Then
                            If following.Value.kind = TokenizedParser.TokenKind.Number Then
                                If Not following.Value.text.Contains(".") Then
                                    envelope.text = "0" & envelope.text & following.Value.text
                                    envelope.kind = TokenizedParser.TokenKind.Number
                                    tkns.Remove(following)
                                End If
                            End If
                        End If
                    End If
                Case TokenizedParser.TokenKind.Number 'Support for negative values
                    ' Earlier WhiteSpace tokens are already gone by the time a number is reached,
                    ' so previous is the real neighbour: in "3 - 2" the minus follows the number 3
                    ' and stays binary.
                    Dim previous As LinkedListNode(Of TokenizedParser.Token) = current.Previous
                    If previous IsNot Nothing Then
                        'if previous = operator 
                        If previous.Value.kind = TokenizedParser.TokenKind.[Operator] Then

                            Dim before_sign As LinkedListNode(Of TokenizedParser.Token) = previous.Previous
                            ' AndAlso binds tighter than OrElse, so a sign counts as unary only
                            ' after +, -, * or /, or at the very start of the list; after "(" it
                            ' stays separate.
                            If before_sign IsNot Nothing AndAlso _
                             before_sign.Value.kind = TokenizedParser.TokenKind.[Operator] AndAlso (before_sign.Value.text = "+" Or before_sign.Value.text = "-" Or before_sign.Value.text = "*" Or before_sign.Value.text = "/") OrElse _
                             before_sign Is Nothing Then 'or with nothing before it (start of the stream)
                                If previous.Value.text = "-" Then 'If sign == "-"
                                    'Add '-' to the number
                                    If envelope.text(0) <> "-"c Then
                                        envelope.text = "-" & envelope.text
                                    Else
                                        ' Recheck loop example: for "--5" the first pass makes
                                        ' "-5" and removes one "-"; the recheck finds the other
                                        ' "-" at the start, strips the sign back to "5" and
                                        ' removes it.
                                        envelope.text = Mid(envelope.text, 2)
                                    End If
                                    'Remove sign
                                    tkns.Remove(previous)
                                    put = False
                                ElseIf previous.Value.text = "+" Then
                                    'Remove sign
                                    tkns.Remove(previous)
                                    put = False
                                End If
                            End If
                        End If
                    End If
                Case TokenizedParser.TokenKind.WhiteSpace
                    Dim nextO As LinkedListNode(Of TokenizedParser.Token) = current.Next
                    ' Whitespace is discarded, and current moves to the node that followed it.
                    tkns.Remove(current)
                    current = nextO
                    put = False
                Case Else
                    put = True
            End Select

            If put Then current = current.Next

        Loop While (current IsNot Nothing)

        Return tkns
    End Function

    Friend Shared Function IsAValidIdentifierChar(ByVal character As Char) As Boolean
        ' Only ASCII letters, digits and underscore qualify.
        If (character >= "a"c And character <= "z"c) Or (character >= "A"c And character <= "Z"c) Or character = "_"c Or (character >= "0"c And character <= "9"c) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches case-insensitively and changes the token's kind in place, returning whether it did.
    ''' </summary>
    Friend Shared Function IsATextualOperator(token As TokenizedParser.Token) As Boolean
        Select Case token.text.ToLowerInvariant()
            Case "and", "or", "not", "shr", "shl", "mod"
                token.kind = TokenKind.[Operator]
                Return True
        End Select
        Return False
    End Function
End Class
