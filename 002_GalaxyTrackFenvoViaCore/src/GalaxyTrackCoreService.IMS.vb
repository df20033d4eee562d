' Writes warehouse item, unit-of-measure, pallet, inventory and slot records to the GalaxyTrack
' SQL database for the ICoreIMSService contract. Every public method follows the same sequence:
' record the client address, start a CoreResponse at UnknownError, create a connection, resolve
' the station from AuthToken on that connection, and only when that succeeds clear the error and
' run parameterized INSERT or UPDATE statements. Exceptions from those statements are caught and
' turned into SystemError with the exception text, so callers read the outcome from the returned
' CoreResponse. UpdateSlotLocation and UpdateItemData each chain two private shared helpers on one
' connection, and the helpers report failure through a Boolean plus a ByRef error string.
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.Logger
Partial Public Class GalaxyTrackCoreIMSService
    Implements ICoreIMSService

    ''' <summary>
    ''' Marked obsolete, so compiling a call to it raises a warning that names CreateItemMaster; the
    ''' method itself still performs the insert.
    ''' </summary>
    <Obsolete("Use CreateItemMaster")>
    Public Function InsertItemData(ByVal AuthToken As String,
                                ByVal Item As ProductItem) As CoreResponse Implements ICoreIMSService.InsertItemData
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        ' The response starts as UnknownError, so any path that never reaches ClearError or a
        ' later SetError still reports failure rather than success.
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, stationid As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' Resolves the station for AuthToken on this same connection; when the lookup fails,
            ' the station's error code and message go into the response and the insert below is
            ' skipped.
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                ' Clearing the initial UnknownError is what lets the IsError check below allow the
                ' write to run.
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                Try
                    ' Writes only the item master row taken from Item.Item; the unit-of-measure
                    ' part of ProductItem is written separately by InsertItemUMData.
                    Using cm As New SqlClient.SqlCommand("INSERT INTO itemm (itemid, itemdsc, itemsrc) values (@id,@dsc,@src)", cn)
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@id", Item.Item.ItemID, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@dsc", Item.Item.Description, 100))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@src", Item.Item.Source, 100))
                        cm.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    ' Any exception from building or running the insert becomes SystemError
                    ' carrying the exception message, instead of propagating to the caller.
                    rtn.SetError(ErrorCode.SystemError, ex.Message)
                End Try
            End If
        End Using

        Return rtn
    End Function

    ''' <summary>
    ''' Records one received pallet in PalletReceipt, with its PO number, vendor, put-away flag,
    ''' user and timestamp, after the same station check as the other service methods.
    ''' </summary>
    Public Function InsertPalletReceipt(ByVal AuthToken As String,
                                   ByVal Pallet As PalletReceipt) _
                                   As CoreResponse Implements ICoreIMSService.InsertPalletReceipt
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, stationid As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                Using cm As New SqlClient.SqlCommand("Insert into PalletReceipt (PalletID,PONumber,Vendor,PutAway,CreatedBy,CreatedDttm)
                                                        values (@PalletID, @PONumber, @Vendor, @PutAway, @User, @TimeStamp)", cn)
                    ' Here the Try sits inside the command's Using block, so the command is
                    ' disposed only after the Catch has recorded the error.
                    Try
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", Pallet.PalletID, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PONumber", Pallet.PONumber, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Vendor", Pallet.Vendor, 50))
                        ' PutAway goes through CStr before binding, so it reaches the database as
                        ' text.
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PutAway", CStr(Pallet.PutAway), 1))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@User", Pallet.User, 50))
                        ' CreatedDttm takes Pallet.TimeStamp, so the creation time comes from the
                        ' caller and not from the database server clock.
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TimeStamp", Pallet.TimeStamp))
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        rtn.SetError(ErrorCode.SystemError, ex.Message)
                    End Try
                End Using
            End If
        End Using
        Return rtn
    End Function

    Public Function InsertPalletLocation(ByVal AuthToken As String,
                                     ByVal Pallet As PalletLocation,
                                     ByVal IsHistorical As Boolean) _
                                     As CoreResponse Implements ICoreIMSService.InsertPalletLocation
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, stationid As String = ""
        Dim sql As String = ""
        ' IsHistorical only chooses the target table. Both statements share the column list and
        ' parameter names, so the single binding block below serves either one; for example,
        ' IsHistorical = True sends the row to PalletLocationHistory.
        If Not IsHistorical Then
            sql = "Insert into PalletLocation (PalletID,FromLocation,ToLocation,State,CreatedBy,CreatedDttm) 
                                                values (@PalletID, @FromLocation, @ToLocation, @State, @User, @TimeStamp)"
        Else
            sql = "Insert into PalletLocationHistory (PalletID,FromLocation,ToLocation,State,CreatedBy,CreatedDttm) 
                                                values (@PalletID, @FromLocation, @ToLocation, @State, @User, @TimeStamp)"
        End If
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                Try
                    Using cm As New SqlClient.SqlCommand(sql, cn)
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", Pallet.PalletID, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@FromLocation", Pallet.FromLocation, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ToLocation", Pallet.ToLocation, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@State", Pallet.State, 20))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@User", Pallet.User, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TimeStamp", Pallet.TimeStamp))
                        cm.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    rtn.SetError(ErrorCode.SystemError, ex.Message)
                End Try
            End If
        End Using
        Return rtn
    End Function

    ''' <summary>
    ''' Obsolete in favour of CreateItemUnitMeasure; callers get a compiler warning, but the insert
    ''' still runs.
    ''' </summary>
    <Obsolete("Use CreateItemUnitMeasure Instead")>
    Public Function InsertItemUMData(ByVal AuthToken As String,
                                ByVal Item As ProductItem) As CoreResponse Implements ICoreIMSService.InsertItemUMData
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, stationid As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                Try
                    ' Inserts one unit-of-measure row from Item.ItemUM, linking item ID, unit,
                    ' conversion factor and barcode; UpdateProductUnitByBarcode later locates
                    ' these rows by the barcode column.
                    Using cm As New SqlClient.SqlCommand("INSERT INTO itemum (itemid, umea, convf, barc) values (@itmid,@umea,@convf,@barc)", cn)
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@itmid", Item.ItemUM.ItemID, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@umea", Item.ItemUM.UnitOfMeasure, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@convf", Item.ItemUM.conversionFactor))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@barc", Item.ItemUM.Barcode, 50))
                        cm.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    rtn.SetError(ErrorCode.SystemError, ex.Message)
                End Try
            End If
        End Using
        Return rtn
    End Function

    Public Function InsertInventoryData(ByVal AuthToken As String,
                                    ByVal Item As Inventory) _
                                    As CoreResponse Implements ICoreIMSService.InsertInventoryData
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, stationid As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                Using cm As New SqlClient.SqlCommand("insert into Inventory (ItemID, Location, BINLocation, PalletID, Qty ) 
                                                        values (@itmid, @loc, @bin, @palltid, @dcQty)", cn)
                    Try
                        ' The command was built with this same text. Clearing the parameters and
                        ' assigning the text again leaves the statement unchanged before the fresh
                        ' binding below.
                        cm.Parameters.Clear()
                        cm.CommandText = "insert into Inventory (ItemID, Location, BINLocation, PalletID, Qty ) 
                                                        values (@itmid, @loc, @bin, @palltid, @dcQty)"
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@itmid", Item.ItemID, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@loc", Item.Location, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@bin", Item.BINLocation, 50))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@palltid", Item.PalletID, 50))
                        ' sQty is passed through CStr as a string with a maximum-length size, so
                        ' any conversion to the Qty column's type happens in SQL Server during the
                        ' insert.
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@dcQty", CStr(Item.sQty), Integer.MaxValue))
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        rtn.SetError(ErrorCode.SystemError, ex.Message)
                    End Try
                End Using
            End If
        End Using
        Return rtn
    End Function


    ''' <summary>
    ''' Sets a slot's type and then records its reserved products, both on the same connection once
    ''' the station check has passed.
    ''' </summary>
    Public Function UpdateSlotLocation(ByVal AuthToken As String,
                                 ByVal Slot As SlotLocation) _
                                 As CoreResponse Implements ICoreIMSService.UpdateSlotLocation
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, err As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                ' When no SlotLocation row has this SlotID, UpdateSlotType returns False without
                ' touching err. The response then gets SystemError with an empty message, and the
                ' logged warning is only the prefix.
                If Not UpdateSlotType(cn, Slot, err) Then
                    rtn.SetError(ErrorCode.SystemError, err)
                    AppLogger.LogMsg(LogLevel.Warning, "ErrMsg: " & err)
                End If
                'Try Insert Reserved Products
                If Not SaveReservedProducts(cn, Slot, err) Then
                    ' Reached only when SaveReservedProducts fails. That step runs whether or not
                    ' the type update succeeded, so products can be saved while the response still
                    ' carries the type-update error.
                    rtn.SetError(ErrorCode.SystemError, err)
                    AppLogger.LogMsg(LogLevel.Warning, "ErrMsg: " & err)
                End If
            End If
        End Using
        Return rtn
    End Function

    ''' <summary>
    ''' Returns True only when the UPDATE touched at least one row. Zero matches and exceptions both
    ''' give False, and err is set only for exceptions.
    ''' </summary>
    Private Shared Function UpdateSlotType(ByVal cn As SqlClient.SqlConnection,
                                 ByVal Slot As SlotLocation,
                                 ByRef err As String) As Boolean
        Try
            Using cm As New SqlClient.SqlCommand("update SlotLocation Set SlotType = @sType where SlotID = @sID", cn)
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@sID", Slot.SlotID, 10))
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@sType", Slot.SlotType, 10))
                Return cm.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes sure the slot has a base row holding only SlotID, then adds one row per reserved item
    ''' ID. All of these statements run through one command object, whose text and parameters are
    ''' swapped in turn.
    ''' </summary>
    Private Shared Function SaveReservedProducts(ByVal cn As SqlClient.SqlConnection,
                                 ByVal Slot As SlotLocation,
                                 ByRef err As String) As Boolean
        Try
            ' This guard adds the row holding only SlotID at most once per slot, so repeated calls
            ' do not add another bare row for the same slot. A guard that skips its insert answers -1.
            Using cm As New SqlClient.SqlCommand( _
                                                 "If Not Exists (Select 1 from SlotReservedProducts where SlotID = @sID) " & vbCrLf &
                                                 "BEGIN " & vbCrLf &
                                                    "INSERT into SlotReservedProducts (SlotID) values (@sID)" & vbCrLf &
                                                 "END", cn)
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@sID", Slot.SlotID, 10, False))
                ' ExecuteNonQuery gives 1 when the bare row is inserted and -1 when the guard
                ' skips it. Both values pass this test, so the item loop runs on first and
                ' repeated calls alike.
                If cm.ExecuteNonQuery >= -1 Then
                    cm.CommandText = "Insert into SlotReservedProducts (SlotID, ItemID) values (@sId, @itmId)"
                    ' Each reserved item ID gets its own insert, and an empty ReservedProducts
                    ' list leaves only the bare SlotID row. The item inserts have no existence
                    ' guard like the one above, so repeating the call issues them again.
                    For Each i As String In Slot.ReservedProducts
                        ' The parameters are cleared first because the command still holds @sID
                        ' from the guard statement, or the values from the previous item.
                        cm.Parameters.Clear()
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@sID", Slot.SlotID, 10))
                        cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@itmid", i, 50))
                        cm.ExecuteNonQuery()
                    Next
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            ' No transaction wraps these statements, so an exception part way through the loop
            ' returns False after some item rows may already have been inserted.
            err = ex.Message
            Return False
        End Try
    End Function

    Public Function UpdateItemData(ByVal AuthToken As String,
                                ByVal Item As ProductItem) As CoreResponse Implements ICoreIMSService.UpdateItemData
        'Always the first line in each service method
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress() : Dim rtn As New CoreResponse(ErrorCode.UnknownError)
        Dim station As StationMaster = Nothing, err As String = ""
        Using cn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, station) Then
                rtn.SetError(station.ErrCode, station.ErrMsg)
            Else
                rtn.ClearError()
            End If
            If rtn.IsError = False Then
                ' Both updates run in order even when the first fails. They share err and rtn, so
                ' a failure in either one leaves the response at SystemError.
                If Not UpdateProductItemMaster(cn, Item, err) Then
                    rtn.SetError(ErrorCode.SystemError, err)
                End If
                If Not UpdateProductUnitByBarcode(cn, Item, err) Then
                    rtn.SetError(ErrorCode.SystemError, err)
                End If
            End If
        End Using
        Return rtn
    End Function

    ''' <summary>
    ''' Rewrites the description and source of the item matching Item.Item.ItemID. Zero matched rows
    ''' returns False with err untouched, and UpdateItemData still reports that as SystemError.
    ''' </summary>
    Private Shared Function UpdateProductItemMaster(ByVal cn As SqlClient.SqlConnection,
                                 ByVal Item As ProductItem,
                                 ByRef err As String) As Boolean
        Try
            Using cm As New SqlClient.SqlCommand("update itemm Set itemdsc = @dsc, itemsrc = @src where itemid = @itmID", cn)
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@itmid", Item.Item.ItemID, 50))
                ' Description is bound here with a maximum-length size, while InsertItemData binds
                ' it with 100.
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@dsc", Item.Item.Description, Integer.MaxValue))
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@src", Item.Item.Source, 100))
                Return cm.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
    End Function

    Private Shared Function UpdateProductUnitByBarcode(ByVal cn As SqlClient.SqlConnection,
                                 ByVal Item As ProductItem,
                                 ByRef err As String) As Boolean
        ' Rows are matched by barcode, not by item ID, so every itemum row sharing
        ' Item.ItemUM.Barcode receives the new unit and conversion factor. For example, two rows
        ' with the same barcode both change, and the call returns True.
        Dim sqlUpdate As String = "Update itemum set 
                                      convf = @convf
                                    , umea = @umea
                                    where barc = @barc"
        Try
            Using cm As New SqlClient.SqlCommand(sqlUpdate, cn)
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@barc", Item.ItemUM.Barcode, 50))
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@umea", Item.ItemUM.UnitOfMeasure, 50))
                cm.Parameters.Add(SqlConnectionManager.AsSqlParameter("@convf", Item.ItemUM.conversionFactor))
                ' Any positive affected-row count is success; a barcode with no rows returns False
                ' with err left as it was.
                Return cm.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
    End Function

End Class
