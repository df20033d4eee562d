Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Partial Public Class GalaxySalesOrder
    ''' <summary>
    ''' Write Key to pass to stored procedures
    ''' </summary>
    <DataMember> Public SOKey As Integer
    ''' <summary>
    ''' Write SO update counter for error checking on the ASW system
    ''' </summary>
    <DataMember> Public SOUpdateCounter As Integer
    ''' <summary>
    ''' Write Date of last update
    ''' </summary>
    <DataMember> Public SOUpdateDate As Date
    ''' <summary>
    ''' Write User identifier of user who made the last update
    ''' </summary>
    <DataMember> Public SOUpdateUserID As String

    ''' <summary>
    ''' Write Back ordered flag - this will be true per SO once all line items have been reordered, addressing backorders
    ''' </summary>
    <DataMember> Public BackOrdered As Boolean
    ''' <summary>
    ''' Write Identity of user who clicked "Back Order" making Back Ordered = True
    ''' </summary>
    <DataMember> Public BackOrderedBy As String
    ''' <summary>
    ''' Write Date of when "Back Ordered" was clicked
    ''' </summary>
    <DataMember> Public BackOrderedDate As Date
    ''' <summary>
    ''' Write Status of this Sales Order. Set initially to "None" on fetch.
    ''' </summary>
    <DataMember> Public Status As SalesOrderStatus
    ''' <summary>
    ''' Write Locked flag can be set by Supervisor to lock a slaes order so SOs cannot be accessed or updated.
    ''' </summary>
    <DataMember> Public Locked As Boolean
    ''' <summary>
    ''' Write Identity of user who locked.
    ''' </summary>
    <DataMember> Public LockedBy As String
    ''' <summary>
    ''' Write Reason set by supervisor for why order is locked.
    ''' </summary>
    <DataMember> Public LockedReason As ShipmentStatus
    ''' <summary>
    ''' Write Sales Order closed Flag. Set to true when shipment(s) have been finalized or "completed" by VI.
    ''' </summary>
    <DataMember> Public Closed As Boolean
    ''' <summary>
    ''' Write Date the Sales Order was closed. It is possible that another person may have be working on this Sales Order at the time it was closed. Indicator for this would be final shipment status set when SO was closed.
    ''' </summary>
    <DataMember> Public ClosedDate As Date

    Private _TranNo As String
    Private _TranDate As Date
    Private _TranCmnt As String
    Private _ShipPriority As Integer
    <DataMember> Public CustKey As Integer
    Private _CustName As String
    <DataMember> Public ShipToAddrKey As Integer
    ''' <summary>
    ''' FetchDate is never touched by MergeSageSalesOrder, so it keeps the time of the first fetch
    ''' while UpdateFetchDate moves on each merge.
    ''' </summary>
    <DataMember> Public FetchDate As Date
    <DataMember> Public UpdateFetchDate As Date
    Private _ShipMethodId As String
    Private _CustID As String
    Private _GenericPackSlip As Boolean

    ''' <summary>
    ''' ExtComments is not stored in the database, but it still crosses service calls as a data
    ''' member.
    ''' </summary>
    <DataMember> Public ExtComments As List(Of String)


    Private _ShipByDate As Date
    Private _TotalLines As Integer
    Private _TotalQty As Double

    Private _BillToAddress As SageAddress
    Private _ShipToAddress As SageAddress

    ''' <summary>
    ''' The parameterless constructor is needed for serialization and delegates to the Integer
    ''' overload.
    ''' </summary>
    Public Sub New()
        Me.New(0)
    End Sub

    Public Sub New(SOKey As Integer)
        Me.SOKey = SOKey
        ExtComments = New List(Of String)
    End Sub

    ''' <summary>
    ''' A new local order for an accounting order: its key, fetched now, with the Sage fields merged.
    ''' </summary>
    Public Sub New(SSO As SageSalesOrder)
        Me.New(SSO.SOKey)
        FetchDate = Date.Now
        MergeSageSalesOrder(SSO)
    End Sub


    <DataMember> Public Property TranNo As String
        Get
            Return _TranNo
        End Get
        Set(value As String)
            _TranNo = value
        End Set
    End Property

    <DataMember> Public Property TranDate As Date
        Get
            Return _TranDate
        End Get
        Set(value As Date)
            _TranDate = value
        End Set
    End Property

    <DataMember> Public Property TranCmnt As String
        Get
            Return _TranCmnt
        End Get
        Set(value As String)
            _TranCmnt = value
        End Set
    End Property

    <DataMember> Public Property ShipPriority As Integer
        Get
            Return _ShipPriority
        End Get
        Set(value As Integer)
            _ShipPriority = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the accounting order's fields onto this order. SOKey and the local tracking state
    ''' (BackOrdered, Status, Locked, Closed and their user and date fields) are left alone, so a
    ''' re-merge never resets warehouse progress. Always returns True.
    ''' </summary>
    Public Function MergeSageSalesOrder(SSO As SageSalesOrder) As Boolean
        ' The update counter is refreshed with every merge, so it always reflects the record as
        ' last fetched.
        SOUpdateCounter = SSO.UpdateCounter
        SOUpdateDate = SSO.UpdateDate
        SOUpdateUserID = SSO.UpdateUserID
        TranNo = SSO.TranNo
        TranDate = SSO.TranDate
        TranCmnt = SSO.TranCmnt
        ShipPriority = SSO.dfltShipPriority
        CustKey = SSO.CustKey
        CustName = SSO.CustName
        ShipToAddrKey = SSO.dfltShipToAddrKey
        UpdateFetchDate = Date.Now
        ShipMethodId = SSO.ShipMethodId
        CustID = SSO.CustID
        ' CustPONo only stores the value here. While TranCmnt holds text, reading CustPONo still
        ' returns TranCmnt.
        CustPONo = SSO.CustPONo
        GenericPackSlip = SSO.GenericPackSlip

        '' Not stored in DB
        ExtComments = SSO.ExtComments

        ShipByDate = SSO.dfltShipDate

        ' Get details back from Sage
        TotalLines = SSO.TotalLines
        TotalQty = SSO.TotalQty
        BillToAddress = SSO.BillToAddress
        ShipToAddress = SSO.ShipToAddress

        Return True
    End Function

    Public ReadOnly Property Formatted_ShipToCityState As String
        Get
            If ShipToAddress Is Nothing Then
                ' A missing address gives an empty string rather than ", ".
                Return ""
            End If
            Return String.Format("{0}, {1}", ShipToAddress.City, ShipToAddress.StateID)
        End Get
    End Property

    Public ReadOnly Property Formatted_SalesOrderNo As String
        Get
            If String.IsNullOrWhiteSpace(TranNo) Then
                ' A blank number gives Nothing, not an empty string.
                Return Nothing
            End If
            ' Leading zeros are stripped for display, so "0001234" gives "1234". A number made
            ' only of zeros gives an empty string.
            Return TranNo.TrimStart("0"c)
        End Get
    End Property

    <DataMember> Public Property CustName As String
        Get
            Return _CustName
        End Get
        Set(value As String)
            _CustName = value
        End Set
    End Property

    <DataMember> Public Property ShipMethodId As String
        Get
            Return _ShipMethodId
        End Get
        Set(value As String)
            _ShipMethodId = value
        End Set
    End Property

    <DataMember> Public Property CustID As String
        Get
            Return _CustID
        End Get
        Set(value As String)
            _CustID = value
        End Set
    End Property

    Private _custPONo As String

    <DataMember> Public Property CustPONo As String
        Get
            ' The transaction comment takes priority as the customer PO number. The stored value
            ' is only used when the comment is blank or whitespace. A serialize round trip
            ' therefore carries TranCmnt into the stored value.
            If String.IsNullOrWhiteSpace(TranCmnt) Then
                Return _custPONo
            Else
                Return TranCmnt
            End If
        End Get
        Set(value As String)
            _custPONo = value
        End Set
    End Property

    <DataMember> Public Property GenericPackSlip As Boolean
        Get
            Return _GenericPackSlip
        End Get
        Set(value As Boolean)
            _GenericPackSlip = value
        End Set
    End Property

    <DataMember> Public Property ShipByDate As Date
        Get
            Return _ShipByDate
        End Get
        Set(value As Date)
            _ShipByDate = value
        End Set
    End Property

    <DataMember> Public Property TotalLines As Integer
        Get
            Return _TotalLines
        End Get
        Set(value As Integer)
            _TotalLines = value
        End Set
    End Property

    <DataMember> Public Property TotalQty As Double
        Get
            Return _TotalQty
        End Get
        Set(value As Double)
            _TotalQty = value
        End Set
    End Property

    '' Local Sage Address
    <DataMember> Public Property BillToAddress As SageAddress
        Get
            Return _BillToAddress
        End Get
        Set(value As SageAddress)
            _BillToAddress = value
        End Set
    End Property

    <DataMember> Public Property ShipToAddress As SageAddress
        Get
            Return _ShipToAddress
        End Get
        Set(value As SageAddress)
            _ShipToAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Each comment is preceded by a line break, so a non-empty result starts with one, and an
    ''' empty list gives "". ExtComments must not be Nothing, or the loop throws.
    ''' </summary>
    Public Function CommentsAsString() As String
        Dim ret As String = ""
        For Each _comment In ExtComments
            ret &= vbCrLf & _comment
        Next
        Return ret
    End Function

    Public Overrides Function ToString() As String
        ' Produces one tab-separated line with these 26 fields in this order. Nothing values
        ' become empty fields, and dates use the current culture. Addresses, totals, ShipByDate
        ' and comments are left out.
        Return String.Join(vbTab, SOKey, TranNo, TranDate, TranCmnt, ShipPriority, ShipMethodId,
                               SOUpdateCounter, SOUpdateDate, SOUpdateUserID, BackOrdered, BackOrderedBy,
                               BackOrderedDate, Status, Locked, LockedBy, LockedReason,
                               Closed, ClosedDate, CustKey, CustName, ShipToAddrKey,
                               FetchDate, UpdateFetchDate, CustID, CustPONo, GenericPackSlip)
    End Function

End Class
