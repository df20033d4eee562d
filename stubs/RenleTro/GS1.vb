' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.GS1,
' GTIN validation and the SQL rowversion value type.
Imports System.Runtime.Serialization

Namespace RenleTro.GS1

    ''' <summary>A GS1 trade item number (GTIN-8, -12, -13 or -14) with a valid check digit.</summary>
    Public Class GTIN
        ''' <summary>The number as 14 digits (GTIN-14, zero-padded on the left).</summary>
        Public ReadOnly Property Data As String

        Public Sub New(code As String)
            If Not IsValidGtin(code) Then Throw New ArgumentException("Not a valid GTIN: " & code, NameOf(code))
            Data = code.Trim().PadLeft(14, "0"c)
        End Sub

        Public Shared Function IsValidGtin(code As String) As Boolean
            If code Is Nothing Then Return False
            code = code.Trim()
            If Not {8, 12, 13, 14}.Contains(code.Length) OrElse Not code.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then Return False
            ' Weights 3,1,3,... from the digit next to the check digit leftwards.
            Dim sum = 0
            For i = code.Length - 2 To 0 Step -1
                sum += (AscW(code(i)) - 48) * If((code.Length - 2 - i) Mod 2 = 0, 3, 1)
            Next
            Return (10 - sum Mod 10) Mod 10 = AscW(code(code.Length - 1)) - 48
        End Function
    End Class

End Namespace

Namespace RenleTro.GS1.FundamentalTypes

    ''' <summary>A SQL Server rowversion: 8 big-endian bytes held as a number.</summary>
    <Serializable, DataContract>
    Public Structure Rowversion
        <DataMember> Public Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub

        Public Shared Widening Operator CType(value As Integer) As Rowversion
            Return New Rowversion(value)
        End Operator

        Public Shared Widening Operator CType(bytes As Byte()) As Rowversion
            Dim v As Long = 0
            If bytes IsNot Nothing Then
                For Each b In bytes
                    v = (v << 8) Or b
                Next
            End If
            Return New Rowversion(v)
        End Operator

        Public Shared Operator =(a As Rowversion, b As Rowversion) As Boolean
            Return a.Value = b.Value
        End Operator

        Public Shared Operator <>(a As Rowversion, b As Rowversion) As Boolean
            Return a.Value <> b.Value
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Rowversion AndAlso DirectCast(obj, Rowversion).Value = Value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function
    End Structure

End Namespace
