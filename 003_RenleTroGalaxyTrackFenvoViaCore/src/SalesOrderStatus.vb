''' <summary>
''' Order states used to filter sales-order queries; members after ALL continue from 255, so Open is
''' 256 and ORDER_PICK 269.
''' </summary>
Public Enum SalesOrderStatus

    [New]
    Locked
    BackOrdered
    Closed
    Paused
    BackOrderedReadyToPick
    ALL = 255
    Open
    OnHold
    Ready
    Void
    OpenPickList
    OpenPartiallyPicked
    Pending
    BackOrder
    Filled
    [Partial]
    Archived
    InProcess
    Processing
    ORDER_PICK


End Enum
