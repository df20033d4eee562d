' Writes a shipment into the Sage shipment tables, brings a GalaxyTrack sales order in line with
' its Sage copy, and looks up station records. PostShipment runs one transaction on the Sage 500
' connection: it updates the header row that matches SessionKey, then inserts a header row, one
' row per shipment line and one carton row. It commits through CommitOrRollback only while every
' statement has reported one affected row. SyncSalesOrder loads both copies of an order and
' deletes, updates or adds Galaxy line items to match Sage. TryGetStation and
' TryGetStationOnConnection return a StationMaster whose error state decides the Boolean result,
' and ReadStation reads a station by machine name.
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService


    Partial Private Class Strings


        ''' <summary>
        ''' Matches the header row by SessionKey alone, so a SageShipment row with that key must
        ''' already exist for PostShipment to get its one-row result.
        ''' </summary>
        Friend Const sPostShipmentU As String =
                "" &
                "update SageShipment " &
                "set     PostShipments = @PostShipments, " &
                "       InvoiceDate = @InvoiceDate, " &
                "       PostDate = @PostDate, " &
                "       ShipDate = @ShipDate, " &
                "       GLPostingComment = @GLPostingComment, " &
                "       DistInsufQtyNonTrackNoBin = @DistInsufQtyNonTrackNoBin, " &
                "       PickProcessType = @PickProcessType " &
                "where   SessionKey = @SessionKey"

        ''' <summary>
        ''' Second header statement, run only after the update succeeds; it shares the SessionKey
        ''' used by the update and by the line and carton inserts.
        ''' </summary>
        Friend Const sPostShipmentI As String =
                "" &
                "insert SageShipment " &
                "      (RefShipmentNo, ERPCompanyID, Warehouse, PackingSlipNo, BOL, ShipMethod, SessionKey) " &
                "values (@RefShipmentNo, @ERPCompanyID, @Warehouse, @PackingSlipNo, @BOL, @ShipMethod, @SessionKey)"

        ''' <summary>
        ''' Run once per shipment line, with the same command object and a rebuilt parameter list
        ''' each time.
        ''' </summary>
        Friend Const sPostShipmentLineI As String =
                "" &
                "insert SageShipmentLine " &
                "      (SessionKey, RefShipmentNo, RefShipmentLine, ERPCompanyID, SONumber, SOLineNumber, " &
                "       Item, Kit, KitItem, QtyShipped) " &
                "values (@SessionKey, @RefShipmentNo, @RefShipmentLine, @ERPCompanyID, @SONumber, @SOLineNumber, " &
                "        @Item, @Kit, @KitItem, @QtyShipped)"

        ''' <summary>
        ''' Carton values come from shipment-level properties, so each call writes exactly one
        ''' carton row.
        ''' </summary>
        Friend Const sPostShipmentCartonI As String =
                "" &
                "insert SageShipmentCarton " &
                "      (SessionKey, RefShipmentNo, RefPackageNo, CartonID, TotalPackages, FreightClassID, " &
                "       ShipWeight, ShipTrackNo, ERPCompanyID) " &
                "values (@SessionKey, @RefShipmentNo, @RefPackageNo, @CartonID, @TotalPackages, @FreightClassID, " &
                "        @ShipWeight, @ShipTrackNo, @ERPCompanyID)"


    End Class


#Disable Warning IDE0051
    ''' <summary>
    ''' Returns True only when every statement it ran reported one affected row and the commit then
    ''' succeeded; any earlier False skips the remaining steps and rolls back.
    ''' </summary>
    Private Function PostShipment(shipment As SageShipment) As Boolean
        Dim retVal As Boolean = False

        ' ReSharper disable StringLiteralTypo
        Dim shipHeaderU As String = Strings.sPostShipmentU
        Dim shipHeaderI As String = Strings.sPostShipmentI
        Dim shipLineI As String = Strings.sPostShipmentLineI

        Dim shipCartonI As String = Strings.sPostShipmentCartonI
        ' ReSharper restore StringLiteralTypo

        Using dbCore As SqlClient.SqlConnection = New SqlClient.SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            ' When the connection cannot be opened, nothing is written and the method returns
            ' False after logging.
            If OpenConnection(dbCore, "") Then

                Using sqlCmd As SqlClient.SqlCommand = dbCore.CreateCommand
                    ' The command and transaction are disposed before the connection. An exception
                    ' from ExecuteNonQuery is not caught here, and disposing an uncommitted
                    ' SqlTransaction rolls it back.
                    Using sqlTran As SqlClient.SqlTransaction = dbCore.BeginTransaction("PostShipment")
                        sqlCmd.Transaction = sqlTran

                        ' Header
                        sqlCmd.CommandText = shipHeaderU

                        ' The command is reused for every statement, so each step clears the
                        ' previous step's parameters before adding its own; leftover names would
                        ' clash or be sent unused.
                        sqlCmd.Parameters.Clear()
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionKey", shipment.SessionKey))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PostShipments", shipment.PostShipments))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@InvoiceDate", shipment.InvoiceDate, False))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PostDate", shipment.PostDate, False))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShipDate", shipment.ShipDate, False))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@GLPostingComment", shipment.GLPostingComment, 50, True))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@DistInsufQtyNonTrackNoBin", shipment.DistInsufQtyNonTrackNoBin))
                        sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PickProcessType", shipment.PickProcessType))

                        ' Exactly one row must match; zero rows (no row with this SessionKey) or
                        ' several rows both give False and lead to the rollback branch.
                        retVal = (sqlCmd.ExecuteNonQuery() = 1)

                        If retVal Then

                            ' Ship Header Insert
                            sqlCmd.CommandText = shipHeaderI

                            sqlCmd.Parameters.Clear()

                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionKey", shipment.SessionKey))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RefShipmentNo", shipment.RefShipmentNo, 30, False))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ERPCompanyID", shipment.ERPCompanyID, 3, False))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Warehouse", shipment.Warehouse, 6, False))
                            ' PackingSlipNo and BOL are always written as NULL, whatever the
                            ' shipment holds.
                            sqlCmd.Parameters.AddWithValue("@PackingSlipNo", DBNull.Value)
                            sqlCmd.Parameters.AddWithValue("@BOL", DBNull.Value)
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShipMethod", shipment.ShipMethod, 15, True))

                            retVal = (sqlCmd.ExecuteNonQuery() = 1)
                        End If

                        If retVal Then
                            ' Ship Lines
                            sqlCmd.CommandText = shipLineI

                            ' Each insert overwrites retVal, so after the loop it reflects the
                            ' last line inserted. An empty ShipmentLines leaves it True from the
                            ' header insert, and the carton step still runs.
                            For Each line As SageShipmentLine In shipment.ShipmentLines
                                sqlCmd.Parameters.Clear()

                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionKey", shipment.SessionKey))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RefShipmentNo", shipment.RefShipmentNo, 30, False))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RefShipmentLine", line.RefShipmentLine, 30, False))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ERPCompanyID", shipment.ERPCompanyID, 3, False))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SONumber", shipment.SONumber, 19, False))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOLineNumber", line.SOLineNumber))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Item", line.Item, 30, False))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Kit", line.Kit))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@KitItem", line.KitItem, 30, True))
                                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyShipped", line.QtyShipped))

                                retVal = (sqlCmd.ExecuteNonQuery() = 1)
                            Next
                        End If

                        If retVal Then
                            ' Cartons
                            sqlCmd.CommandText = shipCartonI

                            sqlCmd.Parameters.Clear()
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionKey", shipment.SessionKey))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RefShipmentNo", shipment.RefShipmentNo, 30, False))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RefPackageNo", shipment.RefPackageNo, 30, False))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@CartonID", shipment.CartonID, 15, False))
                            ' TotalPackages and ShipWeight are always inserted as NULL; only
                            ' identifiers, freight class and tracking number come from the
                            ' shipment.
                            sqlCmd.Parameters.AddWithValue("@TotalPackages", DBNull.Value)
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@FreightClassID", shipment.FreightClassID, 15, True))
                            sqlCmd.Parameters.AddWithValue("@ShipWeight", DBNull.Value)
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShipTrackNo", shipment.ShipTrackNo, 30, True))
                            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ERPCompanyID", shipment.ERPCompanyID, 3, False))

                            retVal = (sqlCmd.ExecuteNonQuery() = 1)
                        End If

                        If retVal Then
                            ' The response starts as FatalError; CommitOrRollback clears it on a
                            ' successful commit or replaces it with DatabaseError, so retVal ends
                            ' up True only if the commit went through.
                            Dim resp As CoreMessage = New CoreResponse(ErrorCode.FatalError, "An error occurred saving the shipment to the database.")

                            CommitOrRollback(sqlTran, resp)
                            retVal = Not resp.IsError
                        Else
                            Try
                                ' A failed rollback is only logged; retVal is already False, so
                                ' the caller still sees failure.
                                sqlTran.Rollback()
                            Catch ex As System.Exception
                                AppLogger.LogMsg(LogLevel.ERR_GEN, "PostShipment > sqlTran.Rollback Exception: {0}", ex.Message)
                            End Try
                        End If

                    End Using ' Transaction
                End Using
            Else
                retVal = False
                AppLogger.LogMsg(LogLevel.ERR_DB, "Unable to open database.")
            End If
        End Using

        Return retVal
    End Function
#Enable Warning IDE0051

#Disable Warning IDE0051
    ''' <summary>
    ''' Returns False when the Sage order cannot be loaded or is missing, and True when no Galaxy
    ''' copy exists, because then there is nothing to reconcile.
    ''' </summary>
    Private Function SyncSalesOrder(salesOrderNo As String) As Boolean

        Dim tmpLoadOrder As SageOrder = Nothing

        ' LoadSageOrder can succeed yet leave the order Nothing, so both its result and the ByRef
        ' value are checked.
        If LoadSageOrder(salesOrderNo, tmpLoadOrder) Then ' Load the sage order from SQL Server
            If tmpLoadOrder Is Nothing Then ' If tmpLoadOrder is nothing then LoadSageOrder didn't find the order specified by so key.
                Return False
            End If
        Else
            Return False
        End If

        Dim coreOrder As DBGalaxyOrder = Nothing

        Using dbcore As System.Data.SqlClient.SqlConnection = New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            ' dbcore is passed unopened; every later helper call in this method uses this same
            ' connection.
            If LoadGalaxyOrder(dbcore, salesOrderNo, coreOrder) Then

                If coreOrder Is Nothing Then
                    Return True
                End If
            Else
                Return False
            End If

            ' Check for deltas with sage order and our db Order
            With tmpLoadOrder
                ' Only status 1 reconciles line items, status 3 or higher deletes the Galaxy
                ' order, and any other status leaves it untouched.
                If .SalesOrder.Status = 1 Then
                    ' Example: Galaxy holds line keys 10 and 11 with 11 at quantity 4, while Sage
                    ' holds 11 at 5 and 12. Key 10 is deleted, key 11 is updated to 5, and the
                    ' loop below adds key 12.
                    For Each coreItem As GalaxyItem In coreOrder.ItemList
                        Dim sageItem As SageItem = tmpLoadOrder.GetLineItem(coreItem.LineItemKey)

                        If sageItem Is Nothing Then
                            DeleteGalaxyItemByKey(dbcore, coreItem.LineItemKey)
                            Continue For

                        End If

                        ' The Sage quantity is converted to Double and compared exactly with the
                        ' Galaxy quantity; any difference triggers a QtyOrdered update.
                        If coreItem.QtyOrdered <> Convert.ToDouble(sageItem.QtyOrd) Then
                            ApplyLineItemUpdate(dbcore, coreItem.LineItemKey, Convert.ToDouble(sageItem.QtyOrd), GalaxyLineItemUpdateType.QtyOrdered)
                            Continue For

                        End If

                    Next

                    For Each sageItem As SageItem In tmpLoadOrder.ItemList
                        ' The check runs against coreOrder as it was loaded, so the deletions
                        ' above do not change which Sage items count as new.
                        If coreOrder.ContainsLineItemKey(sageItem.SOLineDistKey) Then
                        Else
                            ' New items are keyed by the Galaxy SOKey and the Sage SOLineDistKey,
                            ' and carry both ordered and shipped quantities.
                            UpdateGalaxyItem(dbcore, New GalaxyItem(coreOrder.SalesOrder.SOKey, sageItem.SOLineDistKey, Convert.ToDouble(sageItem.QtyOrd), Convert.ToDouble(sageItem.QtyShip)))
                        End If
                    Next


                Else

                    If .SalesOrder.Status >= 3 Then
                        ' The whole Galaxy order is removed by its SOKey rather than item by item.
                        DeleteSalesOrderByKey(dbcore, coreOrder.SalesOrder.SOKey)
                    End If


                End If

                If coreOrder.SalesOrder.SOUpdateCounter <> .SalesOrder.UpdateCounter Then
                Else
                    Return False
                End If
            End With

        End Using

        Return False
    End Function
#Enable Warning IDE0051

    ' Low Level Methods


#Disable Warning IDE0051
    ''' <summary>
    ''' On commit failure the message is set to DatabaseError and a rollback is tried. A rollback
    ''' failure is only logged. The return value mirrors response.IsError.
    ''' </summary>
    Private Function CommitOrRollback(transaction As SqlClient.SqlTransaction, response As CoreMessage) As Boolean
        Try
            transaction.Commit()
            ' ClearError discards any error the caller preset on the message, such as the
            ' FatalError placeholder in PostShipment, so success always leaves a clean response.
            response.ClearError()
        Catch ex As Exception
            ' The error is set before the rollback attempt, so the result is False whether or not
            ' the rollback then succeeds.
            response.SetError(ErrorCode.DatabaseError, "An error occurred when attempting to commit a database operation.")
            AppLogger.LogMsg(LogLevel.ERR_GEN, "Unable to commit transaction.  Attempting rollback.  Exception: {0}.", ex.Message)
            Try
                transaction.Rollback()
            Catch ex2 As Exception
                AppLogger.LogMsg(LogLevel.ERR_GEN, "Unable to rollback transaction.  Exception: {0}", ex2.Message)
            End Try
        End Try

        Return Not response.IsError
    End Function
#Enable Warning IDE0051


    ''' <summary>
    ''' The connection is created and disposed here. station is overwritten by the lookup, and the preset
    ''' error only matters if nothing replaces it.
    ''' </summary>
    Private Function TryGetStation(authToken As String, ByRef station As StationMaster) As Boolean

        ' TryGetStationOnConnection presets its own error and then replaces station again, so the
        ' caller sees the lookup's result rather than this value.
        station = New StationMaster(ErrorCode.FatalError, "An unknown error occurred verifying station information.")

        Using dbCore As SqlClient.SqlConnection = New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            ' The result is taken before the Using block ends, so the connection is disposed after
            ' the lookup completes.
            Return TryGetStationOnConnection(dbCore, authToken, station)

        End Using

    End Function

    ''' <summary>
    ''' Works on a connection owned by the caller. It opens the connection if it is not already open
    ''' and leaves it open afterwards; disposing it is up to the caller.
    ''' </summary>
    Friend Shared Function TryGetStationOnConnection(conn As SqlClient.SqlConnection, authToken As String, ByRef station As StationMaster) As Boolean

        station = New StationMaster(ErrorCode.FatalError, "An unknown error occurred verifying station information.")

        ' Any state other than Open, including Broken, goes through OpenConnection.
        If conn.State <> ConnectionState.Open Then
            If OpenConnection(conn, "") Then
            Else
                ' On open failure the caller gets this DatabaseError message in station along with
                ' the False result.
                station.SetError(ErrorCode.DatabaseError, "Database connection is closed and cannot be reopened.")
                Return False

            End If

        End If

        ' GetStationMaster replaces station completely, so the DatabaseError preset is gone and
        ' only the returned object's error state decides the result.
        station = GetStationMaster(conn, authToken)
        Return Not station.IsError

    End Function

    ''' <summary>
    ''' Looks a station up by its Name column, not by auth token, on an already-open connection it
    ''' does not close.
    ''' </summary>
    Friend Shared Function ReadStation(conn As SqlClient.SqlConnection, machineName As String) As StationMaster
        ' Preset with ErrorCode.Unknown; every path below either clears it or replaces it with
        ' NoRows or DatabaseError.
        Dim uStationMaster As StationMaster = New StationMaster(ErrorCode.Unknown, "An unknown error occurred verifying station information.")

        Try
            Using dbCmd As SqlClient.SqlCommand = conn.CreateCommand

                ' The NOLOCK hint reads without taking shared locks, so uncommitted rows may be
                ' returned. Only the first row read is used if several share the name.
                dbCmd.CommandText = "SELECT * FROM StationMaster (NOLOCK) WHERE Name = @MachineName"
                dbCmd.Parameters.AddWithValue("@MachineName", machineName)

                Using sqlDR As SqlClient.SqlDataReader = dbCmd.ExecuteReader

                    If sqlDR.Read Then
                        ' The error is cleared before the fields are filled, so a failed column
                        ' conversion still reaches the catch and sets DatabaseError on a partly
                        ' filled object.
                        uStationMaster.ClearError()
                        ' Nothing, DateTime.MinValue and -1 are the default arguments passed to
                        ' the reader helpers for each column.
                        uStationMaster.Name = SqlConnectionManager.GetStringValue(sqlDR("Name"), Nothing, False)
                        uStationMaster.Description = SqlConnectionManager.GetStringValue(sqlDR("Description"), Nothing, False)
                        uStationMaster.CreationDate = SqlConnectionManager.GetDateValue(sqlDR("CreationDate"), DateTime.MinValue)
                        uStationMaster.ActivationKey = SqlConnectionManager.GetStringValue(sqlDR("ActivationKey"), Nothing, False)
                        uStationMaster.IPAddress = SqlConnectionManager.GetStringValue(sqlDR("IPAddress"), Nothing, False)

                        uStationMaster.AuthToken = SqlConnectionManager.GetStringValue(sqlDR("AuthToken"), Nothing, False)
                        ' would like to get SQL Timestamp added to the stationdata class, but time will be a limiting factor, so will go with the simlified timestamp approach
                        uStationMaster.AuthTimestamp = SqlConnectionManager.GetDateValue(sqlDR("AuthTimestamp"), DateTime.MinValue)
                        uStationMaster.IMSAuthToken = SqlConnectionManager.GetStringValue(sqlDR("IMSAuthToken"), Nothing, False)
                        uStationMaster.IMSAuthTimestamp = SqlConnectionManager.GetDateValue(sqlDR("IMSAuthTimestamp"), DateTime.MinValue)
                        uStationMaster.LicenseKey = SqlConnectionManager.GetStringValue(sqlDR("LicenseKey"), Nothing, False)
                        uStationMaster.UserLoggedIn = SqlConnectionManager.GetIntegerValue(sqlDR("UserLoggedIn"), -1)

                    Else
                        ' No matching row is reported through the error state, not an exception;
                        ' all fields keep their constructor values.
                        uStationMaster.SetError(ErrorCode.NoRows, "No StationMaster stored in database for the requested MachineName")

                    End If
                End Using

            End Using

        Catch ex As Exception
            ' The whole exception goes to the log, while only its message is stored in the
            ' returned error.
            AppLogger.LogMsg(LogLevel.ERR_GEN, "Exception caught in GetStationMaster: {0}", ex)
            uStationMaster.SetError(ErrorCode.DatabaseError, ex.Message)

        End Try

        ' Always returns an object, never Nothing; callers must check IsError to tell a found
        ' station from a failure.
        Return uStationMaster

    End Function


End Class
