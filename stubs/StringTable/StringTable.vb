' Stand-in for Resources.StringTable, the table from which the shipped build decoded the
' service's hidden strings. It decodes nothing: every hidden string is String.Empty here.
Namespace Resources

    Public NotInheritable Class StringTable

        Public Shared Function GetString(Id As Integer) As String
            Return String.Empty
        End Function

        Public Shared Function LocalString(Id As Integer) As String
            Return String.Empty
        End Function

    End Class

End Namespace
