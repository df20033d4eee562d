Imports System.Runtime.Serialization

''' <summary>
''' A class representing a Sage customer object
''' </summary>
<Serializable()>
<DataContract()>
Public Class SageCustomer

    ''' <summary>
    ''' The customer number
    ''' </summary>
    <DataMember()>
    Public Property CustID As String

    ''' <summary>
    ''' The customer name
    ''' </summary>
    <DataMember()>
    Public Property CustName As String

    ''' <summary>
    ''' The customer contact email
    ''' </summary>
    <DataMember()>
    Public Property ContactEmailAddr As String

End Class
