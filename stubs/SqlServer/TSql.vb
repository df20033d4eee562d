' Stands in for SQL Server: written for this project, it runs the T-SQL that SqlClient sends on SQLite.
' TSql.vb: the T-SQL tokenizer and the token helpers that the rewriting and the interpreter share.
Imports System.Text

''' <summary>A token: Kind w word (keywords, names, @variables), q [quoted] or "quoted" name, s 'string', n number, p punctuation.</summary>
Class Tok
    Public ReadOnly Kind As Char, Text As String, U As String

    Sub New(kind As Char, text As String)
        Me.Kind = kind : Me.Text = text : U = text.ToUpperInvariant()
    End Sub

    ReadOnly Property IsName As Boolean
        Get
            Return Kind = "w"c OrElse Kind = "q"c
        End Get
    End Property
    ReadOnly Property IsVar As Boolean
        Get
            Return Kind = "w"c AndAlso Text.StartsWith("@") AndAlso Not Text.StartsWith("@@")
        End Get
    End Property
    ''' <summary>The name without its brackets or quotes.</summary>
    ReadOnly Property Bare As String
        Get
            Return If(Kind = "q"c, Text.Substring(1, Text.Length - 2), Text)
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

Module TSql
    ''' <summary>Splits T-SQL into tokens; comments and white space go, N'..' becomes '..'.</summary>
    Function Lex(sql As String) As List(Of Tok)
        Dim t As New List(Of Tok), i = 0, n = sql.Length
        While i < n
            Dim c = sql(i), j = i + 1
            Dim nx = If(j < n, sql(j), ControlChars.NullChar)
            If Char.IsWhiteSpace(c) Then
                i = j : Continue While
            ElseIf c = "-"c AndAlso nx = "-"c Then
                j = sql.IndexOf(ControlChars.Lf, i) : i = If(j < 0, n, j) : Continue While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                j = sql.IndexOf("*/", i + 2) : i = If(j < 0, n, j + 2) : Continue While
            ElseIf (c = "N"c OrElse c = "n"c) AndAlso nx = "'"c Then
                i = j : Continue While
            ElseIf c = "'"c OrElse c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, c)
                Do
                    j = sql.IndexOf(close, j)
                    If j < 0 Then j = n - 1 : Exit Do
                    If j + 1 < n AndAlso sql(j + 1) = close Then j += 2 Else Exit Do
                Loop
                j += 1
                t.Add(New Tok(If(c = "'"c, "s"c, "q"c), sql.Substring(i, j - i)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                If c = "0"c AndAlso (nx = "x"c OrElse nx = "X"c) Then
                    j += 1
                    While j < n AndAlso Uri.IsHexDigit(sql(j)) : j += 1 : End While
                Else
                    While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c OrElse
                        ((sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso j + 1 < n AndAlso (Char.IsDigit(sql(j + 1)) OrElse sql(j + 1) = "-"c OrElse sql(j + 1) = "+"c)) OrElse
                        ((sql(j) = "-"c OrElse sql(j) = "+"c) AndAlso (sql(j - 1) = "e"c OrElse sql(j - 1) = "E"c)))
                        j += 1
                    End While
                End If
                t.Add(New Tok("n"c, sql.Substring(i, j - i)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
                t.Add(New Tok("w"c, sql.Substring(i, j - i)))
            Else
                If j < n AndAlso Array.IndexOf({"<=", ">=", "<>", "!=", "||", "!<", "!>", "+=", "-="}, sql.Substring(i, 2)) >= 0 Then j += 1
                t.Add(New Tok("p"c, sql.Substring(i, j - i)))
            End If
            i = j
        End While
        Return t
    End Function

    ''' <summary>Index of the ")" that closes the "(" at i (or the end).</summary>
    Function Match(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For k = i To t.Count - 1
            If t(k).Text = "(" Then d += 1
            If t(k).Text = ")" Then d -= 1 : If d = 0 Then Return k
        Next
        Return t.Count
    End Function

    ''' <summary>Ranges [from, to) of the parts of t between a and b that are separated by sep at paren depth 0.</summary>
    Function Split(t As List(Of Tok), a As Integer, b As Integer, Optional sep As String = ",") As List(Of Integer())
        Dim r As New List(Of Integer()), d = 0, s = a
        For k = a To b - 1
            If t(k).Text = "(" Then d += 1
            If t(k).Text = ")" Then d -= 1
            If d = 0 AndAlso t(k).U = sep Then r.Add({s, k}) : s = k + 1
        Next
        If b > s Then r.Add({s, b})
        Return r
    End Function

    ''' <summary>Index of the first word w at paren depth 0 in [a, b), or -1.</summary>
    Function Find(t As List(Of Tok), a As Integer, b As Integer, ParamArray words() As String) As Integer
        Dim d = 0
        For k = a To b - 1
            If t(k).Text = "(" Then d += 1
            If t(k).Text = ")" Then d -= 1
            If d = 0 AndAlso t(k).Kind = "w"c AndAlso Array.IndexOf(words, t(k).U) >= 0 Then Return k
        Next
        Return -1
    End Function

    Function Join(t As IEnumerable(Of Tok)) As String
        Return String.Join(" ", t.Select(Function(x) x.Text))
    End Function

    ''' <summary>The tokens of t from a to b (none when b &lt;= a).</summary>
    Function Part(t As List(Of Tok), a As Integer, b As Integer) As List(Of Tok)
        Return t.GetRange(a, Math.Max(0, b - a))
    End Function

    ''' <summary>Joins token lists and snippets of SQL text (lexed) into one token list.</summary>
    Function Cat(ParamArray parts() As Object) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each p In parts
            If TypeOf p Is String Then r.AddRange(Lex(CStr(p))) Else r.AddRange(CType(p, List(Of Tok)))
        Next
        Return r
    End Function

    ''' <summary>A dotted name starting at i: its parts (bare) and the index after it.</summary>
    Function NameAt(t As List(Of Tok), i As Integer, ByRef after As Integer) As List(Of String)
        Dim parts As New List(Of String)
        Do
            If i < t.Count AndAlso t(i).IsName Then parts.Add(t(i).Bare) : i += 1 Else parts.Add("")
            If i < t.Count AndAlso t(i).Text = "." Then i += 1 Else Exit Do
        Loop
        after = i
        Return parts
    End Function
End Module
