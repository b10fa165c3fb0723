' Stand-in for Oracle.DataAccess (ODP.NET): the part that turns the Oracle SQL text that the program
' writes into text that PostgreSQL runs, for what the compatibility script (oracle_compat.sql) can't
' express there: ROWNUM limits, Oracle's upper-case quoted identifiers, ":name" bind variables,
' derived tables without alias, ALTER INDEX ... REBUILD and DROP TABLE ... PURGE.
' Everything else of the statement is passed on as written.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Oracle.DataAccess.Client

    Friend NotInheritable Class OracleSqlText

        Private Sub New()
        End Sub

        ''' <summary>Oracle folds unquoted names to upper case, PostgreSQL to lower case.
        ''' A quoted name that is all upper case is therefore the unquoted name in PostgreSQL.</summary>
        Private Shared Function pgQuotedName(name As String) As String
            If name.Length > 0 AndAlso name = name.ToUpperInvariant AndAlso Regex.IsMatch(name, "^[A-Z_][A-Z0-9_$#]*$") Then
                Return """" & name.ToLowerInvariant & """"
            End If
            Return """" & name & """"
        End Function

        ''' <summary>Rewrites one statement. BindNames gets the bind variables in order of appearance.</summary>
        Friend Shared Function Translate(sql As String, bindNames As List(Of String)) As String
            Dim s As String = sql.Trim
            ' DDL forms that PostgreSQL spells differently.
            Dim m As Match = Regex.Match(s, "^alter\s+index\s+(""[^""]+""|\S+)\s+rebuild\s*;?$", RegexOptions.IgnoreCase)
            If m.Success Then s = "REINDEX INDEX " & m.Groups(1).Value
            s = Regex.Replace(s, "^(drop\s+table\s+.+?)\s+purge\s*;?$", "$1", RegexOptions.IgnoreCase)

            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Dim lastWord As String = ""
            Dim fromParens As New Stack(Of Boolean)
            Dim aliasCount As Integer = 0
            Dim pendingAlias As Boolean = False
            While i < s.Length
                Dim c As Char = s(i)
                If pendingAlias Then
                    ' a derived table just closed: give it an alias unless it has one
                    Dim rest As String = s.Substring(i)
                    If Not Regex.IsMatch(rest, "^\s*(as\s+)?(?!(where|group|order|join|inner|left|right|full|cross|on|union|minus|intersect|connect|start|having|fetch)\b)[A-Za-z_""]", RegexOptions.IgnoreCase) Then
                        aliasCount += 1
                        sb.Append(" ora_sub" & aliasCount)
                    End If
                    pendingAlias = False
                End If
                If c = "'"c Then
                    Dim j As Integer = i + 1
                    While j < s.Length
                        If s(j) = "'"c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 2 : Continue While
                            Exit While
                        End If
                        j += 1
                    End While
                    sb.Append(s, i, Math.Min(j, s.Length - 1) - i + 1)
                    i = j + 1
                    lastWord = ""
                ElseIf c = """"c Then
                    Dim j As Integer = s.IndexOf(""""c, i + 1)
                    If j < 0 Then j = s.Length
                    sb.Append(pgQuotedName(s.Substring(i + 1, j - i - 1)))
                    i = j + 1
                    lastWord = "?"
                ElseIf c = ":"c AndAlso i + 1 < s.Length AndAlso (Char.IsLetter(s(i + 1)) OrElse s(i + 1) = "_"c) AndAlso (i = 0 OrElse s(i - 1) <> ":"c) Then
                    Dim j As Integer = i + 1
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    Dim name As String = s.Substring(i + 1, j - i - 1)
                    If bindNames IsNot Nothing Then bindNames.Add(name)
                    sb.Append("@" & name)
                    i = j
                    lastWord = "?"
                ElseIf c = "("c Then
                    fromParens.Push(lastWord = "FROM" OrElse lastWord = "JOIN")
                    sb.Append(c)
                    i += 1
                    lastWord = ""
                ElseIf c = ")"c Then
                    If fromParens.Count > 0 AndAlso fromParens.Pop() Then pendingAlias = True
                    sb.Append(c)
                    i += 1
                    lastWord = "?"
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "$"c OrElse s(j) = "#"c)
                        j += 1
                    End While
                    Dim word As String = s.Substring(i, j - i)
                    sb.Append(word)
                    lastWord = word.ToUpperInvariant
                    i = j
                ElseIf Char.IsWhiteSpace(c) Then
                    sb.Append(c)
                    i += 1
                Else
                    sb.Append(c)
                    i += 1
                    lastWord = "?"
                End If
            End While
            If pendingAlias Then aliasCount += 1 : sb.Append(" ora_sub" & aliasCount)
            Return limitRownum(sb.ToString)
        End Function

        ''' <summary>"WHERE ROWNUM = 1", "... AND ROWNUM &lt;= n" become a LIMIT of the statement
        ''' (ROWNUM = n with n &gt; 1 selects nothing in Oracle).</summary>
        Private Shared Function limitRownum(s As String) As String
            Dim limit As Integer = -1
            Dim cond As String = "ROWNUM\s*(=|<=|<)\s*(\d+)"
            Dim patterns() As String = {"\s+WHERE\s+" & cond & "\s*(?=;?\s*$)", "\s+AND\s+" & cond, "(?<=WHERE\s+)" & cond & "\s+AND\s+"}
            For Each p As String In patterns
                Dim m As Match = Regex.Match(s, p, RegexOptions.IgnoreCase)
                If m.Success Then
                    Dim n As Integer = CInt(m.Groups(2).Value)
                    Select Case m.Groups(1).Value
                        Case "=" : limit = If(n = 1, 1, 0)
                        Case "<=" : limit = n
                        Case Else : limit = Math.Max(n - 1, 0)
                    End Select
                    s = s.Remove(m.Index, m.Length)
                    Exit For
                End If
            Next
            If limit >= 0 Then
                s = s.TrimEnd().TrimEnd(";"c) & " LIMIT " & limit.ToString
            End If
            Return s
        End Function

    End Class

End Namespace
