Imports System.Runtime.Serialization

''' <summary>
''' A class representing the response for a GetSageCustomer
''' </summary>
<Serializable()>
<DataContract()>
Public Class SageCustomerResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Gets a SageCustomer containing latest master customer record
    ''' </summary>
    <DataMember()>
    Public Customer As SageCustomer

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SageCustomerResponse" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Error responses therefore carry a non-Nothing customer whose fields are all Nothing.
        ' Check the error code, not Customer, to detect failure.
        Customer = New SageCustomer
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SageCustomerResponse" /> class.
    ''' </summary>
    ''' <param name="ErrCode">A RenleTro.GalaxyTrack.FenvoVia.Core.ErrorCode enumeration indicating the error code (Error or Success).</param>
    ''' <param name="ErrMsg">A String containing the Error Message.</param>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New()
        SetError(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SageCustomerResponse" /> class.
    ''' </summary>
    ''' <param name="Cust">A SageCustomer containing the Sage customer data.</param>
    Public Sub New(Cust As SageCustomer)
        ' This skips the placeholder customer, so passing Nothing leaves Customer as Nothing.
        MyBase.New()
        Customer = Cust
    End Sub

End Class
