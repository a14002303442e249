''' <summary>
''' Evaluates an arithmetic and logical expression given as text, returning its numeric value and
''' showing a message box on the first syntax error. e_eval sets up the state and then calls e_prs.
''' e_prs parses by precedence climbing, pulling tokens one at a time from e_nxt, calling itself for
''' each operand, calling e_function for a named function and calling e_match for a required token.
''' All routines share the module fields for the remaining text, the current token, its spelling and
''' the error flag, so only one evaluation can be in progress at a time.
''' </summary>
Module modEvaluationExpression
    ''' <summary>
    ''' e_input, e_tok and e_spelling are all String. e_error stores Boolean values as an Integer, 0
    ''' for no error and -1 once one has been reported, and every routine checks it so that only the
    ''' first problem produces a message.
    ''' </summary>
    Dim e_input, e_tok, e_spelling As String, e_error As Integer

    ''' <summary>
    ''' Returns -1 when the whole text parsed and 0 otherwise, because the result is Not applied to
    ''' the 0 or -1 flag. Value is written even on failure. Text left over after a complete
    ''' expression, as in "1 2", is a syntax error.
    ''' </summary>
    Public Function e_eval(ByVal s As String, ByRef Value As Double) As Integer
        e_error = False
        e_input = s
        e_nxt()
        Value = e_prs()
        If (e_tok <> "") And Not (e_error) Then
            MsgBox("syntax error, token = '" + e_spelling + "'")
            e_error = True
        End If
        e_eval = Not (e_error)
    End Function
    '------------------------------------------------------------------------------
    Function e_prs(Optional ByVal p As Integer = 1) As Double
        'recursive descent parser
        'precedence from 13 (highest) to 1 (lowest)
        'based on VB precedence values:
        'multiplicative  *    /    \    mod                  precedence 10,9,8
        'additive        +    -                             precedence 7
        'relational      =    <>   <    >    <=   >=         precedence 6
        'logical         not                                precedence 6.5
        '                and  or   xor  eqv  imp            precedence 5,4,3,2,1
        Dim q As Double
        ' p is the lowest precedence this call may consume, and each right side is parsed one
        ' level higher, so equal-rank operators group to the left. For 1+2*3, the outer call reads
        ' 1, sees + and calls e_prs(8), which reads 2, takes * and 3 and returns 6, so the result
        ' is 7.
        If e_tok = "num" Then
            q = Val(e_spelling)
            e_nxt()
        ElseIf e_tok = "-" Then 'unary minus
            e_nxt()
            ' The operand is parsed at level 11, so a following ^ binds first: -2^2 gives -(2^2) =
            ' -4.
            q = -e_prs(11)
        ElseIf e_tok = "not" Then 'not
            ' The operand is parsed at level 6, so a comparison is included: in "not 1 = 2", the
            ' comparison 1 = 2 gives 0, and Not 0 is -1.
            e_nxt()
            'logical operators are rounded to long
            q = Not CLng(e_prs(6))
        ElseIf e_tok = "(" Then   'sub-expression
            e_nxt()
            q = e_prs()
            e_match(")")
        ElseIf e_tok = "id" Then  'function
            ' A name is accepted only as a one-argument call in parentheses. A bare name fails in
            ' e_match.
            Dim F As String = e_spelling
            e_nxt()
            e_match("(")
            q = e_prs()
            e_match(")")
            q = e_function(F, q)
        ElseIf Not (e_error) Then
            MsgBox("syntax error, token = '" + e_spelling + "'")
            e_error = True
        End If
        Do While Not (e_error)
            If p <= 11 And e_tok = "^" Then
                e_nxt()
                q = q ^ e_prs(12)
            ElseIf p <= 10 And e_tok = "*" Then
                e_nxt()
                q = q * e_prs(11)
            ElseIf p <= 10 And e_tok = "/" Then
                e_nxt()
                q = q / e_prs(11)
            ElseIf p <= 9 And e_tok = "\" Then
                e_nxt()
                ' CLng rounds both sides with halves going to the even number, so 7.5\2 becomes
                ' 8\2 = 4.
                q = CLng(q) \ CLng(e_prs(10))
            ElseIf p <= 8 And e_tok = "mod" Then
                e_nxt()
                q = q Mod e_prs(9)
            ElseIf p <= 7 And e_tok = "+" Then
                e_nxt()
                q = q + e_prs(8)
            ElseIf p <= 7 And e_tok = "-" Then
                e_nxt()
                q = q - e_prs(8)
            ElseIf p <= 6 And e_tok = "=" Then
                e_nxt()
                ' Each comparison stores a Boolean in a Double, giving -1 for true and 0 for
                ' false, so 3<4 yields -1.
                q = q = e_prs(7)
            ElseIf p <= 6 And e_tok = "<" Then
                e_nxt()
                q = q < e_prs(7)
            ElseIf p <= 6 And e_tok = ">" Then
                e_nxt()
                q = q > e_prs(7)
            ElseIf p <= 6 And e_tok = "<>" Then
                e_nxt()
                q = q <> e_prs(7)
            ElseIf p <= 6 And e_tok = "<=" Then
                e_nxt()
                q = q <= e_prs(7)
            ElseIf p <= 6 And e_tok = ">=" Then
                e_nxt()
                q = q >= e_prs(7)
            ElseIf p <= 5 And e_tok = "and" Then
                e_nxt()
                q = CLng(q) And CLng(e_prs(6))
            ElseIf p <= 4 And e_tok = "or" Then
                e_nxt()
                q = CLng(q) Or CLng(e_prs(5))
            ElseIf p <= 3 And e_tok = "xor" Then
                e_nxt()
                q = CLng(q) Xor CLng(e_prs(4))
            ElseIf p <= 2 And e_tok = "eqv" Then
                e_nxt()
                q = q = e_prs(3)
            ElseIf p <= 1 And e_tok = "imp" Then
                e_nxt()
                ' Computed as (Not a) Or b on rounded values, so 0 imp x always gives -1.
                q = Not CLng(q) Or CLng(e_prs(2))
            Else
                Exit Do
            End If
        Loop
        e_prs = q
    End Function
    '------------------------------------------------------------------------------
    Public Function e_function(ByVal fun As String, ByVal arg As Double) As Double
        Dim q As Double
        ' Names are matched without regard to case. An unknown name leaves the result 0 and sets
        ' the error flag.
        Select Case LCase(fun)
            Case "abs"
                q = Math.Abs(arg)
            Case "atn"
                q = Math.Atan(arg)
            Case "cos"
                q = Math.Cos(arg)
            Case "exp"
                q = Math.Exp(arg)
            Case "fix"
                q = Fix(arg)
            Case "int"
                q = Int(arg)
            Case "log"
                q = Math.Log(arg)
            Case "rnd"
                q = Rnd(arg)
            Case "sgn"
                q = Math.Sign(arg)
            Case "sin"
                q = Math.Sin(arg)
            Case "sqr"
                q = Math.Sqrt(arg)
            Case "tan"
                q = Math.Tan(arg)
            Case "ceiling"
                q = roundUp(arg)
            Case Else
                If Not e_error Then
                    MsgBox("undefined function '" & fun & "'")
                    e_error = True
                End If
        End Select
        e_function = q
    End Function
    '------------------------------------------------------------------------------
    Public Sub e_nxt()
        Dim t As String
        Dim more As Integer
        Dim b As Integer
        'skip whitespace
        e_tok = "" : e_spelling = ""
        ' Left on empty input returns "", which ends this loop and leaves e_tok empty, the marker
        ' for end of input.
        Do
            t = Left(e_input, 1)
            e_input = Mid(e_input, 2)
        Loop While t = " " Or t = vbTab Or t = vbCr Or t = vbLf
        'get number
        Select Case LCase(t)
            Case "0" To "9", "."
                e_tok = "num"
                Do
                    e_spelling = e_spelling & t
                    t = Left(e_input, 1)
                    e_input = Mid(e_input, 2)
                Loop While (t >= "0" And t <= "9") Or t = "."
                ' The first character that does not belong to the number is put back on the input.
                ' Dots are accepted anywhere, so 1.2.3 becomes one token that Val reads as 1.2.
                e_input = t & e_input
            Case "a" To "z", "_"
                e_tok = "id"
                Do
                    e_spelling = e_spelling & t
                    t = LCase(Left(e_input, 1))
                    e_input = Mid(e_input, 2)
                    more = (t >= "a" And t <= "z")
                    more = more Or t = "_" Or (t >= "0" And t <= "9")
                Loop While more
                e_input = t & e_input
                'check whether this is a keyword
                b = True
                ' Keywords become their own lowercase token. Any other name stays an id whose
                ' spelling keeps the case of its first letter.
                Select Case LCase(e_spelling)
                    Case "and", "eqv", "imp", "mod", "not", "or", "xor"
                    Case Else
                        b = False
                End Select
                If b Then e_tok = LCase(e_spelling)
            Case "<", ">"
                e_tok = t
                t = Left(e_input, 1)
                ' Looks one character ahead, and that character is consumed only when it joins the
                ' operator.
                If t = "=" Or t = ">" Then
                    e_tok = e_tok & t
                    e_input = Mid(e_input, 2)
                End If
            Case Else
                e_tok = t
        End Select
        If e_spelling = "" Then e_spelling = e_tok
    End Sub
    '------------------------------------------------------------------------------
    Public Sub e_match(ByVal token As String)
        If Not (e_error) And e_tok <> token Then
            'error
            MsgBox("expected " + token + _
            ", got '" + e_spelling + "'")
            e_error = True
        End If
        e_nxt()
    End Sub
    ''' <summary>
    ''' Returns the smallest whole number not less than the value: 2.3 gives 3, 4 stays 4, -2.3
    ''' gives -2 and 1.5E+20 stays 1.5E+20. The result does not depend on the current culture.
    ''' </summary>
    Public Function roundUp(ByVal dblValue As Double) As Double
        roundUp = Math.Ceiling(dblValue)
    End Function

End Module
