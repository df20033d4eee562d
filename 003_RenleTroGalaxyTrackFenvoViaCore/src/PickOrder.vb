' A serializable record of a pick count with its activity date and user name.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Public Class PickOrder
    <DataMember> Public Property Count As Integer
    <DataMember> Public Property ActivityDate As String
    <DataMember> Public Property UserName As String

End Class
