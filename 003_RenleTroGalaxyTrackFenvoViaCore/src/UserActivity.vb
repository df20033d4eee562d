' Records a single user action (who, when, at which station, against which sales order and
' customer, plus free text) as an object that can be serialized by DataContract or by the binary
' runtime serializer. Chained constructors fill successive fields and stamp the local time.
' ActivityTypeToCode and SetActType convert between the nested ActivityType enum and its name
' strings. Clone and ToString copy or flatten the record.
Imports System.Runtime.Serialization

<Serializable>
<DataContract>
Public Class UserActivity

    ''' <summary>
    ''' The explicit Order values fix the data-contract member order 0 to 7, so reordering the
    ''' declarations does not change the serialized layout.
    ''' </summary>
    <DataMember(Order:=0)> Public ActivityTime As DateTime
    <DataMember(Order:=1)> Public Activity As ActivityType
    <DataMember(Order:=2)> Public UserId As Integer
    <DataMember(Order:=3)> Public StationName As String
    <DataMember(Order:=4)> Public SalesOrder As String
    <DataMember(Order:=5)> Public CustID As String
    <DataMember(Order:=6)> Public Data As String
    <DataMember(Order:=7)> Public Property UserName As String


    ''' <summary>
    ''' Parameterless constructor for serializers and object initializers; ActivityTime stays
    ''' DateTime.MinValue until assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Every other constructor chains down to this one, so each stamps ActivityTime with local
    ''' DateTime.Now at creation rather than taking a time from the caller.
    ''' </summary>
    Public Sub New(ActType As ActivityType, UserId As Integer)
        Me.ActivityTime = DateTime.Now
        Me.Activity = ActType
        Me.UserId = UserId
    End Sub

    ''' <summary>
    ''' Each overload calls the one with one fewer argument and then sets the single extra field, so
    ''' a five-argument call sets all five values plus the timestamp.
    ''' </summary>
    Public Sub New(ActType As ActivityType, UserId As Integer, SalesOrder As String)
        Me.New(ActType, UserId)
        Me.SalesOrder = SalesOrder
    End Sub

    Public Sub New(ActType As ActivityType, UserId As Integer, SalesOrder As String, CustID As String)
        Me.New(ActType, UserId, SalesOrder)
        Me.CustID = CustID
    End Sub

    Public Sub New(ActType As ActivityType, UserId As Integer, SalesOrder As String, CustID As String, Data As String)
        Me.New(ActType, UserId, SalesOrder, CustID)
        Me.Data = Data
    End Sub

    ''' <summary>
    ''' Returns the enum member's name for the values listed below; any value without a case (for
    ''' example LogIn, BillandShip, SalesOrderDeleted, the IMS values and Unknown) returns
    ''' "Unknown".
    ''' </summary>
    Public Shared Function ActivityTypeToCode(ActType As ActivityType) As String

        Select Case ActType
            Case ActivityType.PickCartRemoved
                Return "PickCartRemoved"
            Case ActivityType.PickCartsVerified
                Return "PickCartsVerified"
            Case ActivityType.PickInvalidItemScanned
                Return "PickInvalidItemScanned"
            Case ActivityType.PickManualItem
                Return "PickManualItem"
            Case ActivityType.PickPauseSO
                Return "PickPauseSO"
            Case ActivityType.PackOpenSO
                Return "PackOpenSO"
            Case ActivityType.PackCancelSO
                Return "PackCancelSO"
            Case ActivityType.PackCompleteSO
                Return "PackCompleteSO"
            Case ActivityType.PackManualItem
                Return "PackManualItem"
            Case ActivityType.PackReprintPackSlip
                Return "PackReprintPackSlip"
            Case ActivityType.PackScanCart
                Return "PackScanCart"
            Case ActivityType.PackPackSlipPrinted
                Return "PackPackSlipPrinted"
            Case ActivityType.AdminDeleteSalesOrder
                Return "AdminDeleteSalesOrder"
            Case ActivityType.InvalidBarcode
                Return "InvalidBarcode"

            Case ActivityType.UserLogin
                Return "UserLogin"
            Case ActivityType.UserLogout
                Return "UserLogout"
            Case ActivityType.UserLoginFailed
                Return "UserLoginFailed"

            Case ActivityType.PickOpenSO
                Return "PickOpenSO"
            Case ActivityType.PickCancelSO
                Return "PickCancelSO"
            Case ActivityType.PickCancelSOwItems
                Return "PickCancelSOwItems"
            Case ActivityType.PickBackOrderFullSO
                Return "PickBackOrderFullSO"
            Case ActivityType.PickBackOrderPartialSO
                Return "PickBackOrderPartialSO"
            Case ActivityType.PickCompleteSO
                Return "PickCompleteSO"
            Case ActivityType.PickCartAdd
                Return "PickCartAdd"

            Case Else
                Return "Unknown"
        End Select

    End Function

    ''' <summary>
    ''' Computed on each read from Activity, so it always reflects the current enum value.
    ''' </summary>
    Public ReadOnly Property ActTypeAsCode As String
        Get
            Return ActivityTypeToCode(Activity)
        End Get
    End Property

    ''' <summary>
    ''' Inverse of ActivityTypeToCode: a listed name sets the matching enum value, and any other
    ''' string, including "Unknown", sets Unknown. A round trip through both methods keeps only
    ''' values with a case; BillandShip (207) becomes "Unknown" and then Unknown (0).
    ''' </summary>
    Public Sub SetActType(value As String)
        Select Case value
            Case "UserLogin"
                Me.Activity = ActivityType.UserLogin
            Case "UserLogout"
                Me.Activity = ActivityType.UserLogout
            Case "UserLoginFailed"
                Me.Activity = ActivityType.UserLoginFailed
            Case "PickOpenSO"
                Me.Activity = ActivityType.PickOpenSO
            Case "PickCancelSO"
                Me.Activity = ActivityType.PickCancelSO
            Case "PickCancelSOwItems"
                Me.Activity = ActivityType.PickCancelSOwItems
            Case "PickBackOrderFullSO"
                Me.Activity = ActivityType.PickBackOrderFullSO
            Case "PickBackOrderPartialSO"
                Me.Activity = ActivityType.PickBackOrderPartialSO
            Case "PickCompleteSO"
                Me.Activity = ActivityType.PickCompleteSO
            Case "PickCartAdd"
                Me.Activity = ActivityType.PickCartAdd
            Case "PickCartRemoved"
                Me.Activity = ActivityType.PickCartRemoved
            Case "PickCartsVerified"
                Me.Activity = ActivityType.PickCartsVerified
            Case "PickInvalidItemScanned"
                Me.Activity = ActivityType.PickInvalidItemScanned
            Case "PickManualItem"
                Me.Activity = ActivityType.PickManualItem
            Case "PickPauseSO"
                Me.Activity = ActivityType.PickPauseSO
            Case "PackOpenSO"
                Me.Activity = ActivityType.PackOpenSO
            Case "PackCancelSO"
                Me.Activity = ActivityType.PackCancelSO
            Case "PackCompleteSO"
                Me.Activity = ActivityType.PackCompleteSO
            Case "PackManualItem"
                Me.Activity = ActivityType.PackManualItem
            Case "PackReprintPackSlip"
                Me.Activity = ActivityType.PackReprintPackSlip
            Case "PackScanCart"
                Me.Activity = ActivityType.PackScanCart
            Case "PackPackSlipPrinted"
                Me.Activity = ActivityType.PackPackSlipPrinted
            Case "AdminDeleteSalesOrder"
                Me.Activity = ActivityType.AdminDeleteSalesOrder
            Case "InvalidBarcode"
                Me.Activity = ActivityType.InvalidBarcode

            Case Else
                Activity = ActivityType.Unknown
        End Select
    End Sub


    ''' <summary>
    ''' Builds the copy through the parameterless constructor so the original ActivityTime is kept
    ''' instead of being reset to the current time.
    ''' </summary>
    Public Function Clone() As UserActivity
        Return New UserActivity() With {.ActivityTime = Me.ActivityTime,
                .StationName = Me.StationName,
                .Activity = Me.Activity,
                .SalesOrder = Me.SalesOrder,
                .CustID = Me.CustID,
                .UserId = Me.UserId,
                .Data = Me.Data}
    End Function

    ''' <summary>
    ''' Produces seven semicolon-separated fields: timestamp with milliseconds, user id, station,
    ''' activity, sales order, customer id and data. Activity is formatted through the enum's own
    ''' ToString, so it prints the member name even for values ActivityTypeToCode reports as
    ''' "Unknown", or the bare number for an undefined value. Null strings print as empty fields,
    ''' and the "/" and ":" in the format are replaced by the current culture's date and time
    ''' separators.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0:yyyy/MM/dd HH:mm:ss.fff};{1};{2};{3};{4};{5};{6}", Me.ActivityTime, Me.UserId, Me.StationName, Me.Activity, Me.SalesOrder, Me.CustID, Me.Data)
    End Function

    ''' <summary>
    ''' Values are grouped in numeric ranges: 0 to 4 for session events, 100s for picking, 200s for
    ''' packing, 300s for sales-order administration, 400s for the IMS events and 500 for barcode
    ''' errors. Renaming or renumbering members can alter how stored records are read back.
    ''' </summary>
    Public Enum ActivityType
        ''' <summary>
        ''' Default for a new instance and the fallback SetActType uses for unrecognized strings.
        ''' </summary>
        Unknown = 0
        UserLogin = 1
        UserLogout = 2
        UserLoginFailed = 3
        LogIn = 4

        PickOpenSO = 100
        PickCancelSO = 101
        PickCancelSOwItems = 102
        PickBackOrderFullSO = 103
        PickBackOrderPartialSO = 104
        PickCompleteSO = 105
        PickCartAdd = 106
        PickCartRemoved = 107
        PickCartsVerified = 108
        PickInvalidItemScanned = 109
        PickManualItem = 110
        PickPauseSO = 111
        PackOpenSO = 200
        PackCancelSO = 201
        PackCompleteSO = 202
        PackManualItem = 203
        PackReprintPackSlip = 204
        PackScanCart = 205
        PackPackSlipPrinted = 206
        BillandShip = 207
        AdminDeleteSalesOrder = 300
        SalesOrderDeleted = 301
        IMSBackOrderSetToPick = 401
        IMSPalletMovedToPick = 402
        IMSInventoryRemovedFromPallet = 403
        IMSPalletDissolved = 404
        InvalidBarcode = 500
    End Enum

End Class
