''' <summary>
''' Names the library's classes share: the separator and the flags of their diagnostic ToString.
''' </summary>
Public Module CoreGlobals

    Public Const sdi As String = "; "

    ''' <summary>
    ''' Bits of DebugMode; none is set unless a program sets them.
    ''' </summary>
    Public DebugFlags As Integer

    Public Function DebugMode(Flag As Integer) As Boolean
        Return (DebugFlags And Flag) = Flag
    End Function

End Module

Namespace IMS

    ''' <summary>
    ''' Messages, separators and activity names of the IMS classes.
    ''' </summary>
    Public Module IMSGlobals
        Public Const NOT_AUTHORIZED As String = "The station is not signed in to the service."
        Public Const NO_RESPONSE As String = "No response from the service."
        Public Const CoreDelimiter As String = "|"
        Public Const CoreDTFormat As String = "yyyy-MM-dd HH:mm:ss"
        Public Const ON_LINE_PACK As String = "ON_LINE_PACK"
    End Module

End Namespace
