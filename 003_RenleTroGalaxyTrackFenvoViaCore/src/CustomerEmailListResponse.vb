Imports System.Runtime.Serialization

''' <summary>
''' A class representing the response for a GetAllCustomerEmails
''' </summary>
<Serializable()>
<DataContract()>
Public Class CustomerEmailListResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Gets a List of CustomerEmailRecords containing records
    ''' </summary>
    <DataMember()>
    Public CustEmailList As List(Of CustomerEmailRecord)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CustomerEmailListResponse" /> class.
    ''' </summary>
    Public Sub New()
        ' DataContract deserialization runs no constructor, so if CustEmailList is absent from the
        ' message it arrives as Nothing, not as an empty list.
        MyBase.New()
        CustEmailList = New List(Of CustomerEmailRecord)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CustomerEmailListResponse" /> class.
    ''' </summary>
    ''' <param name="ErrCode">A RenleTro.GalaxyTrack.FenvoVia.Core.ErrorCode enumeration indicating the error code (Error or Success).</param>
    ''' <param name="ErrMsg">A String containing the Error Message.</param>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        ' Calling Me.New rather than MyBase.New means error responses still carry an empty list
        ' that callers can iterate without a null check.
        Me.New()
        SetError(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CustomerEmailListResponse" /> class.
    ''' </summary>
    ''' <param name="value">A List(Of CustomerEmailRecord) containing Record data to be copied into the response.</param>
    Public Sub New(ByVal value As List(Of CustomerEmailRecord))
        Me.New()
        ' AddRange copies the references into the response's own list. Later changes to the
        ' caller's list are not seen, but the records themselves are shared. Passing Nothing
        ' throws ArgumentNullException.
        CustEmailList.AddRange(value)
    End Sub

    ''' <summary>
    ''' Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="System.String" /> that represents this instance.
    ''' </returns>
    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class
