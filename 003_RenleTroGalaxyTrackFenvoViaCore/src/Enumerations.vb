Public Enum ShipmentType

    Picking
    Packing
    Shipping

End Enum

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

End Enum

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

    Unknown = 255

End Enum

Public Enum CartStatus
    None
    InShipment
    OutOfService
End Enum

Public Enum StationEventType
    Added
    ConnectionStatusChanged
    Modified
    Removed
    StatusChanged
    ErrorStateChanged
End Enum
