''' <summary>
''' Holds plain data records for an item, the item's unit-of-measure row, and a sales-order line,
''' each filled by outside code through public fields. Each record's ToString builds a debug dump of
''' "Label:value" pairs joined with sdi. A sales-order line nests a distribution record, an optional
''' item and an optional unit of measure. The item in turn nests an optional unit-of-measure row, so
''' one line's dump can hold three levels. Where a DebugMode check returns True, ToString falls back
''' to the inherited Object.ToString, which gives the type name instead of field values.
''' </summary>
Public Class timItem
    Public ItemKey As Integer
    Public AdjQtyRoundMeth As Short
    Public AllowCostOvrd As Short
    Public AllowDecimalQty As Short
    Public AllowDropShip As Short
    Public AllowPriceOvrd As Short
    Public AllowRtrns As Short
    Public AvailForSale As Short
    Public CommClassKey As Integer
    Public CommodityCodeKey As Integer
    Public CompanyID As String
    Public COSAcctKey As Integer
    Public CreateDate As Date
    Public CreateType As Short
    Public CreateUserID As String
    Public CRMItemID As String
    Public DateEstab As Date
    Public DfltSaleQty As Decimal
    Public DfltWhseKey As Integer
    Public ExpAcctKey As Integer
    Public FASAssetTemplate As String
    Public FreightClassKey As Integer
    Public HazMat As Short
    Public ImportLogKey As Integer
    Public InclOnPackList As Short
    Public InternalLongDesc As Short
    Public IntrnlDeliveryReq As Short
    Public ItemClassKey As Integer
    Public ItemID As String
    Public ItemSubType As Short
    Public ItemType As Short
    Public MatchToleranceKey As Integer
    Public MatSafetySheetKey As Integer
    Public MinFactorUnitMeasKey As Integer
    Public MinGrossProfitPct As Decimal
    Public MinSaleQty As Decimal
    Public PerUsageOrdLimit As Short
    Public PriceSeq As Integer
    Public PriceUnitMeasKey As Integer
    Public ProdDetlLink As String
    Public ProdPriceGroupKey As Integer
    Public PurchProdLineKey As Integer
    Public PurchUnitMeasKey As Integer
    Public RcptReq As Short
    Public RcvgCmnt As String
    Public RestockRate As Decimal
    Public ReturnsAcctKey As Integer
    Public SaleMultiple As Decimal
    Public SalesAcctKey As Integer
    Public SalesProdLineKey As Integer
    Public SalesUnitMeasKey As Integer
    Public Seasonal As Short
    Public SerialIncrement As String
    Public SerialMask As String
    Public ShelfLife As Short
    Public Status As Short
    Public STaxClassKey As Integer
    Public StdPrice As Decimal
    Public StdUnitCost As Decimal
    Public StockUnitMeasKey As Integer
    Public SubjToTradeDisc As Short
    Public SuccessorDate As Date
    Public SuccessorItemKey As Integer
    Public TargetMargin As Decimal
    Public TrackMeth As Short
    Public UpdateCounter As Integer
    Public UpdateDate As Date
    Public UpdateUserID As String
    Public UserFld1 As String
    Public UserFld2 As String
    Public UserFld3 As String
    Public UserFld4 As String
    Public UserFld5 As String
    Public UserFld6 As String
    Public ValuationMeth As Short
    Public VendFamilyKey As Integer
    Public WarrantyDays As Short
    Public WarrantyProvider As Short

    ''' <summary>
    ''' Nothing until outside code assigns it. Both ItemUPC and ToString test it first, so an item
    ''' without a unit-of-measure row still works in both.
    ''' </summary>
    Public ItemUOM As timItemUnitOfMeas
    ''' <summary>
    ''' Read-only and computed on each read from the attached unit-of-measure row, so it always
    ''' follows the current value of ItemUOM.UPC and cannot be set on the item itself.
    ''' </summary>
    Public ReadOnly Property ItemUPC As String
        Get
            ' Guards the missing row case before the length check below reads ItemUOM.UPC, which
            ' would otherwise throw NullReferenceException.
            If ItemUOM Is Nothing Then Return Nothing
            ' A UPC that is not set or is shorter than two characters gives Nothing. The first two
            ' characters are dropped, so a 14-character UPC gives its last 12.
            If ItemUOM.UPC Is Nothing OrElse ItemUOM.UPC.Length < 2 Then Return Nothing
            Return ItemUOM.UPC.Substring(2)
        End Get
    End Property

    ''' <summary>
    ''' Builds one flat string of every field in declared order, with the nested unit-of-measure
    ''' dump added after it when present.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' When this check is True, the method returns only the type name. Field values are
        ' skipped, and so is the nested ItemUOM dump.
        If DebugMode(32) Then Return MyBase.ToString
        ' The & operator turns a Nothing string field into an empty value, so a missing ItemID
        ' shows as "ItemID:". Numbers and dates use Visual Basic's default string conversion, and
        ' a date never assigned prints as the Date default. String.Join places sdi only between
        ' pieces, so none follows WarrantyProvider.
        Dim strOut As String = String.Join(sdi, _
                   "ItemKey:" & CStr(ItemKey), _
                   "AdjQtyRoundMeth:" & AdjQtyRoundMeth, _
                   "AllowCostOvrd:" & AllowCostOvrd, _
                   "AllowDecimalQty:" & AllowDecimalQty, _
                   "AllowDropShip:" & AllowDropShip, _
                   "AllowPriceOvrd:" & AllowPriceOvrd, _
                   "AllowRtrns:" & AllowRtrns, _
                   "AvailForSale:" & AvailForSale, _
                   "CommClassKey:" & CommClassKey, _
                   "CommodityCodeKey:" & CommodityCodeKey, _
                   "CompanyID:" & CompanyID, _
                   "COSAcctKey:" & COSAcctKey, _
                   "CreateDate:" & CreateDate, _
                   "CreateType:" & CreateType, _
                   "CreateUserID:" & CreateUserID, _
                   "CRMItemID:" & CRMItemID, _
                   "DateEstab:" & DateEstab, _
                   "DfltSaleQty:" & DfltSaleQty, _
                   "DfltWhseKey:" & DfltWhseKey, _
                   "ExpAcctKey:" & ExpAcctKey, _
                   "FASAssetTemplate:" & FASAssetTemplate, _
                   "FreightClassKey:" & FreightClassKey, _
                   "HazMat:" & HazMat, _
                   "ImportLogKey:" & ImportLogKey, _
                   "InclOnPackList:" & InclOnPackList, _
                   "InternalLongDesc:" & InternalLongDesc, _
                   "IntrnlDeliveryReq:" & IntrnlDeliveryReq, _
                   "ItemClassKey:" & ItemClassKey, _
                   "ItemID:" & ItemID, _
                   "ItemSubType:" & ItemSubType, _
                   "ItemType:" & ItemType, _
                   "MatchToleranceKey:" & MatchToleranceKey, _
                   "MatSafetySheetKey:" & MatSafetySheetKey, _
                   "MinFactorUnitMeasKey:" & MinFactorUnitMeasKey, _
                   "MinGrossProfitPct:" & MinGrossProfitPct, _
                   "MinSaleQty:" & MinSaleQty, _
                   "PerUsageOrdLimit:" & PerUsageOrdLimit, _
                   "PriceSeq:" & PriceSeq, _
                   "PriceUnitMeasKey:" & PriceUnitMeasKey, _
                   "ProdDetlLink:" & ProdDetlLink, _
                   "ProdPriceGroupKey:" & ProdPriceGroupKey, _
                   "PurchProdLineKey:" & PurchProdLineKey, _
                   "PurchUnitMeasKey:" & PurchUnitMeasKey, _
                   "RcptReq:" & RcptReq, _
                   "RcvgCmnt:" & RcvgCmnt, _
                   "RestockRate:" & RestockRate, _
                   "ReturnsAcctKey:" & ReturnsAcctKey, _
                   "SaleMultiple:" & SaleMultiple, _
                   "SalesAcctKey:" & SalesAcctKey, _
                   "SalesProdLineKey:" & SalesProdLineKey, _
                   "SalesUnitMeasKey:" & SalesUnitMeasKey, _
                   "Seasonal:" & Seasonal, _
                   "SerialIncrement:" & SerialIncrement, _
                   "SerialMask:" & SerialMask, _
                   "ShelfLife:" & ShelfLife, _
                   "Status:" & Status, _
                   "STaxClassKey:" & STaxClassKey, _
                   "StdPrice:" & StdPrice, _
                   "StdUnitCost:" & StdUnitCost, _
                   "StockUnitMeasKey:" & StockUnitMeasKey, _
                   "SubjToTradeDisc:" & SubjToTradeDisc, _
                   "SuccessorDate:" & SuccessorDate, _
                   "SuccessorItemKey:" & SuccessorItemKey, _
                   "TargetMargin:" & TargetMargin, _
                   "TrackMeth:" & TrackMeth, _
                   "UpdateCounter:" & UpdateCounter, _
                   "UpdateDate:" & UpdateDate, _
                   "UpdateUserID:" & UpdateUserID, _
                   "UserFld1:" & UserFld1, _
                   "UserFld2:" & UserFld2, _
                   "UserFld3:" & UserFld3, _
                   "UserFld4:" & UserFld4, _
                   "UserFld5:" & UserFld5, _
                   "UserFld6:" & UserFld6, _
                   "ValuationMeth:" & ValuationMeth, _
                   "VendFamilyKey:" & VendFamilyKey, _
                   "WarrantyDays:" & WarrantyDays, _
                   "WarrantyProvider:" & WarrantyProvider)
        ' The nested dump is appended right after the last field with no sdi between them and is
        ' followed by "|". For example, a row with WarrantyProvider 0 gives
        ' "...WarrantyProvider:0[DataObject: ItemKey:...]|".
        If ItemUOM IsNot Nothing Then strOut &= ItemUOM.ToString & "|"
        Return strOut
    End Function
End Class
''' <summary>
''' Unit-of-measure row for one item, linked back to it through ItemKey and to a target unit through
''' TargetUnitMeasKey. The item reads its UPC from this row.
''' </summary>
Public Class timItemUnitOfMeas
    Public ItemKey As Integer
    Public TargetUnitMeasKey As Integer
    Public ConversionFactor As Decimal
    Public ConversionType As Short
    Public IsSmallestUOM As Short
    Public UnitVolume As Double
    Public UnitWeight As Double
    Public UPC As String
    Public UseForPurchases As Short
    Public UseForSales As Short
    Public UseStdConv As Short
    ''' <summary>
    ''' Has no DebugMode check, so it always dumps every field, even when the owning item's dump is
    ''' switched to the type name only. That owning dump never calls it in that case.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Output starts with the "[DataObject: " prefix, then the field pairs joined by sdi.
        ' UnitVolume and UnitWeight are Double, so they print with Double formatting, not Decimal
        ' formatting.
        Return "[DataObject: " & String.Join(sdi, _
            "ItemKey:" & CStr(ItemKey), _
            "TargetUnitMeasKey:" & TargetUnitMeasKey, _
            "ConversionFactor:" & ConversionFactor, _
            "ConversionType:" & ConversionType, _
            "IsSmallestUOM:" & IsSmallestUOM, _
            "UnitVolume:" & UnitVolume, _
            "UnitWeight:" & UnitWeight, _
            "UPC:" & UPC, _
            "UseForPurchases:" & UseForPurchases, _
            "UseForSales:" & UseForSales, _
            "UseStdConv:" & UseStdConv)
    End Function
End Class
''' <summary>
''' One sales-order line, tied to its order by SOKey and to its item by ItemKey. It carries a
''' distribution record and may also carry the full item and unit-of-measure records for dumping.
''' </summary>
Public Class tsoSOLine
    Public SOLineKey As Integer
    Public CloseDate As Date
    Public CmntOnly As Short
    Public CommClassKey As Integer
    Public CommPlanKey As Integer
    Public CustomBTOKit As Short
    Public CustQuoteLineKey As Integer
    Public Description As String
    Public EstimateKey As Integer
    Public ExtCmnt As String
    Public InclOnPackList As Short
    Public InclOnPickList As Short
    Public ItemAliasKey As Integer
    Public ItemKey As Integer
    Public OrigItemKey As Integer
    Public POLineKey As Integer
    Public ReqCert As Short
    Public SalesPromotionID As String
    Public SalesPromotionKey As Integer
    Public SOKey As Integer
    Public SOLineNo As Integer
    Public Status As Short
    Public STaxClassKey As Integer
    Public SystemPriceDetermination As Short
    Public UnitMeasKey As Integer
    Public UnitPrice As Decimal
    Public UnitPriceFromSalesPromo As Decimal
    Public UnitPriceFromSchedule As Decimal
    Public UnitPriceOvrd As Short
    Public UpdateCounter As Integer
    Public UserFld1 As String
    Public UserFld2 As String

    ''' <summary>
    ''' Created with the line, so it is never Nothing unless reassigned. ToString calls it with no
    ''' guard, so setting it to Nothing makes ToString throw NullReferenceException.
    ''' </summary>
    Public SOLineDist As New tsoSOLineDist
    ''' <summary>
    ''' Left Nothing unless outside code loads it. It is separate from ItemKey, and nothing here
    ''' keeps the two consistent.
    ''' </summary>
    Public Item As timItem
    ''' <summary>
    ''' Optional, like Item, and only used by ToString when it is set.
    ''' </summary>
    Public UOM As tciUnitMeasure
    ''' <summary>
    ''' Dump order is the line fields, then the distribution record, then the item with its own
    ''' unit-of-measure row, then this line's unit of measure.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' This check uses a different argument from the one in timItem.ToString. As a result, the
        ' line dump and the nested item dump can be turned to type names separately.
        If DebugMode(36) Then Return MyBase.ToString
        ' SOLineDist's text is the last argument to String.Join, so unlike Item and UOM it gets an
        ' sdi before it and no trailing "|".
        Dim strOut As String = String.Join(sdi, _
            "SOLineKey:" & CStr(SOLineKey), _
            "CloseDate:" & CloseDate, _
            "CmntOnly:" & CmntOnly, _
            "CommClassKey:" & CommClassKey, _
            "CommPlanKey:" & CommPlanKey, _
            "CustomBTOKit:" & CustomBTOKit, _
            "CustQuoteLineKey:" & CustQuoteLineKey, _
            "Description:" & Description, _
            "EstimateKey:" & EstimateKey, _
            "ExtCmnt:" & ExtCmnt, _
            "InclOnPackList:" & InclOnPackList, _
            "InclOnPickList:" & InclOnPickList, _
            "ItemAliasKey:" & ItemAliasKey, _
            "ItemKey:" & ItemKey, _
            "OrigItemKey:" & OrigItemKey, _
            "POLineKey:" & POLineKey, _
            "ReqCert:" & ReqCert, _
            "SalesPromotionID:" & SalesPromotionID, _
            "SalesPromotionKey:" & SalesPromotionKey, _
            "SOKey:" & SOKey, _
            "SOLineNo:" & SOLineNo, _
            "Status:" & Status, _
            "STaxClassKey:" & STaxClassKey, _
            "SystemPriceDetermination:" & SystemPriceDetermination, _
            "UnitMeasKey:" & UnitMeasKey, _
            "UnitPrice:" & UnitPrice, _
            "UnitPriceFromSalesPromo:" & UnitPriceFromSalesPromo, _
            "UnitPriceFromSchedule:" & UnitPriceFromSchedule, _
            "UnitPriceOvrd:" & UnitPriceOvrd, _
            "UpdateCounter:" & UpdateCounter, _
            "UserFld1:" & UserFld1, _
            "UserFld2:" & UserFld2, _
            SOLineDist.ToString)
        ' Each optional child is appended only when present and each is followed by "|". With both
        ' present, the result ends with the item dump, then "|", then the unit-of-measure dump,
        ' then "|".
        If Item IsNot Nothing Then strOut &= Item.ToString & "|"
        If UOM IsNot Nothing Then strOut &= UOM.ToString & "|"
        Return strOut
    End Function
End Class
