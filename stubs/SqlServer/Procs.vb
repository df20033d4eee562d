' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Procs.vb: runs batches and stored procedures statement by statement.
'
' PROCEDURE DIALECT (agreed with the schema files in 002_GalaxyTrackFenvoViaCore/src/Database):
'   A schema batch  CREATE PROCEDURE [dbo.]Name @p1 TYPE [= default], @p2 TYPE OUTPUT, ... AS <body>
'   (parameters may span lines and may be in parentheses) is stored in the table __procs(name, params, body)
'   of that database. The body is a sequence of statements, each ending with ";":
'     <SQL statement>            SELECT / INSERT / UPDATE / DELETE in the same T-SQL subset as ad-hoc batches
'                                (see Rewrite.vb), using @parameters and @variables; result sets and row
'                                counts go to the client as from a batch.
'     DECLARE @v TYPE [= expr];  a variable (NULL without a value).
'     SET @v = expr;             expr is any SQLite scalar expression after rewriting, e.g. (SELECT ...).
'     SELECT @v = expr [, @w = expr] FROM ...;   assigns from the last row found (none: unchanged); no result set.
'     RETURN [expr];             ends the call; expr (default 0) is the return status.
'     IF cond statement;         cond is any boolean expression (EXISTS (SELECT ...), @x IS NULL, @n > 0);
'                                statement is one of the other forms. BEGIN ... END and ELSE also work.
'     EXEC name @a = x, ... / EXEC name 1, 'a' / EXEC @rc = name ...   calls another procedure (OUTPUT too).
'   A call gives each parameter its argument (by name, or by position), else its default, else NULL.
'   OUTPUT parameters' final values go back in RETURNVALUE tokens, the return status in RETURNSTATUS.
'   A procedure is called by RPC (CommandType.StoredProcedure), by EXEC in a batch, or by a batch whose
'   first word is its name (then with no arguments, as SQL Server does).
'   Ad-hoc batches use the same statements, plus IF ... BEGIN ... END, SET NOCOUNT and other SET options
'   (ignored), and statements may follow each other without ";".
Imports Mono.Data.Sqlite

''' <summary>A T-SQL error: goes to the client as an ERROR token, so SqlException reaches the caller.</summary>
Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Sub New(number As Integer, msg As String)
        MyBase.New(msg)
        Me.Number = number
    End Sub
End Class

''' <summary>A procedure call's argument: parameter name ("" when by position), value (Nothing: the default), caller's OUTPUT variable.</summary>
Class Arg
    Public Name As String = "", Value As Object, OutVar As String
End Class

''' <summary>Runs statements on a connection's SQLite database with its own variables; results go to W.</summary>
Partial Class Runner
    ReadOnly Db As SqliteConnection, DbName As String, W As TokenWriter, InProc As Boolean
    Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Status As Integer, Returned As Boolean
    Private t As List(Of Tok), p As Integer
    Shared ReadOnly Starts As New HashSet(Of String)({"SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "EXEC", "EXECUTE", "RETURN",
        "BEGIN", "IF", "PRINT", "WHILE", "CREATE", "DROP", "ALTER", "TRUNCATE", "COMMIT", "ROLLBACK", "USE"})

    Sub New(db As SqliteConnection, dbName As String, w As TokenWriter, inProc As Boolean)
        Me.Db = db : Me.DbName = dbName : Me.W = w : Me.InProc = inProc
    End Sub

    Sub Run(toks As List(Of Tok))
        t = toks : p = 0
        While p < t.Count : Stmt(Not Returned) : End While
    End Sub

    ''' <summary>Reads the statement at p and moves past it; executes it only when run.</summary>
    Private Sub Stmt(run As Boolean)
        Select Case t(p).U
            Case ";", "ELSE", "END", "GO"
                p += 1
            Case "BEGIN"
                p += 1
                If p < t.Count AndAlso t(p).U.StartsWith("TRAN") Then p = StmtEnd(p) : Return
                While p < t.Count AndAlso t(p).U <> "END" : Stmt(run AndAlso Not Returned) : End While
                p += 1
            Case "IF"
                Dim e = CondEnd(p + 1), c = run AndAlso Truth(t, p + 1, e)
                p = e
                If p >= t.Count Then Return
                Stmt(c)
                Dim q = If(p < t.Count AndAlso t(p).Text = ";", p + 1, p)
                If q < t.Count AndAlso t(q).U = "ELSE" Then p = q + 1 : Stmt(run AndAlso Not c AndAlso Not Returned)
            Case Else
                Dim e = StmtEnd(p)
                If run Then Simple(p, e)
                p = Math.Max(e, p + 1)
        End Select
    End Sub

    ''' <summary>Where an IF condition starting at s ends: at the first statement keyword outside parentheses.</summary>
    Private Function CondEnd(s As Integer) As Integer
        Dim d = 0
        For i = s To t.Count - 1
            If t(i).Text = "(" Then d += 1
            If t(i).Text = ")" Then d -= 1
            If d = 0 AndAlso i > s AndAlso Starts.Contains(t(i).U) Then Return i
        Next
        Return t.Count
    End Function

    ''' <summary>Where the statement starting at s ends: ";", END/ELSE outside CASE, or the next statement's first keyword.</summary>
    Private Function StmtEnd(s As Integer) As Integer
        Dim d = 0, cases = 0, first = t(s).U, sawSel = False, sawSet = False
        For i = s To t.Count - 1
            Dim u = t(i).U
            If u = "(" Then d += 1
            If u = ")" Then d -= 1
            If d > 0 OrElse u = ")" Then Continue For
            If i > s Then
                If u = ";" OrElse (cases = 0 AndAlso (u = "END" OrElse u = "ELSE")) Then Return i
                Dim prev = t(i - 1).U
                Select Case u
                    Case "SELECT" : If Not (prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse first = "CREATE" OrElse first = "ALTER" OrElse ((first = "INSERT" OrElse first = "WITH") AndAlso Not sawSel)) Then Return i
                    Case "SET" : If Not ((first = "UPDATE" AndAlso Not sawSet) OrElse prev = "DELETE" OrElse prev = "UPDATE") Then Return i
                    Case "INSERT", "UPDATE", "DELETE" : If prev <> "ON" Then Return i
                    Case "IF" : If prev <> "TABLE" AndAlso prev <> "INDEX" AndAlso prev <> "VIEW" AndAlso prev <> "TRIGGER" Then Return i
                    Case Else : If Starts.Contains(u) AndAlso t(i).Kind = "w"c Then Return i
                End Select
            End If
            If u = "CASE" Then cases += 1
            If u = "END" AndAlso cases > 0 Then cases -= 1
            If u = "SELECT" OrElse u = "VALUES" Then sawSel = True
            If u = "SET" Then sawSet = True
        Next
        Return t.Count
    End Function

    Private Sub Simple(s As Integer, e As Integer)
        Dim u = t(s).U, n1 = If(s + 1 < e, t(s + 1), Nothing)
        Select Case u
            Case "DECLARE"
                For Each r In Split(t, s + 1, e)
                    Dim eq = r(0)
                    While eq < r(1) AndAlso t(eq).Text <> "=" : eq += 1 : End While
                    Vars(t(r(0)).Text) = If(eq < r(1), Eval(t, eq + 1, r(1)), DBNull.Value)
                Next
            Case "SET"
                If n1 IsNot Nothing AndAlso n1.IsVar AndAlso s + 2 < e AndAlso t(s + 2).Text = "=" Then Vars(n1.Text) = Eval(t, s + 3, e)
            Case "RETURN"
                If e > s + 1 Then Status = CInt(Eval(t, s + 1, e))
                Returned = True
            Case "PRINT", "USE", "COMMIT", "ROLLBACK"
            Case "WHILE", "GOTO", "RAISERROR", "THROW"
                Throw New SqlError(50000, u & " is not supported by the SQL Server stand-in")
            Case "EXEC", "EXECUTE"
                Exec(s + 1, e)
            Case "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "TRUNCATE", "WITH", "VALUES", "PRAGMA", "("
                If u = "SELECT" AndAlso n1 IsNot Nothing AndAlso n1.IsVar AndAlso s + 2 < e AndAlso t(s + 2).Text = "=" Then SelectInto(s, e) Else RunSql(Part(t, s, e))
            Case Else
                Exec(s, e)
        End Select
    End Sub

    ''' <summary>SELECT @v = expr, ... [FROM ...]: the last row's values go to the variables.</summary>
    Private Sub SelectInto(s As Integer, e As Integer)
        Dim from = Find(t, s + 1, e, "FROM")
        If from < 0 Then from = e
        Dim names As New List(Of String), exprs As New List(Of String)
        For Each r In Split(t, s + 1, from)
            names.Add(t(r(0)).Text) : exprs.Add(Rw(t, r(0) + 2, r(1)))
        Next
        Using c = Cmd("SELECT " & String.Join(", ", exprs) & " " & Rw(t, from, e)), r = c.ExecuteReader()
            While r.Read()
                For i = 0 To names.Count - 1
                    Vars(names(i)) = Norm(Results.SafeGet(r, i))
                Next
            End While
        End Using
    End Sub

    ''' <summary>EXEC [@rc =] name [args] (the tokens after EXEC).</summary>
    Private Sub Exec(s As Integer, e As Integer)
        Dim rc As String = Nothing, after = 0
        If t(s).IsVar AndAlso s + 1 < e AndAlso t(s + 1).Text = "=" Then rc = t(s).Text : s += 2
        Dim name = NameAt(t, s, after), args As New List(Of Arg)
        For Each r In Split(t, after, e)
            Dim a As New Arg, x = r(0), y = r(1)
            If t(x).IsVar AndAlso x + 1 < y AndAlso t(x + 1).Text = "=" Then a.Name = t(x).Text : x += 2
            If y - 1 > x AndAlso (t(y - 1).U = "OUTPUT" OrElse t(y - 1).U = "OUT") Then y -= 1 : a.OutVar = t(x).Text
            If t(x).U <> "DEFAULT" Then a.Value = Eval(t, x, y)
            args.Add(a)
        Next
        Dim callee = CallProc(name, args)
        For Each a In args
            If a.OutVar IsNot Nothing Then Vars(a.OutVar) = callee.Vars(a.Name)
        Next
        If rc IsNot Nothing Then Vars(rc) = CLng(callee.Status)
    End Sub

    ''' <summary>Runs a stored procedure (name parts as written) with the arguments; returns the callee's runner.</summary>
    Function CallProc(name As List(Of String), args As List(Of Arg)) As Runner
        Dim proc = name.Last(), schema = ""
        If name.Count >= 3 AndAlso name(0) <> "" AndAlso Not String.Equals(name(0), DbName, StringComparison.OrdinalIgnoreCase) Then schema = "[" & name(0) & "]."
        Dim params As String, body As String
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT params, body FROM " & schema & "__procs WHERE name = @n COLLATE NOCASE"
            c.Parameters.Add(New SqliteParameter("@n", proc))
            Using r = c.ExecuteReader()
                If Not r.Read() Then Throw New SqlError(2812, "Could not find stored procedure '" & proc & "'.")
                params = r.GetString(0) : body = r.GetString(1)
            End Using
        End Using
        Dim callee As New Runner(Db, DbName, W, True), pt = Lex(params), names As New List(Of String)
        For Each r In Split(pt, 0, pt.Count)
            Dim pname = pt(r(0)).Text, y = r(1), eq = r(0)
            While y - 1 > r(0) AndAlso (pt(y - 1).U = "OUTPUT" OrElse pt(y - 1).U = "OUT" OrElse pt(y - 1).U = "READONLY") : y -= 1 : End While
            While eq < y AndAlso pt(eq).Text <> "=" : eq += 1 : End While
            Dim a = args.FirstOrDefault(Function(z) String.Equals(z.Name, pname, StringComparison.OrdinalIgnoreCase))
            If a Is Nothing AndAlso names.Count < args.Count AndAlso args(names.Count).Name = "" Then a = args(names.Count) : a.Name = pname
            names.Add(pname)
            callee.Vars(pname) = If(a IsNot Nothing AndAlso a.Value IsNot Nothing, a.Value, If(eq < y, callee.Eval(pt, eq + 1, y), DBNull.Value))
        Next
        Dim bad = args.FirstOrDefault(Function(z) z.Name <> "" AndAlso Not callee.Vars.ContainsKey(z.Name))
        If bad IsNot Nothing Then Throw New SqlError(8145, bad.Name & " is not a parameter for procedure " & proc & ".")
        callee.Run(Lex(body))
        Return callee
    End Function

    Private Sub RunSql(x As List(Of Tok))
        x = ThroughView(Restructure(x))
        Dim u = x(0).U, tok As Byte = If(InProc, &HFF, &HFD)
        Using c = Cmd(Rw(x))
            If (u = "INSERT" OrElse u = "UPDATE" OrElse u = "DELETE") AndAlso Find(x, 0, x.Count, "RETURNING") < 0 Then
                Dim n = c.ExecuteNonQuery()
                W.Done(tok, &H10, If(u = "INSERT", &HC3, If(u = "DELETE", &HC4, &HC5)), n)
            Else
                Using r = c.ExecuteReader()
                    If r.FieldCount = 0 Then W.Done(tok, 0, 0, 0) Else Results.Send(W, r, tok)
                End Using
            End If
        End Using
    End Sub

    Function Eval(x As List(Of Tok), a As Integer, b As Integer) As Object
        Using c = Cmd("SELECT " & Rw(x, a, b))
            Return Norm(c.ExecuteScalar())
        End Using
    End Function

    Function Truth(x As List(Of Tok), a As Integer, b As Integer) As Boolean
        Using c = Cmd("SELECT CASE WHEN " & Rw(x, a, b) & " THEN 1 ELSE 0 END")
            Return CLng(c.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>A command for sql with the variables it uses (collected by Rw) bound as parameters.</summary>
    Function Cmd(sql As String) As SqliteCommand
        Dim c = Db.CreateCommand()
        c.CommandText = sql
        Try
            For Each v In Used
                Dim val As Object = Nothing
                If Not Vars.TryGetValue(v, val) Then Throw New SqlError(137, "Must declare the scalar variable """ & v & """.")
                c.Parameters.Add(New SqliteParameter(v.ToLowerInvariant(), val))
            Next
        Finally
            Used.Clear()
        End Try
        Return c
    End Function

    ''' <summary>A value as SQLite stores it: Long, Double, String (dates as 'yyyy-MM-dd HH:mm:ss.fff'), Byte() or DBNull.</summary>
    Shared Function Norm(v As Object) As Object
        Select Case True
            Case v Is Nothing : Return DBNull.Value
            Case TypeOf v Is Boolean : Return If(CBool(v), 1L, 0L)
            Case TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte : Return CLng(v)
            Case TypeOf v Is Single, TypeOf v Is Decimal : Return CDbl(v)
            Case TypeOf v Is DateTime : Return TdsType.DateText(CDate(v))
            Case TypeOf v Is Guid : Return v.ToString().ToUpperInvariant()
        End Select
        Return v
    End Function
End Class
