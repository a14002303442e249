' Part of the RALNETEC.DataAccess stand-in: rewrites only the T-SQL forms that PostgreSQL can't take
' and the project's SQL uses: TOP n, [name], ISNULL(, CONVERT(type, x[, style]), the unit word of
' DATEDIFF/DATEADD, EXEC proc args, N'..', T-SQL type names in casts, DELETE without FROM, a DELETE run on
' after a statement, a batch's DECLAREd @variables, a batch IF (cond) BEGIN ... END as a DO block, a number
' run into the next word ("5AND"), alias.column in the ORDER BY after a UNION, and LIKE as ILIKE (SQL Server's
' default collation ignores case), and Oracle's ROWNUM as row_number() OVER (). String literals are left alone.
' db..Table names table Table of database db: where db is the database connected to, its own dbo.Table; any other
' name, the table of a schema of that name in the same database (PostgreSQL reaches no other database).
' What PostgreSQL can take as it is (getdate(), len(), a + operator for text, ...) lives in src/Database.
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

Namespace RALNETEC.DataAccess

    Friend Module TSqlRewrite

        ' Simple replacements, applied in order outside string literals.
        Private ReadOnly mobjRules As String(,) = {
            {"(?<![\w.$@#\[""\x01])(\d+(?:\.\d+)?)(?=[A-DF-Za-df-z_]|[eE](?![+-]?\d))", "$1 "},
            {"\b(DATEDIFF|DATEADD)\s*\(\s*([A-Za-z]+)\s*,", "$1('$2',"},
            {"\[([A-Za-z_][A-Za-z0-9_$#]*)\]", "$1"},
            {"\[([^\]\x01]+)\]", """$1"""},
            {"\bAS\s+DATETIME\b", "AS timestamp"},
            {"\bAS\s+(SMALLDATETIME|DATETIME2)\b", "AS timestamp"},
            {"\bAS\s+TINYINT\b", "AS smallint"},
            {"\bAS\s+BIT\b", "AS smallint"},
            {"\bAS\s+NVARCHAR\b", "AS varchar"},
            {"\bAS\s+N?VARCHAR\s*\(\s*MAX\s*\)", "AS text"},
            {"\bAS\s+MONEY\b", "AS numeric"},
            {"\bAS\s+FLOAT\b", "AS float8"},
            {"\bDELETE\s+(?!FROM\b)(?=[A-Za-z_])", "DELETE FROM "},
            {"(?<=[\w)\x01])(?<!\b(?:BEGIN|ELSE|THEN))\s+(?=DELETE\s+FROM\b)", "; "},
            {"\bLIKE\b", "ILIKE"},
            {"\bROWNUM\b", "row_number() OVER ()"},
            {"^\s*IF\b\s*([\s\S]+?)\s+BEGIN\s+([\s\S]+?);?\s*END\s*;?\s*$", "DO $$$$ BEGIN IF $1 THEN $2; END IF; END $$$$"},
            {"(?<=\bUNION\b[\s\S]*\bORDER\s+BY\b(?:[^()\x01""]|""[^""]*"")*)\b[A-Za-z_]\w*\.(?=[A-Za-z_])", ""}
        }

        ' CONVERT styles as PostgreSQL formats.
        Private ReadOnly mobjStyles As New Dictionary(Of String, String) From {
            {"100", "Mon DD YYYY HH12:MIAM"}, {"101", "MM/DD/YYYY"}, {"102", "YYYY.MM.DD"}, {"103", "DD/MM/YYYY"},
            {"104", "DD.MM.YYYY"}, {"105", "DD-MM-YYYY"}, {"106", "DD Mon YYYY"}, {"107", "Mon DD, YYYY"},
            {"108", "HH24:MI:SS"}, {"110", "MM-DD-YYYY"}, {"111", "YYYY/MM/DD"}, {"112", "YYYYMMDD"},
            {"120", "YYYY-MM-DD HH24:MI:SS"}, {"121", "YYYY-MM-DD HH24:MI:SS.MS"}}

        ''' <summary>A quoted literal, N'..' or '..' (group 1 without its N).</summary>
        Friend ReadOnly mobjLiteral As New Regex("(?:(?<![A-Za-z0-9_])[Nn])?('(?:[^']|'')*')")

        Public Function Rewrite(ByVal psSQL As String, Optional ByVal psDatabase As String = "") As String
            Dim lobjLiterals As New List(Of String)
            ' Every literal is set aside as \x01n\x01, N'..' as the plain '..' (a literal 'N' keeps its N).
            Dim lsSQL As String = mobjLiteral.Replace(psSQL, Function(m)
                                                              lobjLiterals.Add(m.Groups(1).Value)
                                                              Return ChrW(1) & (lobjLiterals.Count - 1) & ChrW(1)
                                                          End Function)
            lsSQL = InlineVariables(lsSQL)
            For liRule As Integer = 0 To mobjRules.GetLength(0) - 1
                lsSQL = Regex.Replace(lsSQL, mobjRules(liRule, 0), mobjRules(liRule, 1), RegexOptions.IgnoreCase)
            Next
            lsSQL = Regex.Replace(lsSQL, "\b([A-Za-z_]\w*)\.\.(?=[A-Za-z_])", Function(m) If(String.Equals(m.Groups(1).Value, psDatabase, StringComparison.OrdinalIgnoreCase), "dbo.", m.Groups(1).Value & "."))
            lsSQL = RewriteConvert(lsSQL, lobjLiterals)
            lsSQL = RewriteIsNull(lsSQL)
            ' A text literal as a column alias (AS 'ID') is a quoted name.
            lsSQL = Regex.Replace(lsSQL, "\bAS\s+\x01(\d+)\x01", Function(m) "AS """ & lobjLiterals(CInt(m.Groups(1).Value)).Trim("'"c) & """", RegexOptions.IgnoreCase)
            lsSQL = RewriteTop(lsSQL)
            lsSQL = Regex.Replace(lsSQL, "^\s*EXEC(?:UTE)?\s+([A-Za-z0-9_.$]+)\s*(.*?)\s*;?\s*$", _
                                  Function(m) "SELECT * FROM " & m.Groups(1).Value & "(" & Regex.Replace(m.Groups(2).Value, "@(\w+)\s*=", "$1 =>") & ")", _
                                  RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return Regex.Replace(lsSQL, ChrW(1) & "(\d+)" & ChrW(1), Function(m) lobjLiterals(CInt(m.Groups(1).Value)))
        End Function

        ''' <summary>Index of the ')' that closes the '(' before piStart, or -1.</summary>
        Private Function CloseParen(ByVal psSQL As String, ByVal piStart As Integer) As Integer
            Dim liDepth As Integer = 0
            For liIndex As Integer = piStart To psSQL.Length - 1
                Select Case psSQL(liIndex)
                    Case "("c : liDepth += 1
                    Case ")"c
                        If liDepth = 0 Then Return liIndex
                        liDepth -= 1
                End Select
            Next
            Return -1
        End Function

        ''' <summary>Splits the arguments between piStart and piEnd at top-level commas.</summary>
        Private Function SplitArgs(ByVal psText As String) As List(Of String)
            Dim lobjArgs As New List(Of String)
            Dim liDepth As Integer = 0, liFrom As Integer = 0
            For liIndex As Integer = 0 To psText.Length - 1
                Select Case psText(liIndex)
                    Case "("c : liDepth += 1
                    Case ")"c : liDepth -= 1
                    Case ","c
                        If liDepth = 0 Then lobjArgs.Add(psText.Substring(liFrom, liIndex - liFrom).Trim()) : liFrom = liIndex + 1
                End Select
            Next
            lobjArgs.Add(psText.Substring(liFrom).Trim())
            Return lobjArgs
        End Function

        ''' <summary>A batch's DECLAREd @variables: each SET @v = x or SELECT @v = x FROM ... is dropped and
        ''' its value, as a sub-query, stands where @v is read after it.</summary>
        Private Function InlineVariables(ByVal psSQL As String) As String
            Dim lobjValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each lobjDeclare As Match In Regex.Matches(psSQL, "\bDECLARE\s+@(\w+)\s+(?:AS\s+)?\w+(?:\s*\([^)]*\))?\s*;?", RegexOptions.IgnoreCase)
                lobjValues(lobjDeclare.Groups(1).Value) = "NULL"
            Next
            If lobjValues.Count = 0 Then Return psSQL
            psSQL = Regex.Replace(psSQL, "\bDECLARE\s+@(\w+)\s+(?:AS\s+)?\w+(?:\s*\([^)]*\))?\s*;?", "", RegexOptions.IgnoreCase)
            Dim lobjAssign As New Regex("\b(SET|SELECT)\s+@(\w+)\s*=", RegexOptions.IgnoreCase)
            Dim lobjNext As New Regex("^(?:;|\s(?:SET|SELECT|INSERT|UPDATE|DELETE)\b)", RegexOptions.IgnoreCase)
            Dim lobjMatch As Match = lobjAssign.Match(psSQL)
            While lobjMatch.Success AndAlso lobjValues.ContainsKey(lobjMatch.Groups(2).Value)
                ' The value runs to the next statement at the same bracket depth.
                Dim liEnd As Integer = lobjMatch.Index + lobjMatch.Length, liDepth As Integer = 0
                While liEnd < psSQL.Length AndAlso Not (liDepth = 0 AndAlso lobjNext.IsMatch(psSQL.Substring(liEnd)))
                    If psSQL(liEnd) = "("c Then liDepth += 1 Else If psSQL(liEnd) = ")"c Then liDepth -= 1
                    liEnd += 1
                End While
                Dim lsValue As String = ReadVariables(psSQL.Substring(lobjMatch.Index + lobjMatch.Length, liEnd - lobjMatch.Index - lobjMatch.Length).Trim(), lobjValues)
                lobjValues(lobjMatch.Groups(2).Value) = If(lobjMatch.Groups(1).Value.ToUpper() = "SET", "(" & lsValue & ")", "(SELECT " & lsValue & ")")
                If liEnd < psSQL.Length AndAlso psSQL(liEnd) = ";"c Then liEnd += 1
                psSQL = psSQL.Substring(0, lobjMatch.Index) & psSQL.Substring(liEnd)
                lobjMatch = lobjAssign.Match(psSQL)
            End While
            Return ReadVariables(psSQL, lobjValues)
        End Function

        Private Function ReadVariables(ByVal psSQL As String, ByVal pobjValues As Dictionary(Of String, String)) As String
            Return Regex.Replace(psSQL, "@(\w+)", Function(m) If(pobjValues.ContainsKey(m.Groups(1).Value), pobjValues(m.Groups(1).Value), m.Value))
        End Function

        ''' <summary>CONVERT(type, x) as CAST(x AS type); with a style, to_char / to_timestamp.</summary>
        Private Function RewriteConvert(ByVal psSQL As String, ByVal pobjLiterals As List(Of String)) As String
            Dim lobjMatch As Match = Regex.Match(psSQL, "\bCONVERT\s*\(", RegexOptions.IgnoreCase)
            While lobjMatch.Success
                Dim liOpen As Integer = lobjMatch.Index + lobjMatch.Length
                Dim liClose As Integer = CloseParen(psSQL, liOpen)
                If liClose < 0 Then Exit While
                Dim lobjArgs As List(Of String) = SplitArgs(psSQL.Substring(liOpen, liClose - liOpen))
                Dim lsType As String = lobjArgs(0)
                Dim lsCast As String = Rewrite("CAST(x AS " & lsType & ")")
                lsType = lsCast.Substring(10, lsCast.Length - 11)
                Dim lsFormat As String = Nothing
                Dim lsNew As String
                If lobjArgs.Count > 2 AndAlso mobjStyles.TryGetValue(lobjArgs(2), lsFormat) Then
                    If Regex.IsMatch(lsType, "char|text", RegexOptions.IgnoreCase) Then
                        lsNew = "to_char(" & lobjArgs(1) & ", '" & lsFormat & "')"
                    Else
                        lsNew = "CAST(to_timestamp(" & lobjArgs(1) & ", '" & lsFormat & "') AS " & lsType & ")"
                    End If
                Else
                    lsNew = "CAST(" & lobjArgs(1) & " AS " & lsType & ")"
                End If
                psSQL = psSQL.Substring(0, lobjMatch.Index) & lsNew & psSQL.Substring(liClose + 1)
                lobjMatch = Regex.Match(psSQL, "\bCONVERT\s*\(", RegexOptions.IgnoreCase)
            End While
            Return psSQL
        End Function

        ''' <summary>ISNULL(x, y) as COALESCE; where y is a text or number literal, as tsql_isnull (src/Database),
        ''' which gives x's type and converts y to it as T-SQL does ('' giving 0 for numbers).</summary>
        Private Function RewriteIsNull(ByVal psSQL As String) As String
            Dim lobjPattern As New Regex("\bISNULL\s*\(", RegexOptions.IgnoreCase)
            Dim lobjMatch As Match = lobjPattern.Match(psSQL)
            While lobjMatch.Success
                Dim liOpen As Integer = lobjMatch.Index + lobjMatch.Length
                Dim liClose As Integer = CloseParen(psSQL, liOpen)
                If liClose < 0 Then Exit While
                Dim lobjArgs As List(Of String) = SplitArgs(psSQL.Substring(liOpen, liClose - liOpen))
                Dim lsNew As String = "COALESCE(" & psSQL.Substring(liOpen, liClose - liOpen) & ")"
                If lobjArgs.Count = 2 AndAlso Regex.IsMatch(lobjArgs(1), "^\x01\d+\x01$") Then
                    lsNew = "tsql_isnull(" & lobjArgs(0) & ", " & lobjArgs(1) & ")"
                ElseIf lobjArgs.Count = 2 AndAlso Regex.IsMatch(lobjArgs(1), "^-?\d+(\.\d+)?$") Then
                    lsNew = "tsql_isnull(" & lobjArgs(0) & ", '" & lobjArgs(1) & "')"
                End If
                psSQL = psSQL.Substring(0, lobjMatch.Index) & lsNew & psSQL.Substring(liClose + 1)
                lobjMatch = lobjPattern.Match(psSQL)
            End While
            Return psSQL
        End Function

        ''' <summary>SELECT [DISTINCT] TOP n ... as SELECT ... LIMIT n, at the end of the statement or
        ''' of the bracketed sub-query it stands in.</summary>
        Private Function RewriteTop(ByVal psSQL As String) As String
            Dim lobjPattern As New Regex("\bSELECT(\s+DISTINCT)?\s+TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
            Dim lobjMatch As Match = lobjPattern.Match(psSQL)
            While lobjMatch.Success
                Dim liEnd As Integer = CloseParen(psSQL, lobjMatch.Index)
                Dim lsLimit As String = " LIMIT " & lobjMatch.Groups(2).Value & " "
                If liEnd < 0 Then
                    Dim lsRest As String = psSQL.TrimEnd()
                    liEnd = lsRest.Length - If(lsRest.EndsWith(";"), 1, 0)
                End If
                psSQL = psSQL.Substring(0, liEnd) & lsLimit & psSQL.Substring(liEnd)
                psSQL = psSQL.Substring(0, lobjMatch.Index) & "SELECT" & lobjMatch.Groups(1).Value & " " & psSQL.Substring(lobjMatch.Index + lobjMatch.Length)
                lobjMatch = lobjPattern.Match(psSQL)
            End While
            Return psSQL
        End Function

    End Module

End Namespace
