' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' Tds.vb: TDS 7.4 messages ([MS-TDS]): packets, a payload reader, a token writer and the data types.
Imports System.IO
Imports System.Text

''' <summary>Reads and writes whole TDS messages (split into packets) on a socket stream.</summary>
Class TdsStream
    ReadOnly s As Stream
    Public PacketSize As Integer = 4096

    Sub New(s As Stream)
        Me.s = s
    End Sub

    ''' <summary>The next message's payload (all its packets), or Nothing when the client has gone.</summary>
    Function ReadMessage(ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream, hdr(7) As Byte
        Do
            If Not ReadFull(hdr) Then Return Nothing
            type = hdr(0)
            Dim body(hdr(2) * 256 + hdr(3) - 9) As Byte
            If Not ReadFull(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(b() As Byte) As Boolean
        Dim n = 0
        While n < b.Length
            Dim k = s.Read(b, n, b.Length - n)
            If k <= 0 Then Return False
            n += k
        End While
        Return True
    End Function

    Sub WriteMessage(type As Byte, data() As Byte)
        Dim max = PacketSize - 8, pos = 0, id = 1
        Do
            Dim n = Math.Min(max, data.Length - pos), last = pos + n >= data.Length
            Dim pk(n + 7) As Byte
            pk(0) = type : pk(1) = If(last, 1, 0) : pk(2) = CByte((n + 8) >> 8) : pk(3) = CByte((n + 8) And 255)
            pk(5) = 51 : pk(6) = CByte(id And 255)
            Array.Copy(data, pos, pk, 8, n)
            s.Write(pk, 0, pk.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

''' <summary>Little-endian reader over a message payload.</summary>
Class Rd
    ReadOnly b() As Byte
    Public Pos As Integer

    Sub New(b() As Byte)
        Me.b = b
    End Sub

    ReadOnly Property More As Boolean
        Get
            Return Pos < b.Length
        End Get
    End Property
    Function Peek() As Byte
        Return b(Pos)
    End Function
    Function U8() As Byte
        Pos += 1 : Return b(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(b, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(b, Pos - 4)
    End Function
    Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(b, Pos - 8)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(b, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Function Chars(n As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(2 * n))
    End Function
    Function BStr() As String
        Return Chars(U8())
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2+ batches, RPCs and transaction requests start with it).</summary>
    Sub SkipHeaders()
        Pos += BitConverter.ToInt32(b, Pos)
    End Sub
End Class

''' <summary>A TDS data type: the TYPE_INFO of a parameter or result column.</summary>
Class TdsType
    Public Code As Byte, Len As Integer, Prec As Byte, Scale As Byte, UserType As Integer

    Sub New(code As Byte, len As Integer, Optional prec As Byte = 0, Optional scale As Byte = 0)
        Me.Code = code : Me.Len = len : Me.Prec = prec : Me.Scale = scale
    End Sub

    ''' <summary>Value length prefix: "f" fixed, "b" one byte, "u" two bytes (or PLP when Len is &amp;HFFFF), "l" four bytes.</summary>
    Function Prefix() As Char
        Select Case Code
            Case &H1F, &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3C, &H7A, &H3D, &H3A : Return "f"c
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF : Return "u"c
            Case &H22, &H23, &H63 : Return "l"c
            Case Else : Return "b"c
        End Select
    End Function

    Shared Function ReadInfo(r As Rd) As TdsType
        Dim c = r.U8(), t As New TdsType(c, 0)
        Select Case c
            Case &H1F : t.Len = 0
            Case &H30, &H32 : t.Len = 1
            Case &H34 : t.Len = 2
            Case &H38, &H3B, &H7A, &H3A : t.Len = 4
            Case &H7F, &H3E, &H3C, &H3D : t.Len = 8
            Case &H6A, &H6C, &H37, &H3F : t.Len = r.U8() : t.Prec = r.U8() : t.Scale = r.U8()
            Case &H28 : t.Len = 3
            Case &H29, &H2A, &H2B : t.Scale = r.U8()
            Case &HA5, &HAD : t.Len = r.U16()
            Case &HA7, &HAF, &HE7, &HEF : t.Len = r.U16() : r.Pos += 5
            Case &H22 : t.Len = r.I32()
            Case &H23, &H63 : t.Len = r.I32() : r.Pos += 5
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F, &H25, &H27, &H2D, &H2F : t.Len = r.U8()
            Case Else : Throw New NotSupportedException("TDS type 0x" & c.ToString("X2") & " is not supported")
        End Select
        Return t
    End Function

    ''' <summary>Reads a value of this type and returns it as SQLite stores it (Long, Double, String, Byte(), DBNull).</summary>
    Function ReadValue(r As Rd) As Object
        Dim n As Long
        Select Case Prefix()
            Case "f"c : n = Len
            Case "b"c : n = r.U8()
            Case "l"c : n = CUInt(r.I32()) : If n = UInteger.MaxValue Then Return DBNull.Value
            Case Else
                If Len = &HFFFF Then Return ReadPlp(r)
                n = r.U16() : If n = &HFFFF Then Return DBNull.Value
        End Select
        If Code = &H1F OrElse (n = 0 AndAlso Prefix() = "b"c AndAlso Code <> &H27 AndAlso Code <> &H2F) Then Return DBNull.Value
        Return Decode(r.Bytes(CInt(n)))
    End Function

    Private Function ReadPlp(r As Rd) As Object
        If r.I64() = -1 Then Return DBNull.Value
        Dim ms As New MemoryStream
        Do
            Dim k = r.I32()
            If k = 0 Then Exit Do
            ms.Write(r.Bytes(k), 0, k)
        Loop
        Return Decode(ms.ToArray())
    End Function

    Private Function Decode(d() As Byte) As Object
        Select Case Code
            Case &H30, &H32, &H34, &H38, &H7F, &H26, &H68
                Select Case d.Length
                    Case 1 : Return CLng(d(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(d, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(d, 0))
                    Case Else : Return BitConverter.ToInt64(d, 0)
                End Select
            Case &H3B, &H3E, &H6D : Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &H3C, &H7A, &H6E
                Dim m = If(d.Length = 4, BitConverter.ToInt32(d, 0), (CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4))
                Return CDbl(m / 10000D)
            Case &H6A, &H6C, &H37, &H3F
                Dim v As Decimal = 0
                For i = d.Length - 1 To 1 Step -1
                    v = v * 256 + d(i)
                Next
                v /= CDec(Math.Pow(10, Scale))
                Return CDbl(If(d(0) = 0, -v, v))
            Case &H3D, &H3A, &H6F
                If d.Length = 4 Then Return DateText(New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2)))
                Return DateText(New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, 4) * 10 / 3.0)))
            Case &H28, &H29, &H2A, &H2B
                Dim tl = If(Code = &H28, 0, If(Scale <= 2, 3, If(Scale <= 4, 4, 5))), t As Long = 0, days As Long = 0
                For i = tl - 1 To 0 Step -1
                    t = t * 256 + d(i)
                Next
                Dim dt = New DateTime(t * CLng(10 ^ (7 - Scale)))
                If Code = &H29 Then Return dt.ToString("HH:mm:ss.fff")
                days = d(tl) + d(tl + 1) * 256L + d(tl + 2) * 65536L
                dt = dt.AddDays(days)
                If Code = &H2B Then dt = dt.AddMinutes(BitConverter.ToInt16(d, tl + 3))
                Return DateText(dt)
            Case &H24 : Return New Guid(d).ToString().ToUpperInvariant()
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(d)
            Case &HA7, &HAF, &H23, &H27, &H2F : Return Latin.GetString(d)
            Case Else : Return d
        End Select
    End Function

    Shared ReadOnly Latin As Encoding = Encoding.GetEncoding(28591)   ' varchar parameters (close to code page 1252)

    ''' <summary>How dates are stored in SQLite.</summary>
    Shared Function DateText(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The result type that sends values back for a parameter of this type (OUTPUT parameters).</summary>
    Function ForOutput() As TdsType
        Select Case Code
            Case &H30, &H34, &H38, &H7F, &H26 : Return New TdsType(&H26, Len)
            Case &H32, &H68 : Return New TdsType(&H68, 1)
            Case &H3B, &H3E, &H6D : Return New TdsType(&H6D, 8)
            Case &H3C, &H7A, &H6E : Return New TdsType(&H6A, 17, 19, 4)
            Case &H6A, &H6C, &H37, &H3F : Return New TdsType(&H6A, 17, Prec, Scale)
            Case &H24 : Return New TdsType(&H24, 16)
            Case &H3A, &H3D, &H6F, &H28, &H2A, &H2B : Return New TdsType(&H6F, 8)
            Case &HA5, &HAD, &H22, &H25, &H2D : Return New TdsType(&HA5, &HFFFF)
            Case Else : Return New TdsType(&HE7, &HFFFF)
        End Select
    End Function
End Class

''' <summary>Builds a response token stream; TdsStream.WriteMessage sends it.</summary>
Class TokenWriter
    Inherits BinaryWriter
    Private lastDone As Long = -1
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' SQL_Latin1_General_CP1_CI_AS

    Sub New()
        MyBase.New(New MemoryStream, Encoding.Unicode)
    End Sub

    Sub BStr(s As String)
        Write(CByte(s.Length)) : Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsStr(s As String)
        Write(CUShort(s.Length)) : Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token whose body starts with a two-byte length (ENVCHANGE, LOGINACK, ERROR).</summary>
    Sub Sized(token As Byte, body As Action(Of TokenWriter))
        Dim w As New TokenWriter
        body(w)
        Dim b = w.Bytes()
        Write(token) : Write(CUShort(b.Length)) : Write(b)
    End Sub

    ''' <summary>ENVCHANGE; values are strings (B_VARCHAR) or byte arrays (B_VARBYTE).</summary>
    Sub EnvChange(type As Byte, ParamArray vals() As Object)
        Sized(&HE3, Sub(w)
                        w.Write(type)
                        For Each v In vals
                            Dim b = If(TypeOf v Is String, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte()))
                            w.Write(CByte(If(TypeOf v Is String, b.Length \ 2, b.Length))) : w.Write(b)
                        Next
                    End Sub)
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF); every one but the last of a response gets DONE_MORE.</summary>
    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        Write(token)
        lastDone = BaseStream.Position
        Write(CUShort(status Or 1)) : Write(CUShort(curCmd)) : Write(count)
    End Sub
    ReadOnly Property HasDone As Boolean
        Get
            Return lastDone >= 0
        End Get
    End Property

    Sub [Error](number As Integer, msg As String, Optional proc As String = "")
        Sized(&HAA, Sub(w)
                        w.Write(number) : w.Write(CByte(1)) : w.Write(CByte(16)) : w.UsStr(msg) : w.BStr("SQLITE") : w.BStr(proc) : w.Write(1)
                    End Sub)
    End Sub

    Sub TypeInfo(t As TdsType)
        Write(t.Code)
        Select Case t.Code
            Case &H6A : Write(CByte(17)) : Write(t.Prec) : Write(t.Scale)
            Case &HE7 : Write(CUShort(t.Len)) : Write(Collation)
            Case &HA5, &HAD : Write(CUShort(t.Len))
            Case Else : Write(CByte(t.Len))
        End Select
    End Sub

    Sub ColMetadata(types As List(Of TdsType), names As List(Of String))
        Write(CByte(&H81)) : Write(CUShort(types.Count))
        For i = 0 To types.Count - 1
            Write(types(i).UserType) : Write(CUShort(1)) : TypeInfo(types(i)) : BStr(names(i))
        Next
    End Sub

    ''' <summary>Writes v (already converted by Coerce, or DBNull) in the format of t.</summary>
    Sub Value(t As TdsType, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case t.Code
            Case &HE7, &HA5, &HAD
                Dim b = If(isNull, Nothing, If(TypeOf v Is String, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte())))
                If t.Len <> &HFFFF Then
                    Write(CUShort(If(isNull, &HFFFF, b.Length))) : If Not isNull Then Write(b)
                ElseIf isNull Then
                    Write(-1L)
                Else
                    Write(CLng(b.Length))
                    If b.Length > 0 Then Write(b.Length) : Write(b)
                    Write(0)
                End If
                Return
        End Select
        If isNull Then Write(CByte(0)) : Return
        Select Case t.Code
            Case &H26
                Write(CByte(t.Len))
                Select Case t.Len
                    Case 1 : Write(CByte(v))
                    Case 2 : Write(CShort(v))
                    Case 4 : Write(CInt(v))
                    Case Else : Write(CLng(v))
                End Select
            Case &H68 : Write(CByte(1)) : Write(CBool(v))
            Case &H6D
                Write(CByte(t.Len))
                If t.Len = 4 Then Write(CSng(v)) Else Write(CDbl(v))
            Case &H6A
                Dim d = Decimal.Round(CDec(v), t.Scale) + New Decimal(0, 0, 0, False, t.Scale)
                Dim bits = Decimal.GetBits(d)
                Write(CByte(17)) : Write(CByte(If(d < 0, 0, 1))) : Write(bits(0)) : Write(bits(1)) : Write(bits(2)) : Write(0)
            Case &H6F
                Dim d = CDate(v), days = (d.Date - New DateTime(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                Write(CByte(8)) : Write(days) : Write(CUInt(ticks))
            Case &H24 : Write(CByte(16)) : Write(CType(v, Guid).ToByteArray())
        End Select
    End Sub

    Function Bytes() As Byte()
        Flush()
        Return CType(BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>The finished response: the last DONE loses DONE_MORE, and an empty response gets a DONE.</summary>
    Function Finish() As Byte()
        If lastDone < 0 Then Done(&HFD, 0, 0, 0)
        Dim b = Bytes()
        b(CInt(lastDone)) = CByte(b(CInt(lastDone)) And &HFE)
        Return b
    End Function
End Class
