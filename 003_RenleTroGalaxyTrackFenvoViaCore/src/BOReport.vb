Imports System.Runtime.Serialization

''' <summary>
''' All values are strings, so BackOrderedDate and DaysOnBackorder compare and sort as text: "10"
''' sorts before "9".
''' </summary>
Public Class DaysOnBackorderReport

    ''' <summary>
    ''' Gets or sets Sales Order number
    ''' </summary>
    <DataMember>
    Public Property SalesOrder As String

    ''' <summary>
    ''' Gets or sets Back Ordered Date
    ''' </summary>
    <DataMember>
    Public Property BackOrderedDate As String

    ''' <summary>
    ''' Gets or sets Days On Backorder
    ''' </summary>
    <DataMember>
    Public Property DaysOnBackorder As String

    ''' <summary>
    ''' Gets or sets Status
    ''' </summary>
    <DataMember>
    Public Property Status As String

End Class

''' <summary>
''' Only members marked DataMember are serialized under DataContract, so a new property needs the
''' attribute to reach the client.
''' </summary>
<DataContract>
Public Class BOReport

    ''' <summary>
    ''' Gets or sets Count
    ''' </summary>
    <DataMember>
    Public Property Count As Integer

    ''' <summary>
    ''' Gets or sets Sales Order number
    ''' </summary>
    <DataMember>
    Public Property SalesOrder As String

End Class
