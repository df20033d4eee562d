Imports System.Runtime.Serialization

''' <summary>
''' A class representing the response for a GetAllSageCustomers
''' </summary>
<Serializable()>
<DataContract()>
Public Class SageCustomerListResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Gets a List of SageCustomers containing customers
    ''' </summary>
    <DataMember()>
    Public CustomerList As List(Of SageCustomer)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SageCustomerListResponse" /> class.
    ''' </summary>
    Public Sub New()
        ' Deserialization skips this constructor, so CustomerList may be Nothing if the message
        ' omits it.
        MyBase.New()
        CustomerList = New List(Of SageCustomer)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SageCustomerListResponse" /> class.
    ''' </summary>
    ''' <param name="ErrCode">A RenleTro.GalaxyTrack.FenvoVia.Core.ErrorCode enumeration indicating the error code (Error or Success).</param>
    ''' <param name="ErrMsg">A String containing the Error Message.</param>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        ' Me.New keeps the empty list on error responses. There is no list constructor, so callers
        ' fill CustomerList directly.
        Me.New()
        SetError(ErrCode, ErrMsg)
    End Sub

End Class
