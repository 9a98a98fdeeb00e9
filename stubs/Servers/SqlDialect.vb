' Stand-in for SQL Server: the few T-SQL habits of the add-in's SQL, turned into SQLite's dialect
' (isnull, datediff(day, ...), 'yyyymmdd' date literals, statements one to a line with no
' semicolons). Quoted strings, quoted names and comments are copied as they are.
Imports System.Text

Namespace StandIn

    Public Module SqlDialect

        ' A line that begins with one of these starts a new statement, unless the text before it
        ' leaves the statement open (see StartsStatement).
        Private ReadOnly Starters() As String = {"SELECT", "INSERT", "UPDATE", "DELETE"}
        Private ReadOnly Joiners() As String = {"UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "IN", "EXISTS"}

        ''' <summary>Rewrites a T-SQL batch and splits it into statements for SQLite, in order.</summary>
        Public Function Statements(ByVal sql As String) As List(Of String)
            Return Split(Rewrite(sql))
        End Function

        ''' <summary>isnull( becomes ifnull(, datediff(day, a, b) the whole days from a to b, and a
        ''' quoted string of exactly 8 digits ('20260301') the ISO date '2026-03-01'.</summary>
        Public Function Rewrite(ByVal sql As String) As String
            Dim out As New StringBuilder
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim skip As Integer = Skipped(sql, i)
                If skip > i Then
                    Dim text As String = sql.Substring(i, skip - i)
                    If text.Length = 10 AndAlso c = "'"c AndAlso text.EndsWith("'") AndAlso IsDigits(text.Substring(1, 8)) Then
                        text = "'" & text.Substring(1, 4) & "-" & text.Substring(5, 2) & "-" & text.Substring(7, 2) & "'"
                    End If
                    out.Append(text)
                    i = skip
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c Then
                    Dim j As Integer = i + 1
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "@"c OrElse sql(j) = "#"c OrElse sql(j) = "$"c)
                        j += 1
                    End While
                    Dim word As String = sql.Substring(i, j - i)
                    Dim open As Integer = j
                    While open < sql.Length AndAlso Char.IsWhiteSpace(sql(open))
                        open += 1
                    End While
                    Dim isCall As Boolean = open < sql.Length AndAlso sql(open) = "("c
                    If isCall AndAlso word.Equals("isnull", StringComparison.OrdinalIgnoreCase) Then
                        word = "ifnull"
                    ElseIf isCall AndAlso word.Equals("datediff", StringComparison.OrdinalIgnoreCase) Then
                        Dim args As New List(Of String)
                        Dim after As Integer = Arguments(sql, open, args)
                        If after > 0 AndAlso args.Count = 3 AndAlso Array.IndexOf(New String() {"day", "dd", "d"}, args(0).Trim().ToLowerInvariant()) >= 0 Then
                            out.Append("cast(julianday(date(" & Rewrite(args(2)) & ")) - julianday(date(" & Rewrite(args(1)) & ")) as integer)")
                            i = after
                            Continue While
                        End If
                    End If
                    out.Append(word)
                    i = j
                Else
                    out.Append(c)
                    i += 1
                End If
            End While
            Return out.ToString()
        End Function

        ''' <summary>Splits at semicolons, and at line breaks before a line that starts a new
        ''' statement, outside quotes, comments and parentheses. Blank statements are dropped.</summary>
        Public Function Split(ByVal sql As String) As List(Of String)
            Dim result As New List(Of String)
            Dim current As New StringBuilder
            Dim depth As Integer = 0
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim skip As Integer = Skipped(sql, i)
                If skip > i Then
                    current.Append(sql, i, skip - i)
                    i = skip
                    Continue While
                End If
                If c = "("c Then depth += 1
                If c = ")"c Then depth -= 1
                If c = ";"c AndAlso depth <= 0 Then
                    Add(result, current)
                ElseIf (c = ControlChars.Cr OrElse c = ControlChars.Lf) AndAlso depth <= 0 AndAlso StartsStatement(current.ToString(), sql, i) Then
                    Add(result, current)
                Else
                    current.Append(c)
                End If
                i += 1
            End While
            Add(result, current)
            Return result
        End Function

        Private Sub Add(ByVal result As List(Of String), ByVal current As StringBuilder)
            Dim statement As String = current.ToString().Trim()
            If statement.Length > 0 Then result.Add(statement)
            current.Length = 0
        End Sub

        ' True when the line after position i begins with a statement keyword and the text so far
        ' is a statement of its own (not "... UNION" before a SELECT, nor INSERT ... SELECT).
        Private Function StartsStatement(ByVal sofar As String, ByVal sql As String, ByVal i As Integer) As Boolean
            Dim nextWord As String = FirstWord(sql.Substring(i))
            If Array.IndexOf(Starters, nextWord) < 0 Then Return False
            Dim words() As String = sofar.Trim().Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, "("c, ")"c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Return False
            If Array.IndexOf(Joiners, words(words.Length - 1).ToUpperInvariant()) >= 0 Then Return False
            If nextWord = "SELECT" AndAlso Array.IndexOf(New String() {"INSERT", "CREATE", "WITH"}, words(0).ToUpperInvariant()) >= 0 Then Return False
            Return True
        End Function

        Private Function FirstWord(ByVal text As String) As String
            Dim t As String = text.TrimStart()
            Dim j As Integer = 0
            While j < t.Length AndAlso Char.IsLetter(t(j))
                j += 1
            End While
            Return t.Substring(0, j).ToUpperInvariant()
        End Function

        ' The end (exclusive) of a quoted string, quoted name or comment that starts at i, or i.
        Private Function Skipped(ByVal sql As String, ByVal i As Integer) As Integer
            Dim c As Char = sql(i)
            Dim closing As Char
            Select Case c
                Case "'"c, """"c : closing = c
                Case "["c : closing = "]"c
                Case "-"c
                    If i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                        Dim eol As Integer = sql.IndexOf(vbLf, i)
                        Return If(eol < 0, sql.Length, eol)
                    End If
                    Return i
                Case "/"c
                    If i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                        Dim close As Integer = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                        Return If(close < 0, sql.Length, close + 2)
                    End If
                    Return i
                Case Else
                    Return i
            End Select
            Dim j As Integer = i + 1
            While j < sql.Length
                If sql(j) = closing Then
                    If j + 1 < sql.Length AndAlso sql(j + 1) = closing Then
                        j += 2
                        Continue While
                    End If
                    Return j + 1
                End If
                j += 1
            End While
            Return sql.Length
        End Function

        ' Reads the comma-separated arguments of the call whose "(" is at open; returns the
        ' position after its ")", or -1 when it is not closed.
        Private Function Arguments(ByVal sql As String, ByVal open As Integer, ByVal args As List(Of String)) As Integer
            Dim depth As Integer = 0
            Dim start As Integer = open + 1
            Dim i As Integer = open + 1
            While i < sql.Length
                Dim skip As Integer = Skipped(sql, i)
                If skip > i Then
                    i = skip
                    Continue While
                End If
                Select Case sql(i)
                    Case "("c : depth += 1
                    Case ")"c
                        If depth = 0 Then
                            args.Add(sql.Substring(start, i - start))
                            Return i + 1
                        End If
                        depth -= 1
                    Case ","c
                        If depth = 0 Then
                            args.Add(sql.Substring(start, i - start))
                            start = i + 1
                        End If
                End Select
                i += 1
            End While
            Return -1
        End Function

        Private Function IsDigits(ByVal text As String) As Boolean
            For Each c As Char In text
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            Return True
        End Function

    End Module

End Namespace
