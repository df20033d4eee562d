' Wraps a list of UserActivity records in a CoreMessage reply, the same way
' BackOrderItemListResponse does: every constructor starts from a new empty list, then either
' records an error through SetError or copies in the caller's items.
Imports System.Runtime.Serialization

''' <summary>
''' Message to client with list of collected user activity
''' </summary>
<Serializable()>
<DataContract()>
Public Class UserActivityListResponse
    Inherits CoreMessage

    Private _ActivityList As List(Of UserActivity)

    <DataMember()>
    Public Property ActivityList As List(Of UserActivity)
        Get
            Return _ActivityList
        End Get
        Set(value As List(Of UserActivity))
            _ActivityList = value
        End Set
    End Property

    Public Sub New()
        ActivityList = New List(Of UserActivity)
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New()
        SetError(ErrCode, ErrMsg)
    End Sub

    Public Sub New(value As List(Of UserActivity))
        Me.New()
        ' The caller's items are copied into the new list, and a Nothing argument makes AddRange
        ' throw.
        ActivityList.AddRange(value)
    End Sub

    Public Overrides Function toString() As String
        Return MyBase.ToString
    End Function
End Class
