Public Enum SalesOrderStatus

    [New]
    Locked
    BackOrdered
    Closed
    Paused
    BackOrderedReadyToPick
    ''' <summary>
    ''' Held at 255, clear of the statuses 0 to 5 that are numbered by position.
    ''' </summary>
    ALL = 255


End Enum
