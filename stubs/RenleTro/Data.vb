' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.Data,
' the SqlConnectionManager helpers that build SqlParameters and read DataReader values.
Imports System.Data
Imports System.Data.SqlClient
Imports RenleTro.GS1.FundamentalTypes

Namespace RenleTro.Data

    Public NotInheritable Class SqlConnectionManager
        Private Sub New()
        End Sub

        ''' <summary>A parameter with the type taken from the value; Nothing goes as DBNull, an enum as its number.</summary>
        Public Shared Function AsSqlParameter(name As String, value As Object) As SqlParameter
            If TypeOf value Is [Enum] Then value = Convert.ChangeType(value, [Enum].GetUnderlyingType(value.GetType()))
            Return New SqlParameter(name, If(value, DBNull.Value))
        End Function

        ''' <summary>A DateTime parameter; with allowNull, Date.MinValue goes as DBNull.</summary>
        Public Shared Function AsSqlParameter(name As String, value As Date, allowNull As Boolean) As SqlParameter
            Return New SqlParameter(name, SqlDbType.DateTime) With {
                .Value = If(allowNull AndAlso value = Date.MinValue, CObj(DBNull.Value), value)}
        End Function

        ''' <summary>An NVarChar parameter of the given size; with allowNull, Nothing or "" goes as DBNull, else Nothing goes as "".</summary>
        Public Shared Function AsSqlParameter(name As String, value As String, size As Integer, Optional allowNull As Boolean = False) As SqlParameter
            Return New SqlParameter(name, SqlDbType.NVarChar, size) With {
                .Value = If(String.IsNullOrEmpty(value), If(allowNull, CObj(DBNull.Value), ""), value)}
        End Function

        Private Shared Function IsNull(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

        Public Shared Function GetStringValue(value As Object, Optional defaultValue As String = "", Optional trim As Boolean = False) As String
            If IsNull(value) Then Return defaultValue
            Dim s = CStr(value)
            Return If(trim, s.Trim(), s)
        End Function

        Public Shared Function GetIntegerValue(value As Object, Optional defaultValue As Integer = 0) As Integer
            Return If(IsNull(value), defaultValue, Convert.ToInt32(value))
        End Function

        Public Shared Function GetLongValue(value As Object, Optional defaultValue As Long = 0) As Long
            Return If(IsNull(value), defaultValue, Convert.ToInt64(value))
        End Function

        Public Shared Function GetDecimalValue(value As Object, Optional defaultValue As Decimal = 0D) As Decimal
            Return If(IsNull(value), defaultValue, Convert.ToDecimal(value))
        End Function

        Public Shared Function GetDoubleValue(value As Object, Optional defaultValue As Double = 0) As Double
            Return If(IsNull(value), defaultValue, Convert.ToDouble(value))
        End Function

        Public Shared Function GetBooleanValue(value As Object, Optional defaultValue As Boolean = False) As Boolean
            Return If(IsNull(value), defaultValue, CBool(value))
        End Function

        Public Shared Function GetDateValue(value As Object, Optional defaultValue As Date = Nothing) As Date
            Return If(IsNull(value), defaultValue, CDate(value))
        End Function

        ''' <summary>A rowversion column (8 bytes) or a plain number.</summary>
        Public Shared Function GetRowversionValue(value As Object, Optional defaultValue As Rowversion = Nothing) As Rowversion
            If IsNull(value) Then Return defaultValue
            If TypeOf value Is Byte() Then Return CType(DirectCast(value, Byte()), Rowversion)
            Return New Rowversion(Convert.ToInt64(value))
        End Function
    End Class

End Namespace
