' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Program.vb: start-up (mono SqlServer.exe [port] [dataDir] [schemaDir]), the listener on 127.0.0.1, opening a
' database (one SQLite file <dataDir>/<name>.db per database, the others ATTACHed under their names so that
' [Kern].dbo.T and Sage500.dbo.T reach them) and creating missing databases from <schemaDir>/<name>.sql.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Module Program
    Public DataDir As String

    Sub Main(args() As String)
        Dim port = If(args.Length > 0, CInt(args(0)), 14330)
        DataDir = Path.GetFullPath(If(args.Length > 1, args(1), "data"))
        Directory.CreateDirectory(DataDir)
        SqliteFunction.RegisterFunction(GetType(Rv8))
        If args.Length > 2 Then Schema.CreateMissing(args(2))
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & port & ", databases in " & DataDir)
        Do
            Dim s As New Session(l.AcceptTcpClient())
            Dim th As New Threading.Thread(AddressOf s.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    Function DbFiles() As String()
        Dim f = Directory.GetFiles(DataDir, "*.db").Where(Function(x) x.EndsWith(".db")).ToArray()
        Array.Sort(f, StringComparer.OrdinalIgnoreCase)
        Return f
    End Function

    ''' <summary>Opens database name (default: the first by name) with the others attached; realName gets its file's spelling.</summary>
    Function Open(name As String, ByRef realName As String) As SqliteConnection
        Dim files = DbFiles()
        Dim file = files.FirstOrDefault(Function(f) name = "" OrElse String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase))
        If file Is Nothing Then Throw New SqlError(4060, "Cannot open database """ & name & """ requested by the login. The login failed.")
        realName = Path.GetFileNameWithoutExtension(file)
        Dim c As New SqliteConnection("Data Source=" & file)
        c.Open()
        Run(c, "PRAGMA busy_timeout = 20000")
        For Each f In files
            If f <> file Then Run(c, "ATTACH DATABASE '" & f.Replace("'", "''") & "' AS [" & Path.GetFileNameWithoutExtension(f) & "]")
        Next
        Return c
    End Function

    Sub Run(c As SqliteConnection, sql As String)
        Using cmd = c.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module

''' <summary>rv8(n): n as 8 big-endian bytes, the value of a rowversion column (see Schema.CreateTable).</summary>
<SqliteFunction(Name:="rv8", Arguments:=1, FuncType:=FunctionType.Scalar)>
Class Rv8
    Inherits SqliteFunction

    Public Overrides Function Invoke(args() As Object) As Object
        Dim b = BitConverter.GetBytes(Convert.ToInt64(args(0)))
        Array.Reverse(b)
        Return b
    End Function
End Class

''' <summary>Creates a database file from its schema file: T-SQL batches separated by lines "GO".</summary>
Module Schema
    Sub CreateMissing(schemaDir As String)
        Dim missing = Directory.GetFiles(schemaDir, "*.sql").Where(Function(f) Not File.Exists(DbPath(f))).ToList()
        ' every new file exists (empty) before any schema runs, so that each can reach the others
        For Each f In missing
            Using c As New SqliteConnection("Data Source=" & DbPath(f))
                c.Open()
                Program.Run(c, "PRAGMA journal_mode = WAL")
                Program.Run(c, "CREATE TABLE __procs(name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
                Program.Run(c, "CREATE TABLE __rv(n INTEGER)")
                Program.Run(c, "INSERT INTO __rv VALUES (0)")
            End Using
        Next
        For Each f In missing
            Dim name = "", errors = 0
            Using c = Program.Open(Path.GetFileNameWithoutExtension(f), name)
                For Each batch In Regex.Split(File.ReadAllText(f), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    Try
                        RunBatch(c, name, Lex(batch))
                    Catch ex As Exception
                        errors += 1
                        Console.Error.WriteLine(name & ".sql: " & ex.Message & vbLf & "  in: " & Left(batch.Trim(), 200))
                    End Try
                Next
            End Using
            Console.WriteLine("created " & DbPath(f) & If(errors > 0, " (" & errors & " batches failed)", ""))
        Next
    End Sub

    Private Function DbPath(schemaFile As String) As String
        Return Path.Combine(Program.DataDir, Path.GetFileNameWithoutExtension(schemaFile) & ".db")
    End Function

    Private Sub RunBatch(c As SqliteConnection, db As String, t As List(Of Tok))
        t = Clean(t)
        If t.Count = 0 Then Return
        Dim runner As New Runner(c, db, New TokenWriter, False)
        Dim i = If(t.Count > 2 AndAlso t(1).U = "OR" AndAlso t(2).U = "ALTER", 3, 1)
        If t(0).U = "CREATE" AndAlso (t(i).U = "PROC" OrElse t(i).U = "PROCEDURE") Then
            Dim after = 0, name = NameAt(t, i + 1, after).Last(), asAt = Find(t, after, t.Count, "AS")
            Dim ps = Part(t, after, asAt)
            If ps.Count > 0 AndAlso ps(0).Text = "(" AndAlso Match(ps, 0) = ps.Count - 1 Then ps = Part(ps, 1, ps.Count - 1)
            Using cmd = c.CreateCommand()
                cmd.CommandText = "INSERT OR REPLACE INTO __procs VALUES (@n, @p, @b)"
                cmd.Parameters.Add(New SqliteParameter("@n", name))
                cmd.Parameters.Add(New SqliteParameter("@p", Join(ps)))
                cmd.Parameters.Add(New SqliteParameter("@b", Join(Part(t, asAt + 1, t.Count))))
                cmd.ExecuteNonQuery()
            End Using
        ElseIf t(0).U = "CREATE" AndAlso t(1).U = "TABLE" Then
            For Each stmt In CreateTable(t, runner)
                Program.Run(c, stmt)
            Next
        Else
            runner.Run(t)
        End If
    End Sub

    ''' <summary>Drops what SQLite has no use for: CLUSTERED, CONSTRAINT name, ON [PRIMARY], WITH (index options), NOT FOR REPLICATION.</summary>
    Private Function Clean(t As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < t.Count
            Dim u = t(i).U, nx = If(i + 1 < t.Count, t(i + 1).Bare.ToUpperInvariant(), "")
            If u = "CLUSTERED" OrElse u = "NONCLUSTERED" OrElse u = "ROWGUIDCOL" OrElse u = "SPARSE" Then
                i += 1
            ElseIf u = "CONSTRAINT" OrElse ((u = "ON" OrElse u = "TEXTIMAGE_ON") AndAlso nx = "PRIMARY" AndAlso (i + 2 >= t.Count OrElse t(i + 2).U <> "KEY")) Then
                i += 2
            ElseIf u = "NOT" AndAlso nx = "FOR" Then
                i += 3
            ElseIf u = "WITH" AndAlso nx = "(" AndAlso i + 3 < t.Count AndAlso t(i + 3).Text = "=" Then
                i = Match(t, i + 1) + 1
            Else
                r.Add(t(i)) : i += 1
            End If
        End While
        Return r
    End Function

    ''' <summary>CREATE TABLE for SQLite, then its triggers: IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT
    ''' (or, when not the key, rowid copied in by a trigger); ROWVERSION/TIMESTAMP gets rv8(counter) on every
    ''' insert and update; text columns compare case-insensitively (COLLATE NOCASE); (MAX) goes.</summary>
    Private Function CreateTable(t As List(Of Tok), runner As Runner) As List(Of String)
        Dim open = 0
        While t(open).Text <> "(" : open += 1 : End While
        Dim table = t(open - 1).Bare, items = Split(t, open + 1, Match(t, open))
        ' a one-column table-level PRIMARY KEY on the identity column moves into the column
        Dim pk = "", idCol = ""
        For Each r In items
            If t(r(0)).U = "PRIMARY" AndAlso Split(t, r(0) + 3, Match(t, r(0) + 2)).Count = 1 Then pk = t(r(0) + 3).Bare
            If Part(t, r(0), r(1)).Any(Function(x) x.U = "IDENTITY") Then idCol = t(r(0)).Bare
        Next
        Dim pkToColumn = pk <> "" AndAlso String.Equals(pk, idCol, StringComparison.OrdinalIgnoreCase)
        Dim cols As New List(Of String), extra As New List(Of String)
        Dim trig = Function(prefix As String, ev As String, body As String) String.Format("CREATE TRIGGER [__{0}_{1}] AFTER {2} ON [{1}] BEGIN {3} END", prefix, table, ev, body)
        For Each r In items
            Dim it = Part(t, r(0), r(1)), col = it(0).Bare, ty = If(it.Count > 1, it(1).U, "")
            If it(0).U = "PRIMARY" AndAlso pkToColumn Then Continue For
            Dim idAt = it.FindIndex(Function(x) x.U = "IDENTITY")
            Dim notNull = it.FindIndex(Function(x) x.U = "NOT")
            If notNull > 0 AndAlso (idAt > 0 OrElse ty = "TIMESTAMP" OrElse ty = "ROWVERSION") Then it.RemoveRange(notNull, 2)   ' filled in by triggers
            idAt = it.FindIndex(Function(x) x.U = "IDENTITY")
            If idAt > 0 Then
                Dim args = idAt + 1 < it.Count AndAlso it(idAt + 1).Text = "("
                Dim seed = If(args, Val(it(idAt + 2).Text), 1)
                it.RemoveRange(idAt, If(args, Match(it, idAt + 1) + 1 - idAt, 1))
                If pkToColumn OrElse it.Any(Function(x) x.U = "PRIMARY") Then
                    cols.Add(it(0).Text & " INTEGER PRIMARY KEY AUTOINCREMENT")
                    If seed > 1 Then extra.Add("INSERT INTO sqlite_sequence(name, seq) VALUES ('" & table & "', " & (seed - 1) & ")")
                    Continue For
                End If
                extra.Add(trig("id", "INSERT", "UPDATE [" & table & "] SET [" & col & "] = NEW.rowid WHERE rowid = NEW.rowid AND NEW.[" & col & "] IS NULL;"))
            End If
            If ty = "TIMESTAMP" OrElse ty = "ROWVERSION" Then
                it(1) = New Tok("w"c, "ROWVERSION")
                Dim body = "UPDATE __rv SET n = n + 1; UPDATE [" & table & "] SET [" & col & "] = rv8((SELECT n FROM __rv)) WHERE rowid = NEW.rowid;"
                extra.Add(trig("rvi", "INSERT", body))
                extra.Add(trig("rvu", "UPDATE", body))
            End If
            If it.Count > 4 AndAlso it(2).Text = "(" AndAlso it(3).U = "MAX" Then it.RemoveRange(2, 3)
            If (ty.Contains("CHAR") OrElse ty.Contains("TEXT")) AndAlso Not it.Any(Function(x) x.U = "COLLATE") Then
                it.InsertRange(If(it.Count > 2 AndAlso it(2).Text = "(", Match(it, 2) + 1, 2), Lex("COLLATE NOCASE"))
            End If
            cols.Add(runner.Rw(it))
        Next
        extra.Insert(0, "CREATE TABLE [" & table & "] (" & String.Join(", ", cols) & ")")
        Return extra
    End Function
End Module
