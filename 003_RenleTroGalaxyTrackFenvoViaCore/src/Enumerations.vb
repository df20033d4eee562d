''' <summary>
''' Enumerations shared across the program describe the shipment stage, the shipment and cart
''' status, the outcome or failure code of an operation, and the kind of change reported for a
''' station. None of them sets an underlying type, so each is an Integer. Members without an
''' explicit value are numbered from 0 in declared order. Reordering or inserting a member therefore
''' changes the number of every member after it.
''' </summary>
Public Enum ShipmentType

    Picking
    Packing
    Shipping

End Enum

''' <summary>
''' Implicit numbering runs Changed 1, Picking 2, Closed 8 and Pack 14, so adding a status anywhere
''' but the end renumbers the later ones.
''' </summary>
Public Enum ShipmentStatus

    ''' <summary>
    ''' None comes first, so it is the 0 that a new or unset field holds.
    ''' </summary>
    None
    Changed
    Picking
    Picked
    Packing
    Packed
    Shipping
    Shipped
    Closed
    Open
    Inventory
    InsertMode
    OpenForPacking
    StagedForPacking
    Pack

End Enum

''' <summary>
''' XmlSerializer writes enum values by member name, so renaming a member changes the serialized
''' text, while Integer conversions depend on position instead.
''' </summary>
<Serializable()>
<System.Xml.Serialization.XmlType(TypeName:="ErrorCode")>
Public Enum ErrorCode
    Success

    NotAuthorized

    InvalidActivationKey

    InvalidStationNumber

    DatabaseError

    NotFound

    InvalidInput

    ItemDoesNotExist

    OrderAlreadyOpened

    OrderAlreadyCompleted

    OrderDoesNotExist

    OrderChanged

    SerialNumberNotInShipment

    CartDoesNotExist

    CartNotAssociatedToShipment

    FailedToCheckIMSPickQty

    FailedToRemoveIMSPickQty

    FailedToAddIMSPickQty

    InsufficientBinQty

    FailedToAddItemToCart

    FailedToRemoveItemFromCart

    FailedToInsertIMSActivity

    FailedToAddPalletLocation

    FailedToGetItemsOnCart

    ServerFault

    NoResponse

    ShipmentError

    ''' <summary>
    ''' The codes above run from Success at 0 to ShipmentError at 26, so 27 through 254 are unused;
    ''' the members below continue from 256, with AppEx 256 and ApplicationError 257.
    ''' </summary>
    Unknown = 255

    ' Codes the service and the control panel use; they follow Unknown so no existing number moves.
    AppEx
    ApplicationError
    CartError
    CartExhausted
    CartItemError
    CartNotFound
    ClientUpdateDBFailed
    CriticalError
    CustomError
    DatabaseConnectionError
    DatabaseFailure
    Database_Data_Not_Found
    Database_Error
    Database_No_Items_Returned
    DBError
    DBWriteError
    ErrDbOp
    ErrNotFound
    ErrTimedOut
    ERR_SHIPPER
    ERR_UNKNOWN
    FailedAuth
    FatalError
    GalaxyDBError
    GalaxyError
    General
    GeneralError
    GenericSqlError
    GetIMSQtyFailed
    GlobalATPError
    IMSActivityRecordInsertError
    IMSError
    InternalError
    InvalidAuth
    InvalidDbOrder
    InvalidLicense
    InvalidLocationCode
    InvalidPickLocation
    InvalidRequest
    InvalidStatus
    Invalid_Application_Parameter
    InventoryHasNoRecords
    InventoryUpdateError
    ItemNotFound
    KeyMismatch
    LicenseInvalidError
    MachineCodeError
    Missing
    NoAuthKey
    NoCartsFound
    NoData
    NoDataFound
    NoPickLocation
    NoRows
    NotActivated
    NotImplemented
    NotSet
    ProgramLogicError
    QUERY_FAILED
    RecordChanged
    RecordNotFound
    SageOrderNotFound
    SageOrderOutOfDate
    SAGE_SHIPPING_ERROR
    SalesOrderLockedError
    SalesOrderNotFound
    SalesOrderNotOpen
    ShipmentCartNotFound
    ShipmentNotFound
    Sql
    SqlDataError
    SQLError
    SQL_ERROR
    StationNotFound
    SystemError
    SystemException
    System_Error
    UnexpectedError
    UnhandledException
    UnknownError
    UNKNOWN_ERROR_OCCURRED
    UnrecoverableError
    Unsuccessful
    UpdateIMSQtyFailed
    UpdateIMSResultsFailed
    UPDATE_FAILED

End Enum

''' <summary>
''' None is first, so a new or unset CartStatus field holds it as 0.
''' </summary>
Public Enum CartStatus
    None
    InShipment
    OutOfService
    Assigned
    Dangling
End Enum

''' <summary>
''' Values run from Added at 0 to ConnStopped at 7 in declared order.
''' </summary>
Public Enum StationEventType
    Added
    ConnectionStatusChanged
    Modified
    Removed
    StatusChanged
    ErrorStateChanged
    ConnStarted
    ConnStopped
End Enum
