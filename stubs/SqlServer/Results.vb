' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Results.vb: sends a SQLite result set as COLMETADATA and ROW tokens, choosing each column's SQL Server type
' from its declared type in the schema (INT reads back as int, DATETIME as datetime, ROWVERSION as binary(8),
' DECIMAL(p,s)/MONEY as decimal, BIT as bit, ...), or, for expressions, from the values.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Module Results
    Function SafeGet(r As SqliteDataReader, i As Integer) As Object
        Try
            Return r.GetValue(i)
        Catch ex As Exception
            Return DBNull.Value   ' text that Mono.Data.Sqlite cannot read as the declared type (a bad date)
        End Try
    End Function

    Sub Send(w As TokenWriter, r As SqliteDataReader, doneToken As Byte)
        Dim n = r.FieldCount, rows As New List(Of Object())
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                row(i) = SafeGet(r, i)
            Next
            rows.Add(row)
        End While
        Dim types As New List(Of TdsType), names As New List(Of String)
        For i = 0 To n - 1
            Dim name = r.GetName(i), ci = i
            Dim vals = rows.Select(Function(x) x(ci)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
            Dim ty = If(name = "last_insert_rowid()", New TdsType(&H6A, 17, 38, 0), ColType(r.GetDataTypeName(i), vals))
            types.Add(ty)
            names.Add(If(Regex.IsMatch(name, "^[A-Za-z_#][\w@#$ ]*$"), name, ""))   ' unnamed expressions have no name
            For Each row In rows
                row(i) = Coerce(ty, row(i))
            Next
        Next
        w.ColMetadata(types, names)
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                w.Value(types(i), row(i))
            Next
        Next
        w.Done(doneToken, &H10, &HC1, rows.Count)
    End Sub

    Private Function Integral(v As Object) As Boolean
        Return TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte
    End Function

    Private Function IsDateText(v As Object) As Boolean
        Return TypeOf v Is DateTime OrElse (TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d(\.\d+)?)?)?$"))
    End Function

    ''' <summary>The SQL Server type for a column of the declared type decl holding vals (non-null values).</summary>
    Function ColType(decl As String, vals As List(Of Object)) As TdsType
        Dim d = decl.ToUpperInvariant(), b = Regex.Match(d, "^\w*").Value, nums = Regex.Matches(d, "\d+")
        Select Case b
            Case "INT", "MEDIUMINT" : Return New TdsType(&H26, 4)
            Case "BIGINT" : Return New TdsType(&H26, 8)
            Case "SMALLINT" : Return New TdsType(&H26, 2)
            Case "TINYINT" : Return New TdsType(&H26, 1)
            Case "BIT", "BOOL", "BOOLEAN" : Return New TdsType(&H68, 1)
            Case "FLOAT", "DOUBLE" : Return New TdsType(&H6D, 8)
            Case "REAL" : Return New TdsType(&H6D, 4)
            Case "MONEY" : Return New TdsType(&H6A, 17, 19, 4)
            Case "SMALLMONEY" : Return New TdsType(&H6A, 17, 10, 4)
            Case "DECIMAL", "NUMERIC"
                Return New TdsType(&H6A, 17, CByte(If(nums.Count > 0, CInt(nums(0).Value), 18)), CByte(If(nums.Count > 1, CInt(nums(1).Value), 0)))
            Case "DATETIME", "DATETIME2", "DATE", "SMALLDATETIME", "DATETIMEOFFSET" : Return New TdsType(&H6F, 8)
            Case "ROWVERSION", "TIMESTAMP" : Return New TdsType(&HAD, 8) With {.UserType = 80}
            Case "UNIQUEIDENTIFIER" : Return New TdsType(&H24, 16)
            Case "BINARY", "VARBINARY", "IMAGE", "BLOB" : Return Sized(&HA5, vals, 8000)
            Case "", "INTEGER"
                If vals.All(AddressOf Integral) Then Return New TdsType(&H26, If(vals.All(Function(v) Math.Abs(CLng(v) + 0.5) < Integer.MaxValue), 4, 8))
                If b = "" Then
                    If vals.All(Function(v) Integral(v) OrElse TypeOf v Is Double OrElse TypeOf v Is Single) Then Return New TdsType(&H6D, 8)
                    If vals.All(Function(v) TypeOf v Is Decimal) Then Return New TdsType(&H6A, 17, 38, CByte(vals.Max(Function(v) (Decimal.GetBits(CDec(v))(3) >> 16) And 255)))
                    If vals.All(Function(v) TypeOf v Is Boolean) Then Return New TdsType(&H68, 1)
                    If vals.All(AddressOf IsDateText) Then Return New TdsType(&H6F, 8)
                    If vals.All(Function(v) TypeOf v Is Byte()) Then Return Sized(&HA5, vals, 8000)
                End If
        End Select
        Return Sized(&HE7, vals, 4000)
    End Function

    ''' <summary>nvarchar(4000) / varbinary(8000), or the (max) form when a value is longer.</summary>
    Private Function Sized(code As Byte, vals As List(Of Object), max As Integer) As TdsType
        Dim longest = vals.Select(Function(v) If(TypeOf v Is Byte(), CType(v, Byte()).Length, Convert.ToString(v).Length)).DefaultIfEmpty(0).Max()
        Return New TdsType(code, If(longest > max, &HFFFF, 8000))
    End Function

    ''' <summary>v converted for TokenWriter.Value of type t; DBNull when it cannot be.</summary>
    Function Coerce(t As TdsType, v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Try
            Select Case t.Code
                Case &H26 : If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
                    Return If(TypeOf v Is String, CLng(Double.Parse(CStr(v), inv)), CLng(v))
                Case &H68 : Return If(TypeOf v Is String, CStr(v) = "1" OrElse CStr(v).ToLowerInvariant() = "true", CBool(v))
                Case &H6D : Return If(TypeOf v Is String, Double.Parse(CStr(v), inv), CDbl(v))
                Case &H6A : Return If(TypeOf v Is String, Decimal.Parse(CStr(v), Globalization.NumberStyles.Float, inv), CDec(v))
                Case &H6F : Return If(TypeOf v Is DateTime, v, DateTime.Parse(CStr(v), inv))
                Case &H24 : Return If(TypeOf v Is Guid, v, If(TypeOf v Is Byte(), New Guid(CType(v, Byte())), New Guid(CStr(v))))
                Case &HE7
                    If TypeOf v Is DateTime Then Return TdsType.DateText(CDate(v))
                    If TypeOf v Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(v, Byte()))
                    If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
                    Return Convert.ToString(v, inv)
                Case Else
                    If TypeOf v Is Byte() Then Return v
                    If Integral(v) Then
                        Dim b = BitConverter.GetBytes(CLng(v)) : Array.Reverse(b) : Return b
                    End If
                    Return Text.Encoding.Unicode.GetBytes(Convert.ToString(v, inv))
            End Select
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function
End Module
