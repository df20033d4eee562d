Public Enum SageShipPriority
    ALL = 0
    StandardOnly = 1          '//Also known as "Normal" orders
    CustomOnly = 2
    ''' <summary>
    ''' Numbers are explicit, so reordering members keeps their stored values.
    ''' </summary>
    RFU3 = 3
    RFU4 = 4
    RFU5 = 5
End Enum
