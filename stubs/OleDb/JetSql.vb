' Stand-in for the Access (Jet 4.0) database engine behind System.Data.OleDb: turns the Jet SQL the
' code issues into SQLite SQL. Handled: "?" markers (numbered @p0, @p1, ... in order), #date#
' literals, [Table.Column] inside one pair of brackets, "DELETE * FROM T" and "DELETE T.* FROM T",
' IIf(c, a, b), Like patterns with * and ?, and constants in a GROUP BY list (Jet groups by them,
' SQLite would read them as column numbers). Brackets, comma joins mixed with INNER JOIN and
' nested joins in parentheses are SQLite syntax already.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSql

        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant

        ''' <summary>The SQLite text for a Jet statement; markers gets the number of "?" markers.</summary>
        Public Shared Function Translate(sql As String, ByRef markers As Integer) As String
            Dim s As String = Lexical(sql, markers)

            ' DELETE * FROM T, DELETE T.* FROM T
            Dim m As Match = Regex.Match(Mask(s), "^\s*DELETE\s+(?:[\w\[\]]+\.)?\*\s+FROM\b", Opts)
            If m.Success Then s = "DELETE FROM" & s.Substring(m.Index + m.Length)

            ' IIf(c, a, b): the last one first, so none is left inside the one being rewritten.
            Do
                Dim masked As String = Mask(s)
                Dim all As MatchCollection = Regex.Matches(masked, "\bIIf\s*\(", Opts)
                If all.Count = 0 Then Exit Do
                Dim iif As Match = all(all.Count - 1)
                Dim close As Integer
                Dim args As List(Of String) = SplitArgs(s, masked, iif.Index + iif.Length, close)
                If args.Count <> 3 OrElse close < 0 Then Throw New OleDbException("Wrong number of arguments used with function in query expression 'IIf'.", Nothing)
                s = s.Substring(0, iif.Index) & "(CASE WHEN " & args(0) & " THEN " & args(1) & " ELSE " & args(2) & " END)" & s.Substring(close + 1)
            Loop

            ' Like 'a*b?': Jet's wildcards * and ? are SQLite's % and _.
            For Each likeMatch As Match In Regex.Matches(Mask(s), "\bLIKE\s*'", Opts)
                Dim start As Integer = likeMatch.Index + likeMatch.Length
                Dim finish As Integer = EndOfQuote(s, start - 1)
                Dim pattern As String = s.Substring(start, finish - start).Replace("*"c, "%"c).Replace("?"c, "_"c)
                s = s.Substring(0, start) & pattern & s.Substring(finish)
            Next

            ' GROUP BY a, 0, b: a constant groups nothing, so it is left out.
            Dim groups As MatchCollection = Regex.Matches(Mask(s), "\bGROUP\s+BY\b", Opts)
            For g As Integer = groups.Count - 1 To 0 Step -1
                Dim listEnd As Integer
                Dim terms As List(Of String) = SplitList(s, Mask(s), groups(g).Index + groups(g).Length, listEnd)
                Dim kept As New List(Of String)
                For Each term As String In terms
                    If Not Regex.IsMatch(term.Trim(), "^-?\d+(\.\d+)?$") Then kept.Add(term.Trim())
                Next
                Dim clause As String = If(kept.Count = 0, String.Empty, "GROUP BY " & String.Join(", ", kept) & " ")
                s = s.Substring(0, groups(g).Index) & clause & s.Substring(listEnd)
            Next
            Return s
        End Function

        ''' <summary>Rewrites markers, date literals and [a.b] names, copying string literals as they are.</summary>
        Private Shared Function Lexical(sql As String, ByRef markers As Integer) As String
            Dim sb As New StringBuilder()
            markers = 0
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Select Case c
                    Case "'"c
                        Dim j As Integer = EndOfQuote(sql, i)
                        sb.Append(sql, i, Math.Min(j + 1, sql.Length) - i)
                        i = j + 1
                    Case "["c
                        Dim j As Integer = sql.IndexOf("]"c, i + 1)
                        If j < 0 Then j = sql.Length
                        Dim name As String = sql.Substring(i + 1, j - i - 1)
                        sb.Append("[").Append(name.Replace(".", "].[")).Append("]")
                        i = j + 1
                    Case "#"c
                        Dim j As Integer = sql.IndexOf("#"c, i + 1)
                        If j < 0 Then Throw New OleDbException("Syntax error in date in query expression '" & sql.Substring(i) & "'.", Nothing)
                        Dim text As String = sql.Substring(i + 1, j - i - 1).Trim()
                        Dim value As DateTime
                        If Not DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then
                            Throw New OleDbException("Syntax error in date in query expression '#" & text & "#'.", Nothing)
                        End If
                        sb.Append("'").Append(value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)).Append("'")
                        i = j + 1
                    Case "?"c
                        sb.Append("@p").Append(markers.ToString(CultureInfo.InvariantCulture))
                        markers += 1
                        i += 1
                    Case Else
                        sb.Append(c)
                        i += 1
                End Select
            End While
            Return sb.ToString()
        End Function

        ''' <summary>Index of the quote that closes the literal opened at start ('' stays inside).</summary>
        Private Shared Function EndOfQuote(s As String, start As Integer) As Integer
            Dim i As Integer = start + 1
            While i < s.Length
                If s(i) = "'"c Then
                    If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                        i += 2
                        Continue While
                    End If
                    Return i
                End If
                i += 1
            End While
            Return s.Length
        End Function

        ''' <summary>The text with the insides of string literals and [names] blanked, same length.</summary>
        Private Shared Function Mask(s As String) As String
            Dim chars() As Char = s.ToCharArray()
            Dim i As Integer = 0
            While i < chars.Length
                If chars(i) = "'"c Then
                    Dim j As Integer = EndOfQuote(s, i)
                    For k As Integer = i + 1 To Math.Min(j, chars.Length) - 1
                        chars(k) = "_"c
                    Next
                    i = j + 1
                ElseIf chars(i) = "["c Then
                    Dim j As Integer = s.IndexOf("]"c, i + 1)
                    If j < 0 Then j = chars.Length
                    For k As Integer = i + 1 To j - 1
                        chars(k) = "_"c
                    Next
                    i = j + 1
                Else
                    i += 1
                End If
            End While
            Return New String(chars)
        End Function

        ''' <summary>The comma-separated arguments from start up to the closing parenthesis (its index in close).</summary>
        Private Shared Function SplitArgs(s As String, masked As String, start As Integer, ByRef close As Integer) As List(Of String)
            Dim args As New List(Of String)
            Dim depth As Integer = 0
            Dim from As Integer = start
            close = -1
            For i As Integer = start To masked.Length - 1
                Select Case masked(i)
                    Case "("c
                        depth += 1
                    Case ")"c
                        If depth = 0 Then
                            args.Add(s.Substring(from, i - from).Trim())
                            close = i
                            Return args
                        End If
                        depth -= 1
                    Case ","c
                        If depth = 0 Then
                            args.Add(s.Substring(from, i - from).Trim())
                            from = i + 1
                        End If
                End Select
            Next
            Return args
        End Function

        ''' <summary>The terms of a list from start to the next clause, a closing parenthesis or the end.</summary>
        Private Shared Function SplitList(s As String, masked As String, start As Integer, ByRef finish As Integer) As List(Of String)
            Dim terms As New List(Of String)
            Dim depth As Integer = 0
            Dim from As Integer = start
            Dim stopAt As Match = Regex.Match(masked.Substring(start), "\b(HAVING|ORDER\s+BY|UNION|LIMIT)\b|;", Opts)
            Dim limit As Integer = If(stopAt.Success, start + stopAt.Index, masked.Length)
            For i As Integer = start To limit - 1
                Select Case masked(i)
                    Case "("c
                        depth += 1
                    Case ")"c
                        If depth = 0 Then
                            limit = i
                            Exit For
                        End If
                        depth -= 1
                    Case ","c
                        If depth = 0 Then
                            terms.Add(s.Substring(from, i - from))
                            from = i + 1
                        End If
                End Select
            Next
            terms.Add(s.Substring(from, limit - from))
            finish = limit
            Return terms
        End Function
    End Class

End Namespace
