' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Rewrite.vb: turns one T-SQL statement into SQLite. Only what the service's statements and the schema use:
'   WITH (NOLOCK) and other table hints       dropped
'   dbo.T, [Db].dbo.T, Db..T                    T, [Db].T (an attached file), main.T for the connection's own database
'   TOP n / TOP (n)                             LIMIT n at the end of that SELECT
'   GETDATE() SYSDATETIME() CURRENT_TIMESTAMP   local time as text 'yyyy-MM-dd HH:mm:ss.fff' (GETUTCDATE, SYSUTCDATETIME: UTC)
'   SCOPE_IDENTITY() @@IDENTITY @@ROWCOUNT      last_insert_rowid(), changes()
'   ISNULL LEN SUBSTRING CHARINDEX NEWID        IFNULL LENGTH(RTRIM()) SUBSTR INSTR (arguments swapped), random GUID text
'   DATEADD DATEDIFF                            strftime / julianday forms
'   CONVERT(type, x) CAST(x AS type)            CAST with SQLite affinities; to DATE: date(x), to DATETIME: x unchanged
'   'a' + x (a string literal or string variable next to +)   'a' || x
'   COLLATE any                                 COLLATE NOCASE
'   0x0A0B                                      X'0A0B'
'   @Var                                        @var (variables are case-insensitive; bound as SQLite parameters)
'   UPDATE a SET a.c = .. FROM T a [JOIN X ON c] WHERE w    UPDATE T AS a SET c = .. [FROM X] WHERE (c) AND (w)
'   DELETE a FROM T a JOIN ..    DELETE FROM T WHERE rowid IN (SELECT a.rowid FROM T a JOIN ..)
'   DELETE T WHERE ..  /  INSERT T (..)  /  TRUNCATE TABLE T      DELETE FROM / INSERT INTO / DELETE FROM
'   INSERT / UPDATE / DELETE on a view of one table (SELECT c [AS name], .. FROM T)   the same on T, its columns named
Imports System.Text

Partial Class Runner
    Shared ReadOnly Hints As New HashSet(Of String)({"NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "READUNCOMMITTED",
        "READCOMMITTED", "REPEATABLEREAD", "SERIALIZABLE", "XLOCK", "TABLOCK", "TABLOCKX", "PAGLOCK", "NOWAIT"})
    ' words that SQLite reserves but T-SQL does not, so in T-SQL they are names
    Shared ReadOnly SqliteOnly As New HashSet(Of String)({"LIMIT", "NOTHING", "NOTNULL", "ISNULL", "INDEXED", "WINDOW", "FILTER", "RETURNING", "AUTOINCREMENT", "GLOB", "REGEXP", "MATCH"})
    Const NowLocal = "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))"
    Const NowUtc = "(strftime('%Y-%m-%d %H:%M:%f','now'))"
    ' DATEADD/DATEDIFF parts: names, then the SQLite modifier unit and how many of them one part is
    Const DateParts = "|YEAR YY YYYY=years 1|QUARTER QQ Q=months 3|MONTH MM M=months 1|WEEK WK WW=days 7|DAY DD D DY DAYOFYEAR=days 1" &
        "|HOUR HH=hours 1|MINUTE MI N=minutes 1|SECOND SS S=seconds 1|MILLISECOND MS=seconds 0.001|"

    ''' <summary>Variables that the last rewritten statement uses (they are bound as parameters).</summary>
    ReadOnly Used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Statement-level changes (UPDATE .. FROM, DELETE .. FROM, INSERT without INTO, TRUNCATE).</summary>
    Function Restructure(t As List(Of Tok)) As List(Of Tok)
        Dim n = t.Count, after = 0
        Select Case t(0).U
            Case "TRUNCATE"
                Return Cat("DELETE FROM", Part(t, 2, n))
            Case "INSERT"
                If t(1).U <> "INTO" Then Return Cat("INSERT INTO", Part(t, 1, n))
            Case "DELETE"
                If t(1).U = "FROM" Then Return t
                Dim f = Find(t, 1, n, "FROM")
                If f < 0 Then Return Cat("DELETE FROM", Part(t, 1, n))
                NameAt(t, f + 1, after)
                Return Cat("DELETE FROM", Part(t, f + 1, after), "WHERE rowid IN ( SELECT", Part(t, 1, f), ". rowid", Part(t, f, n), ")")
            Case "UPDATE"
                Dim sset = Find(t, 1, n, "SET")
                If sset < 0 Then Return t
                Dim target = NameAt(t, 1, after).Last()
                Dim from = Find(t, sset, n, "FROM"), wh = Find(t, Math.Max(sset, from), n, "WHERE")
                If wh < 0 Then wh = n
                Dim setEnd = If(from < 0, wh, from)
                ' SET a.col = .. becomes SET col = ..
                Dim sets As New List(Of Tok)
                For Each r In Split(t, sset + 1, setEnd)
                    Dim k = r(0)
                    While k + 1 < r(1) AndAlso t(k + 1).Text = "." : k += 2 : End While
                    If sets.Count > 0 Then sets.Add(New Tok("p"c, ","))
                    sets.AddRange(Part(t, k, r(1)))
                Next
                If from < 0 Then Return Cat(Part(t, 0, sset + 1), sets, Part(t, wh, n))
                ' the first table of the FROM list is the one to update when it is the target or its alias
                Dim als = NameAt(t, from + 1, after).Last(), tblEnd = after
                If after < wh AndAlso t(after).U = "AS" Then after += 1
                If after < wh AndAlso t(after).IsName AndAlso Find(t, after, after + 1, "JOIN", "INNER", "LEFT", "RIGHT", "CROSS", "WHERE", "ON") < 0 Then als = t(after).Bare : after += 1
                If Not String.Equals(target, als, StringComparison.OrdinalIgnoreCase) Then Return Cat(Part(t, 0, sset + 1), sets, Part(t, from, n))
                Dim rest = Part(t, after, wh), cond As List(Of Tok) = Nothing
                If rest.Count > 0 AndAlso rest(0).Text = "," Then rest.RemoveAt(0)
                If rest.Count > 0 AndAlso rest(0).U = "INNER" Then rest.RemoveAt(0)
                If rest.Count > 0 AndAlso rest(0).U = "JOIN" Then
                    Dim onAt = Find(rest, 1, rest.Count, "ON"), nextJoin = Find(rest, onAt + 1, rest.Count, "JOIN", "INNER", "LEFT", "RIGHT", "CROSS")
                    If nextJoin < 0 Then nextJoin = rest.Count
                    cond = Part(rest, onAt + 1, nextJoin)
                    rest = Cat(Part(rest, 1, onAt), Part(rest, nextJoin, rest.Count))
                End If
                Dim whereTail = If(wh < n, Cat("(", Part(t, wh + 1, n), ")"), Cat("1"))
                Return Cat("UPDATE", Part(t, from + 1, tblEnd), "AS [" & als & "] SET", sets,
                           If(rest.Count > 0, Cat("FROM", rest), New List(Of Tok)),
                           "WHERE", If(cond IsNot Nothing, Cat("(", cond, ") AND"), New List(Of Tok)), whereTail)
        End Select
        Return t
    End Function

    ''' <summary>A write on a view that selects columns of one table goes to that table, the view's names turned back
    ''' into the table's columns, as SQL Server writes through such a view (SQLite's views are read-only).</summary>
    Function ThroughView(t As List(Of Tok)) As List(Of Tok)
        Dim u = t(0).U, at = If(u = "UPDATE", 1, 2), after = 0, e = 0
        If Not (u = "INSERT" OrElse u = "UPDATE" OrElse u = "DELETE") Then Return t
        Dim name = NameAt(t, at, after).Last(), def As Object
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT sql FROM sqlite_master WHERE type = 'view' AND name = @n COLLATE NOCASE"
            c.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter("@n", name))
            def = c.ExecuteScalar()
        End Using
        If def Is Nothing Then Return t
        Dim v = Lex(CStr(def)), sel = Find(v, 0, v.Count, "SELECT"), from = Find(v, sel, v.Count, "FROM")
        Dim base = NameAt(v, from + 1, e).Last(), cols As New Dictionary(Of String, Tok)(StringComparer.OrdinalIgnoreCase)
        If e < v.Count Then Return t
        For Each r In Split(v, sel + 1, from)
            cols(v(r(1) - 1).Bare) = v(r(0))
        Next
        Dim w = Cat(Part(t, 0, at), "[" & base & "]", Part(t, after, t.Count))
        For i = at + 1 To w.Count - 1
            Dim col As Tok = Nothing
            If w(i).IsName AndAlso Not w(i).IsVar AndAlso w(i - 1).Text <> "." AndAlso cols.TryGetValue(w(i).Bare, col) Then w(i) = col
        Next
        Return w
    End Function

    ''' <summary>The SQLite text of tokens [a, b) of t (see the table at the top of this file).</summary>
    Function Rw(t As List(Of Tok), Optional a As Integer = 0, Optional b As Integer = -1) As String
        If b < 0 Then b = t.Count
        Dim o As New StringBuilder, i = a
        While i < b
            Dim k = t(i), u = k.U, nx = If(i + 1 < b, t(i + 1).U, "")
            Dim prevDot = i > a AndAlso t(i - 1).Text = "."
            If (u = "WITH" AndAlso nx = "(" AndAlso i + 2 < b AndAlso Hints.Contains(t(i + 2).U)) OrElse (k.Text = "(" AndAlso Hints.Contains(nx)) Then
                i = Match(t, If(u = "WITH", i + 1, i)) + 1 : Continue While
            End If
            If k.IsName AndAlso nx = "." AndAlso Not prevDot Then
                If k.Bare.ToUpperInvariant() = "DBO" Then i += 2 : Continue While
                Dim two = i + 2 < b AndAlso t(i + 2).Text = "."
                Dim three = i + 3 < b AndAlso t(i + 2).Bare.ToUpperInvariant() = "DBO" AndAlso t(i + 3).Text = "."
                If two OrElse three Then
                    o.Append(If(String.Equals(k.Bare, DbName, StringComparison.OrdinalIgnoreCase), "main", k.Text)).Append(" . ")
                    i += If(three, 4, 3) : Continue While
                End If
            End If
            If k.Kind = "w"c AndAlso nx = "(" AndAlso Not prevDot Then
                Dim f = Func(t, i, u)
                If f IsNot Nothing Then
                    o.Append(f).Append(" ") : i = Match(t, i + 1) + 1 : Continue While
                End If
            End If
            If u = "TOP" AndAlso Not prevDot Then
                Dim cEnd = If(nx = "(", Match(t, i + 1), i + 1), d = 0, e = cEnd + 1
                While e < b AndAlso d >= 0
                    If t(e).Text = "(" Then d += 1
                    If t(e).Text = ")" Then d -= 1
                    If d >= 0 Then e += 1
                End While
                o.Append(Rw(t, cEnd + 1, e)).Append(" LIMIT ").Append(Rw(t, i + 1, cEnd + 1)).Append(" ")
                i = e : Continue While
            End If
            Select Case True
                Case u = "COLLATE" : o.Append("COLLATE NOCASE") : i += 1
                Case u = "@@IDENTITY" : o.Append("last_insert_rowid()")
                Case u = "@@ROWCOUNT" : o.Append("changes()")
                Case u = "CURRENT_TIMESTAMP" : o.Append(NowLocal)
                Case k.Kind = "w"c AndAlso SqliteOnly.Contains(u) : o.Append("[").Append(k.Text).Append("]")
                Case k.IsVar : Used.Add(k.Text) : o.Append(k.Text.ToLowerInvariant())
                Case k.Kind = "n"c AndAlso u.StartsWith("0X") : o.Append("X'").Append(k.Text.Substring(2)).Append("'")
                Case k.Text = "+" AndAlso ((i > a AndAlso IsText(t(i - 1))) OrElse (i + 1 < b AndAlso IsText(t(i + 1)))) : o.Append("||")
                Case Else : o.Append(k.Text)
            End Select
            o.Append(" ")
            i += 1
        End While
        Return o.ToString()
    End Function

    Private Function IsText(k As Tok) As Boolean
        Dim v As Object = Nothing
        Return k.Kind = "s"c OrElse (k.IsVar AndAlso Vars.TryGetValue(k.Text, v) AndAlso TypeOf v Is String)
    End Function

    ''' <summary>SQLite for the function call at i (name u), or Nothing to keep it as written.</summary>
    Private Function Func(t As List(Of Tok), i As Integer, u As String) As String
        Dim c = Match(t, i + 1), args = Split(t, i + 2, c)
        Dim A = Function(n As Integer) Rw(t, args(n)(0), args(n)(1))
        Select Case u
            Case "GETDATE", "SYSDATETIME" : Return NowLocal
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return NowUtc
            Case "SCOPE_IDENTITY" : Return "last_insert_rowid()"
            Case "ISNULL" : Return "IFNULL(" & A(0) & "," & A(1) & ")"
            Case "LEN" : Return "LENGTH(RTRIM(" & A(0) & "))"
            Case "SUBSTRING" : Return "SUBSTR(" & A(0) & "," & A(1) & "," & A(2) & ")"
            Case "NEWID" : Return "(upper(hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6))))"
            Case "CHARINDEX" : Return "INSTR(" & A(1) & "," & A(0) & ")"
            Case "DATEADD"
                Dim p = DatePart(t(args(0)(0)).Bare)
                Return "strftime('%Y-%m-%d %H:%M:%f'," & A(2) & ",((" & A(1) & ")*" & p(1) & ")||' " & p(0) & "')"
            Case "DATEDIFF"
                Dim p = DatePart(t(args(0)(0)).Bare), x = A(1), y = A(2)
                Select Case p(0) & p(1)
                    Case "years1" : Return "(strftime('%Y'," & y & ")-strftime('%Y'," & x & "))"
                    Case "months1", "months3" : Return "(((strftime('%Y'," & y & ")-strftime('%Y'," & x & "))*12+strftime('%m'," & y & ")-strftime('%m'," & x & "))/" & p(1) & ")"
                    Case "days1", "days7" : Return "(CAST(julianday(date(" & y & "))-julianday(date(" & x & ")) AS INTEGER)/" & p(1) & ")"
                    Case Else
                        Dim per = {"hours", "minutes", "seconds"}.ToList().IndexOf(p(0))
                        Return "CAST(ROUND((julianday(" & y & ")-julianday(" & x & "))*" & ({24, 1440, 86400}(per) / Val(p(1))).ToString(Globalization.CultureInfo.InvariantCulture) & ") AS INTEGER)"
                End Select
            Case "CONVERT" : Return CastTo(t(args(0)(0)).U, A(1))
            Case "CAST"
                Dim asAt = Find(t, i + 2, c, "AS")
                Return CastTo(t(asAt + 1).U, Rw(t, i + 2, asAt))
        End Select
        Return Nothing
    End Function

    Private Shared Function DatePart(name As String) As String()
        Dim m = Text.RegularExpressions.Regex.Match(DateParts, "\|[^|=]*\b" & name.ToUpperInvariant() & "\b[^|=]*=([^|]*)")
        Return m.Groups(1).Value.Split(" "c)
    End Function

    Private Shared Function CastTo(type As String, x As String) As String
        Select Case type
            Case "DATE" : Return "date(" & x & ")"
            Case "DATETIME", "DATETIME2", "SMALLDATETIME", "DATETIMEOFFSET" : Return "(" & x & ")"
            Case "UNIQUEIDENTIFIER", "SYSNAME", "XML" : type = "TEXT"
            Case "VARBINARY", "BINARY", "IMAGE", "ROWVERSION", "TIMESTAMP" : type = "BLOB"
            Case "BIT", "TINYINT", "SMALLINT", "BIGINT" : type = "INTEGER"
        End Select
        Return "CAST(" & x & " AS " & type & ")"
    End Function
End Class
