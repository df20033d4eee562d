' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Session.vb: one client connection: PRELOGIN, LOGIN7, SQL batches, RPCs (sp_executesql and procedures),
' transaction manager requests and attention, each answered with one token stream.
Imports System.Net.Sockets
Imports System.Text
Imports Mono.Data.Sqlite

Class Session
    ReadOnly client As TcpClient, tds As TdsStream
    Private db As SqliteConnection, dbName As String, tranId As Long

    Sub New(client As TcpClient)
        Me.client = client
        tds = New TdsStream(client.GetStream())
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Byte, msg = tds.ReadMessage(type)
                If msg Is Nothing Then Exit Do
                If type = &H12 Then tds.WriteMessage(4, Prelogin()) : Continue Do
                Dim w As New TokenWriter, size = 0
                Try
                    Select Case type
                        Case &H10 : size = Login(msg, w)
                        Case 1
                            Dim r As New Rd(msg)
                            r.SkipHeaders()
                            Call New Runner(db, dbName, w, False).Run(Lex(Encoding.Unicode.GetString(msg, r.Pos, msg.Length - r.Pos)))
                        Case 3 : Rpc(New Rd(msg), w)
                        Case &HE : Tran(New Rd(msg), w)
                        Case 6 : w.Done(&HFD, &H20, 0, 0)
                    End Select
                Catch ex As Exception
                    Dim se = TryCast(ex, SqlError)
                    w.Error(If(se Is Nothing, 50000, se.Number), ex.Message.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Last())
                    w.Done(&HFD, 2, 0, 0)
                End Try
                tds.WriteMessage(4, w.Finish())
                If size > 0 Then tds.PacketSize = size
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("connection ended: " & ex.Message)
        Finally
            client.Close()
            If db IsNot Nothing Then db.Dispose()
        End Try
    End Sub

    ''' <summary>PRELOGIN answer: version 11.0, ENCRYPTION = 2 (not supported), no instance, no MARS.</summary>
    Private Shared Function Prelogin() As Byte()
        Dim opts = {New Byte() {11, 0, 12, 56, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim head As New List(Of Byte), data As New List(Of Byte), off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            head.AddRange({CByte(i), CByte(off >> 8), CByte(off And 255), 0, CByte(opts(i).Length)})
            data.AddRange(opts(i)) : off += opts(i).Length
        Next
        head.Add(&HFF)
        Return head.Concat(data).ToArray()
    End Function

    ''' <summary>LOGIN7: any login is accepted; opens the database it names. Returns the packet size to use next.</summary>
    Private Function Login(msg() As Byte, w As TokenWriter) As Integer
        Dim size = BitConverter.ToInt32(msg, 8)
        Dim name = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), BitConverter.ToUInt16(msg, 70) * 2)
        db = Program.Open(name, dbName)
        size = If(size < 512 OrElse size > 32767, 4096, size)
        w.EnvChange(1, dbName, "master")
        w.EnvChange(7, TokenWriter.Collation, New Byte() {})
        w.EnvChange(2, "us_english", "")
        w.EnvChange(4, size.ToString(), "4096")
        w.Sized(&HAD, Sub(x)
                          x.Write(CByte(1)) : x.Write(New Byte() {&H74, 0, 0, 4}) : x.BStr("Microsoft SQL Server")
                          x.Write(New Byte() {11, 0, 12, 56})
                      End Sub)
        w.Done(&HFD, 0, 0, 0)
        Return size
    End Function

    Private Class Param
        Public Name As String, Out As Boolean, Type As TdsType, Value As Object
    End Class

    ''' <summary>RPC: sp_executesql (by name or ProcID 10) or a stored procedure by name.</summary>
    Private Sub Rpc(r As Rd, w As TokenWriter)
        r.SkipHeaders()
        While r.More
            Dim nl = r.U16(), name = If(nl = &HFFFF, If(r.U16() = 10, "sp_executesql", "?"), r.Chars(nl))
            r.U16()
            Dim ps As New List(Of Param)
            While r.More AndAlso r.Peek() <> &HFF AndAlso r.Peek() <> &H80
                Dim p As New Param With {.Name = r.BStr(), .Out = (r.U8() And 1) <> 0}
                p.Type = TdsType.ReadInfo(r)
                p.Value = p.Type.ReadValue(r)
                ps.Add(p)
            End While
            Dim run As Runner
            If name.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                run = New Runner(db, dbName, w, True)
                For Each p In ps.Skip(2)
                    If run.Vars.ContainsKey(p.Name) Then Throw New SqlError(134, "The variable name '" & p.Name & "' has already been declared. Variable names must be unique within a query batch or stored procedure.")
                    run.Vars(p.Name) = p.Value
                Next
                run.Run(Lex(CStr(ps(0).Value)))
            Else
                Dim after = 0
                run = New Runner(db, dbName, w, True).CallProc(NameAt(Lex(name), 0, after),
                    ps.Select(Function(p) New Arg With {.Name = p.Name, .Value = p.Value}).ToList())
            End If
            w.Write(CByte(&H79)) : w.Write(run.Status)
            For i = 0 To ps.Count - 1
                If Not ps(i).Out Then Continue For
                Dim ot = ps(i).Type.ForOutput(), v As Object = DBNull.Value
                run.Vars.TryGetValue(ps(i).Name, v)
                w.Write(CByte(&HAC)) : w.Write(CUShort(i)) : w.BStr(ps(i).Name) : w.Write(CByte(1)) : w.Write(0) : w.Write(CUShort(0))
                w.TypeInfo(ot) : w.Value(ot, Results.Coerce(ot, v))
            Next
            w.Done(&HFE, 0, 0, 0)
            If r.More Then r.U8()
        End While
    End Sub

    ''' <summary>Transaction manager request: begin, commit, rollback (or to a savepoint), save.</summary>
    Private Sub Tran(r As Rd, w As TokenWriter)
        r.SkipHeaders()
        Dim desc = BitConverter.GetBytes(tranId)
        Select Case r.U16()
            Case 5
                Exec("BEGIN IMMEDIATE")
                tranId += 1
                w.EnvChange(8, BitConverter.GetBytes(tranId), New Byte() {})
            Case 7
                Exec("COMMIT")
                w.EnvChange(9, New Byte() {}, desc)
            Case 8
                Dim name = If(r.More, r.BStr(), "")
                If name <> "" Then
                    Exec("ROLLBACK TO [" & name & "]")
                Else
                    Try : Exec("ROLLBACK") : Catch ex As SqliteException : End Try
                    w.EnvChange(10, New Byte() {}, desc)
                End If
            Case 9
                Exec("SAVEPOINT [" & r.BStr() & "]")
        End Select
        w.Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub Exec(sql As String)
        Using c = db.CreateCommand()
            c.CommandText = sql
            c.ExecuteNonQuery()
        End Using
    End Sub
End Class
