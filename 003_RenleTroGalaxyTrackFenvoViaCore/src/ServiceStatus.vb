' Carries a service's name, its current ServiceState and an error message, serializable for
' transfer. SetState and the three-argument constructor set State and ErrMsg together, so a new
' state always replaces the previous message, even with Nothing.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Public Class ServiceStatus

    Public Enum ServiceState
        ''' <summary>
        ''' Unknown is the first member, value 0, so a State never assigned reads as Unknown.
        ''' </summary>
        [Unknown]
        [Open]
        [Closed]
        Running
        Connected
        NotConnected
    End Enum

    <DataMember>
    Public ServiceName As String

    <DataMember>
    Public State As ServiceState

    <DataMember>
    Public ErrMsg As String

    Public Sub New()
    End Sub

    Public Sub New(ServiceName As String)
        Me.ServiceName = ServiceName
    End Sub

    Public Sub New(ServiceName As String, State As ServiceState, ErrMsg As String)
        Me.ServiceName = ServiceName
        Me.State = State
        Me.ErrMsg = ErrMsg
    End Sub

    Public Sub SetState(State As ServiceState, ErrMsg As String)
        Me.State = State
        Me.ErrMsg = ErrMsg
    End Sub

End Class
