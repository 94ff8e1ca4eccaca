' Part of the SQL Server stand-in: rewrites, before a statement runs on PostgreSQL, the T-SQL that no
' PostgreSQL definition can bridge (TOP n, CONVERT, unit words, [names], EXEC, ALTER VIEW, alias = expr, CASE … '', CHAR(n), ROWNUM).
' What a definition can do is in the .sql files beside this one.
Imports System.Text.RegularExpressions

Namespace RALNETEC.DataAccess

    Public NotInheritable Class TSqlRewriter

        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        Public Shared Function Rewrite(ByVal psSQL As String) As String
            Dim loLiterals As New List(Of String)
            ' String literals are set aside first, so that nothing below rewrites their text.
            Dim s As String = Regex.Replace(psSQL, "N?'(?:[^']|'')*'", Function(m)
                                                                          loLiterals.Add(m.Value.TrimStart("N"c, "n"c))
                                                                          Return ChrW(1) & (loLiterals.Count - 1) & ChrW(2)
                                                                      End Function)
            s = Regex.Replace(s, "\[([^\]]+)\]", Function(m) """" & m.Groups(1).Value.ToLowerInvariant() & """")
            s = Regex.Replace(s, "^\s*EXEC(?:UTE)?\s+([\w.]+)\s*(.*?)\s*;?\s*$", "SELECT * FROM $1($2)", Opts)
            ' ALTER VIEW replaces the whole definition, its columns included.
            s = Regex.Replace(s, "^\s*ALTER\s+VIEW\s+([\w.]+)\s+AS\b", "DROP VIEW $1; CREATE VIEW $1 AS", Opts)
            s = Regex.Replace(s, "\b(datediff|dateadd|datepart|datename)\s*\(\s*""?([a-z]+)""?\s*,", "$1('$2',", Opts)
            ' CASE … THEN '' ELSE x END: T-SQL turns the '' into x's type (1900-01-01 for a date, 0 for a number).
            s = Regex.Replace(s, "\bthen\s+" & ChrW(1) & "(\d+)" & ChrW(2) & "\s+else\s+([\w.]+)\s+end\b", Function(m) If(loLiterals(CInt(m.Groups(1).Value)) = "''", "then tsql_empty(" & m.Groups(2).Value & ") else " & m.Groups(2).Value & " end", m.Value), Opts)
            ' LIKE compares without case, as under SQL Server's default collation.
            s = Regex.Replace(s, "\blike\b", "ILIKE", Opts)
            ' CASE x WHEN '' (or ' ') compares as T-SQL does: trailing spaces ignored, '' as a date is 1/1/1900.
            s = Regex.Replace(s, "\bCASE\s+((?!WHEN\b)(?:[^()\s]+|\([^()]*\))+)\s+WHEN\s+" & ChrW(1) & "(\d+)" & ChrW(2), Function(m) If(Regex.IsMatch(loLiterals(CInt(m.Groups(2).Value)), "^' *'$"), "CASE tsql_cmpkey(" & m.Groups(1).Value & ") WHEN ''", m.Value), Opts)
            ' CHAR(n), the character of code n, is a type name to PostgreSQL: chr(n). CAST(x AS char(n)) and CONVERT(char(n), x) keep their type.
            s = Regex.Replace(s, "(?<!\bas\s+|\bconvert\s*\(\s*)\bchar\s*\(\s*(\d+)\s*\)", "chr($1)", Opts)
            s = RewriteConvert(s)
            s = RewriteRowNum(s)
            s = RewriteTop(s)
            s = RewriteAliasAssignments(s)
            s = RewriteUnionOrderBy(s)
            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(2), Function(m) loLiterals(CInt(m.Groups(1).Value)))
        End Function

        ' The position just past the parenthesis that closes the one open before piStart.
        Private Shared Function ScopeEnd(ByVal s As String, ByVal piStart As Integer) As Integer
            Dim liDepth As Integer = 0
            For i As Integer = piStart To s.Length - 1
                If s(i) = "("c Then liDepth += 1
                If s(i) = ")"c Then
                    If liDepth = 0 Then Return i
                    liDepth -= 1
                End If
            Next
            Return s.Length
        End Function

        ' Splits the text at the commas that stand outside parentheses.
        Private Shared Function SplitTopLevel(ByVal s As String) As List(Of String)
            Dim loParts As New List(Of String)
            Dim liDepth As Integer = 0, liFrom As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If s(i) = "("c Then liDepth += 1
                If s(i) = ")"c Then liDepth -= 1
                If s(i) = ","c AndAlso liDepth = 0 Then
                    loParts.Add(s.Substring(liFrom, i - liFrom))
                    liFrom = i + 1
                End If
            Next
            loParts.Add(s.Substring(liFrom))
            Return loParts
        End Function

        Private Shared Function PgType(ByVal psType As String) As String
            Dim t As String = Regex.Replace(psType.Trim(), "\s+", " ").ToLowerInvariant()
            t = Regex.Replace(t, "^n?(var)?char\s*\(\s*max\s*\)$", "text")
            t = Regex.Replace(t, "^n(var)?char", "$1char")
            t = Regex.Replace(t, "^(small)?datetime2?$", "timestamp")
            t = Regex.Replace(t, "^float\s*\(\s*53\s*\)$|^float$", "float8")
            t = Regex.Replace(t, "^(small)?money$", "numeric")
            Return t
        End Function

        ' CONVERT(type, x) becomes CAST(x AS type); with a style, tsql_convert (dialect.sql) does the formatting.
        Private Shared Function RewriteConvert(ByVal s As String) As String
            Dim loMatches As MatchCollection = Regex.Matches(s, "\bconvert\s*\(", Opts)
            For liIndex As Integer = loMatches.Count - 1 To 0 Step -1
                Dim m As Match = loMatches(liIndex)
                Dim liEnd As Integer = ScopeEnd(s, m.Index + m.Length)
                Dim loArgs As List(Of String) = SplitTopLevel(s.Substring(m.Index + m.Length, liEnd - m.Index - m.Length))
                Dim lsType As String = PgType(loArgs(0))
                Dim lsNew As String
                If loArgs.Count > 2 Then
                    lsNew = "CAST(tsql_convert('" & lsType & "', (" & loArgs(1) & ")," & loArgs(2) & ") AS " & lsType & ")"
                Else
                    lsNew = "CAST((" & loArgs(1) & ") AS " & lsType & ")"
                End If
                s = s.Substring(0, m.Index) & lsNew & s.Substring(liEnd + 1)
            Next
            Return s
        End Function

        ' SELECT TOP n … becomes SELECT … LIMIT n at the end of that SELECT's own parentheses.
        Private Shared Function RewriteTop(ByVal s As String) As String
            Dim loMatches As MatchCollection = Regex.Matches(s, "\bselect(\s+distinct)?\s+top\s*\(?\s*(\d+)\s*\)?", Opts)
            For liIndex As Integer = loMatches.Count - 1 To 0 Step -1
                Dim m As Match = loMatches(liIndex)
                Dim liEnd As Integer = ScopeEnd(s, m.Index + m.Length)
                s = s.Substring(0, liEnd) & " LIMIT " & m.Groups(2).Value & " " & s.Substring(liEnd)
                s = s.Substring(0, m.Index) & "SELECT" & m.Groups(1).Value & " " & s.Substring(m.Index + m.Length)
            Next
            Return s
        End Function

        ' The Oracle filter ROWNUM <= n AND … of GetApproveTimeLimits becomes TOP n of the SELECT it stands in.
        Private Shared Function RewriteRowNum(ByVal s As String) As String
            Dim m As Match = Regex.Match(s, "\brownum\s*<=\s*(\d+)\s+and\s+", Opts)
            While m.Success
                Dim liSelect As Integer = s.LastIndexOf("select", m.Index, StringComparison.OrdinalIgnoreCase) + 6
                s = s.Substring(0, liSelect) & " TOP " & m.Groups(1).Value & s.Substring(liSelect, m.Index - liSelect) & s.Substring(m.Index + m.Length)
                m = Regex.Match(s, "\brownum\s*<=\s*(\d+)\s+and\s+", Opts)
            End While
            Return s
        End Function

        ' A select item written alias = expr becomes expr AS alias.
        Private Shared Function RewriteAliasAssignments(ByVal s As String) As String
            Dim loMatches As MatchCollection = Regex.Matches(s, "\bselect(\s+distinct)?\s", Opts)
            For liIndex As Integer = loMatches.Count - 1 To 0 Step -1
                Dim m As Match = loMatches(liIndex)
                Dim liStart As Integer = m.Index + m.Length
                Dim liEnd As Integer = ScopeEnd(s, liStart)
                ' The FROM that closes the list stands outside parentheses.
                Dim loFroms As List(Of Match) = TopLevel(s.Substring(liStart, liEnd - liStart), "\bfrom\b")
                If loFroms.Count > 0 Then liEnd = liStart + loFroms(0).Index
                Dim loItems As List(Of String) = SplitTopLevel(s.Substring(liStart, liEnd - liStart))
                Dim lbChanged As Boolean = False
                For i As Integer = 0 To loItems.Count - 1
                    Dim a As Match = Regex.Match(loItems(i), "^(\s*)(\w+|""[^""]+"")\s*=(?![=>])(.*)$", Opts)
                    If a.Success Then
                        loItems(i) = a.Groups(1).Value & "(" & a.Groups(3).Value & ") AS " & a.Groups(2).Value & " "
                        lbChanged = True
                    End If
                Next
                If lbChanged Then s = s.Substring(0, liStart) & String.Join(",", loItems) & s.Substring(liEnd)
            Next
            Return s
        End Function

        ' The matches of the pattern that stand outside parentheses.
        Private Shared Function TopLevel(ByVal s As String, ByVal psPattern As String) As List(Of Match)
            Dim loMatches As New List(Of Match)
            For Each m As Match In Regex.Matches(s, psPattern, Opts)
                If s.Substring(0, m.Index).Split("("c).Length = s.Substring(0, m.Index).Split(")"c).Length Then loMatches.Add(m)
            Next
            Return loMatches
        End Function

        ' ORDER BY after a UNION may name an expression of the first SELECT (RL.LocationName); such
        ' an item becomes the position of that column, as PostgreSQL orders a UNION only by output.
        Private Shared Function RewriteUnionOrderBy(ByVal s As String) As String
            Dim loUnions As List(Of Match) = TopLevel(s, "\bunion\b")
            Dim loOrders As List(Of Match) = TopLevel(s, "\border\s+by\b")
            Dim loSelects As List(Of Match) = TopLevel(s, "\bselect(\s+distinct)?\s")
            Dim loFroms As List(Of Match) = TopLevel(s, "\bfrom\b")
            If loUnions.Count = 0 OrElse loOrders.Count = 0 OrElse loSelects.Count = 0 OrElse loFroms.Count = 0 Then Return s
            Dim loOrder As Match = loOrders(loOrders.Count - 1)
            If loOrder.Index < loUnions(loUnions.Count - 1).Index Then Return s
            Dim liStart As Integer = loSelects(0).Index + loSelects(0).Length
            Dim loExprs As New List(Of String)
            For Each lsItem As String In SplitTopLevel(s.Substring(liStart, loFroms(0).Index - liStart))
                loExprs.Add(Regex.Replace(Regex.Replace(lsItem.Trim(), "^(.+?)\s+as\s+\S+$", "$1", Opts), "\s+", " ").ToLowerInvariant())
            Next
            Dim loItems As List(Of String) = SplitTopLevel(s.Substring(loOrder.Index + loOrder.Length))
            For i As Integer = 0 To loItems.Count - 1
                Dim a As Match = Regex.Match(loItems(i), "^\s*(.+?)(\s+(asc|desc))?\s*$", Opts)
                Dim liPos As Integer = loExprs.IndexOf(Regex.Replace(a.Groups(1).Value, "\s+", " ").ToLowerInvariant())
                If a.Success AndAlso liPos >= 0 Then loItems(i) = " " & (liPos + 1) & a.Groups(2).Value & " "
            Next
            Return s.Substring(0, loOrder.Index + loOrder.Length) & String.Join(",", loItems)
        End Function

    End Class

End Namespace
