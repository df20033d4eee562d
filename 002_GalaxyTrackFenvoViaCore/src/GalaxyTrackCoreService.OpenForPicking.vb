' Opens a sales order for picking by authenticating the station from its token, loading the order
' from Sage and from the Galaxy database, and returning a GalaxyOrderResponse that holds the order
' locked to that station with an open shipment. When the Galaxy order exists, a lock check decides
' whether this station may use it. If its update counter differs from Sage's, one transaction
' brings the line items into line with Sage and rewrites the sales order. Then either a new open
' shipment is created with one item per Galaxy line, or the existing open shipment is refreshed.
' With no Galaxy order, SaveShipmentAndItems creates the order, shipment and items in one
' transaction. One SqlConnection serves every step of a call, and errors travel in the response
' rather than as exceptions.
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.IO.Path
Imports System.Reflection
Imports Westwind.Utilities
Imports System.Data.SqlClient
Imports System.ServiceModel.Discovery
Imports RenleTro
Imports RenleTro.GalaxyTrack
Imports System.Environment
Imports RenleTro.Logger
Imports MimeKit
Imports MimeKit.Text
Imports LogicNP.CryptoLicensing
Imports System.ServiceProcess
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Partial Public Class GalaxyTrackCoreService
	Implements ICoreService

	''' <summary>
	''' Open a sales order for picking
	''' </summary>
	''' <param name="SalesOrderNo">Sales order number to retrieve</param>
	Public Function OpenSalesOrderForPicking(AuthToken As String, SalesOrderNo As String) As RenleTro.GalaxyTrack.FenvoVia.Core.GalaxyOrderResponse Implements RenleTro.GalaxyTrack.FenvoVia.Core.ICoreService.OpenSalesOrderForPicking
		' Timed so the elapsed milliseconds can be logged with the result just before returning.
		Dim sw As Stopwatch = Stopwatch.StartNew
		Dim ClientAddress As String = GetClientAddress()
		' The response starts as an unknown error, so any path that neither clears nor replaces it
		' still reports failure.
		Dim result As RenleTro.GalaxyTrack.FenvoVia.Core.GalaxyOrderResponse = New GalaxyOrderResponse(ErrorCode.UnknownError, "Failed to retrieve sales order.")
		Dim station As RenleTro.GalaxyTrack.FenvoVia.Core.StationMaster = Nothing
		' Tracks success across the steps below; on the existing-order path it is reset from the
		' response after the lock check.
		Dim ok As Boolean = False
		' One connection is shared by the station lookup, the Galaxy loads and every transaction
		' begun below.
		Using Connection As SqlConnection = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

			' On failure, station still carries ErrCode and ErrMsg, which are returned at the Else
			' branch.
			If (TryGetStationOnConnection(Connection, AuthToken, station)) Then
				RaiseEvent ClientTransactionReceived(station, "(OpenSalesOrderForPicking): ")
				' Cleared here so that the IsError test below reflects only the Sage lookup.
				result.ClearError()
				Dim SageOrder As SageOrder = Nothing
				' A False return means the query failed; True with Nothing means the order number
				' is not in Sage. The two cases get different error codes.
				If Not LoadSageOrder(SalesOrderNo, SageOrder) Then
					result.SetError(ErrorCode.GalaxyDBError, "Error retrieving sales order from Sage database")
				ElseIf SageOrder Is Nothing Then
					result.SetError(ErrorCode.SageOrderNotFound, "Sales order not found in Sage Database")
				End If
				Dim GalaxyOrder As DBGalaxyOrder = Nothing
				' With a Sage error already set, the Galaxy lookup is skipped and the response
				' returns that error.
				If result.IsError Then
					'sage order not available - error already set'
				ElseIf LoadGalaxyOrder(Connection, SalesOrderNo, GalaxyOrder) Then
					If GalaxyOrder IsNot Nothing Then
						'galaxy order does exist - validate it;
						'check if locked
						If GalaxyOrder.SalesOrder.Locked Then
							'check if we locked it and if so we can use it
							Select Case GalaxyOrder.SalesOrder.LockedReason
								' A lock with reason Open is accepted only when this station holds
								' it, so a station can reopen its own order. Any other reason is
								' rejected whoever holds the lock. Example: LockedBy "PACK2" with
								' reason Open, asked for by "PACK1", gives SalesOrderLockedError.
								Case ShipmentStatus.Open
									If GalaxyOrder.SalesOrder.LockedBy <> station.Name Then
										result.SetError(ErrorCode.SalesOrderLockedError, String.Format("Sales Order already locked by {0} because of {1} activity.", GalaxyOrder.SalesOrder.LockedBy, GalaxyOrder.SalesOrder.LockedReason.ToString))
									End If
								Case Else
									result.SetError(ErrorCode.SalesOrderLockedError, String.Format("Sales Order already locked by {0} because of {1} activity.", GalaxyOrder.SalesOrder.LockedBy, GalaxyOrder.SalesOrder.LockedReason.ToString))
							End Select
						Else
							result.ClearError()
						End If
						ok = result.IsError = False
						If ok Then
							' A counter mismatch is the only trigger for resyncing from Sage. With
							' equal counters this whole transaction is skipped and ok stays True.
							If GalaxyOrder.SalesOrder.SOUpdateCounter <> SageOrder.SalesOrder.UpdateCounter Then
								'update counters don't match'
								'update the galaxy order sales order to match sage'
								Logger.AppLogger.LogMsg(LogLevel.DEBUG, "Sales Order {0} update counter does not match Sage (Galaxy has {1} Sage has {2}), updating.", New Object() {SageOrder.SalesOrder.TranNo, GalaxyOrder.SalesOrder.SOUpdateCounter, SageOrder.SalesOrder.UpdateCounter})
								' The counters are copied before the transaction so that the sales
								' order written at its end carries Sage's values.
								GalaxyOrder.SalesOrder.SOUpdateCounter = SageOrder.SalesOrder.UpdateCounter
								GalaxyOrder.SalesOrder.SOUpdateDate = SageOrder.SalesOrder.UpdateDate
								GalaxyOrder.SalesOrder.SOUpdateUserID = SageOrder.SalesOrder.UpdateUserID

								'Compare list of line items
								'Add missing
								'Update changed

								Dim tx As SqlClient.SqlTransaction = Connection.BeginTransaction("SOUpdateCounter")
								Using cmd As SqlCommand = Connection.CreateCommand
									cmd.Transaction = tx

									'compare items'
									Dim removeItems As New List(Of Integer)
									For Each item As GalaxyItem In GalaxyOrder.ItemList
										' The Galaxy LineItemKey is looked up in Sage, and Sage's
										' SOLineDistKey is looked up in Galaxy below, so the two
										' keys are treated as the same value.
										Dim si As SageItem = SageOrder.GetLineItem(item.LineItemKey)
										If si Is Nothing Then
											'remove item later'
											removeItems.Add(item.LineItemKey)
											Logger.AppLogger.LogMsg(LogLevel.DEBUG, "Galaxy has extra item not on current Sage sales order {0}: {1}", New Object() {SageOrder.SalesOrder.TranNo, item.ToString})
										Else
											If item.QtyOrdered <> si.QtyOrd Then
												Logger.AppLogger.LogMsg(LogLevel.DEBUG, "Sales Order {0} item {3}: Galaxy QtyOrdered does not equal Sage QtyOrd ({1} != {2}), updating Galaxy.", New Object() {SageOrder.SalesOrder.TranNo, item.QtyOrdered, si.QtyOrd, item.ToString})
												' The row is updated before the in-memory quantity.
												' On failure the GoTo skips the add pass, and
												' because ok is False the remove pass and sales
												' order write are skipped too, ending in a rollback.
												ok = ExecuteLineItemUpdate(cmd, item.LineItemKey, si.QtyOrd, GalaxyLineItemUpdateType.QtyOrdered)
												item.QtyOrdered = si.QtyOrd
												If Not ok Then
													Logger.AppLogger.LogMsg(LogLevel.WARN, "Failed to update galaxy cart items!")
													result.SetError(ErrorCode.GalaxyDBError, "Failed to update galaxy cart items.")
													ok = False
													GoTo AFTER_UPDATE_COUNTER_CODE
												End If
											End If
										End If
									Next

' Reached after the loop finishes or through the GoTo; ok alone decides whether the add pass runs.
AFTER_UPDATE_COUNTER_CODE:
									If ok Then
										'add missing'
										For Each si As SageItem In SageOrder.ItemList
											' Only Sage lines missing from Galaxy are added, each
											' seeded with Sage's ordered and shipped quantities.
											If GalaxyOrder.ContainsLineItemKey(si.SOLineDistKey) Then
												'skip'
											Else
												Dim i As GalaxyItem = New GalaxyItem(GalaxyOrder.SalesOrder.SOKey, si.SOLineDistKey, si.QtyOrd, si.QtyShip)
												Logger.AppLogger.LogMsg(LogLevel.DEBUG, "Sales Order {0} has missing line item in cart, adding to galaxy cart: {1}", New Object() {SageOrder.SalesOrder.TranNo, i.ToString})
												ok = UpdateGalaxyItemCommand(cmd, i)
												' Added to the in-memory list so the shipment step
												' after this transaction covers the new line.
												GalaxyOrder.ItemList.Add(i)
												If Not ok Then
													Logger.AppLogger.LogMsg(LogLevel.WARN, "Failed to insert missing Galaxy line item {0}", New Object() {i.ToString})
													result.SetError(ErrorCode.GalaxyDBError, "Failed to insert missing Galaxy line item")
													ok = False
													GoTo AFTER_ADD_REMOVE
												End If
											End If
										Next
									End If

AFTER_ADD_REMOVE:

									If ok Then
										' The loop does not stop on a failed delete, but any
										' failure leaves ok False and the rollback below discards
										' every delete.
										For Each sOrLineDistKey As Integer In removeItems
											GalaxyOrder.RemoveItem(sOrLineDistKey)
											If Not DeleteGalaxyItemByKeyCommand(cmd, sOrLineDistKey) Then
												Logger.AppLogger.LogMsg(LogLevel.WARN, "Failed to remove galaxy line item with sOrLineDistKey {0}", New Object() {sOrLineDistKey})
												result.SetError(ErrorCode.GalaxyDBError, "Failed to remove galaxy line item")
												ok = False
											End If
										Next
									End If

									If ok Then
										' Writes the Galaxy sales order, which now holds the Sage
										' counters copied above.
										ok = InsertSalesOrder(cmd, GalaxyOrder.SalesOrder)
										If Not ok Then
											Logger.AppLogger.LogMsg(LogLevel.INFO, "Failed to update galaxy sales order {0} from Sage.", GalaxyOrder.SalesOrder.TranNo)
										End If
									End If

									' Commit goes through CommitOrRollback with the response. A
									' failed rollback in the Else branch is only logged, since the
									' response already holds the error.
									If (ok) Then
										'commit'
										CommitOrRollback(tx, result)
									Else
										Logger.AppLogger.LogMsg(LogLevel.WARN, "Error updating counters, undoing changes.")
										result.SetError(ErrorCode.GalaxyDBError, "Error updating galaxy sales order from Sage")
										Try
											tx.Rollback()
										Catch ex As Exception
											Logger.AppLogger.LogMsg(LogLevel.WARN, "Rollback failed: {0}", New Object() {ex.Message})
										End Try

									End If

								End Using

							End If

						End If

						' Reached with ok True either after a successful resync or when the
						' counters matched. A failed lock check or resync returns its error
						' without touching shipments.
						If (ok) Then
							Dim et As DBGalaxyShipment = Nothing
							' False means the query failed; True with Nothing means the order has
							' no open shipment and a new one is created.
							If Not LoadShipmentByOrderAndKey(Connection, GalaxyOrder.SalesOrder.SOKey, ShipmentStatus.Open, et) Then
								result.SetError(ErrorCode.GalaxyDBError, "Could not load galaxy order export ticket.")
							Else
								If et Is Nothing Then
									'new export ticket'
									result.Order = New GalaxyOrder()
									result.Order.SalesOrder = GalaxyOrder.SalesOrder
									'update extended comments as well'
									result.Order.SalesOrder.ExtComments = SageOrder.SalesOrder.ExtComments
									' The lock fields are set to exactly the values the lock check
									' accepts, so this station can open the order again.
									result.Order.SalesOrder.Locked = True
									result.Order.SalesOrder.LockedBy = station.Name
									result.Order.SalesOrder.LockedReason = ShipmentStatus.Open
									result.Order.SalesOrder.Status = SalesOrderStatus.Pending
									result.Order.Shipment = New GalaxyShipment(GalaxyOrder.SalesOrder.SOKey, ShipmentStatus.Open)
									result.Order.Shipment.Status = ShipmentStatus.Open
									'create a new export ticket for these items'
									Dim tx As SqlClient.SqlTransaction = Connection.BeginTransaction("NewExportTicket")
									Using cmd As SqlCommand = Connection.CreateCommand
										cmd.Transaction = tx
										' The shipment is inserted before its items, which are
										' built from Shipment.ShipKey.
										If Not InsertShipment(cmd, result.Order.Shipment) Then
											'failed to add a shipment - abort
											result.SetError(ErrorCode.GalaxyDBError, "Failed to create shipment")
											ok = False
										Else
											result.ClearError()
											ok = True
										End If

										If ok Then
											If Not InsertSalesOrder(cmd, result.Order.SalesOrder) Then
												result.SetError(ErrorCode.GalaxyDBError, "Error updating sales order from Sage")
												ok = False
											Else
												result.ClearError()
												ok = True
											End If
										End If

										If ok Then
											For Each i As GalaxyItem In GalaxyOrder.ItemList
												Dim si As SageItem = SageOrder.GetLineItem(i.LineItemKey)
												' A Galaxy line with no matching Sage line aborts
												' the loop, and the whole new shipment is rolled
												' back.
												If si Is Nothing Then
													result.SetError(ErrorCode.GalaxyError, "Failed to get sage item on {0}")
													ok = False
													Exit For
												Else
													' The quantity to pick comes from the Galaxy item's
													' QtyAvailableToPick, not from Sage. The Sage item
													' is kept on the shipment item.
													Dim shipItem As New GalaxyShipmentItem(result.Order.Shipment.ShipKey, si.SOLineDistKey, i.QtyAvailableToPick, si)
													'assign line item'
													shipItem.LineItem = i
													'create a shipment item for this item on the new export ticket
													If ok Then
														ok = InsertShipmentItem(cmd, shipItem)
													End If
													result.Order.Shipment.Items.Add(shipItem)
												End If

												If Not ok Then
													Exit For
												End If
											Next
										End If

										If (ok) Then
											CommitOrRollback(tx, result)
											'return this sales order response'
										Else
											result.SetError(ErrorCode.GalaxyDBError, "Error updating galaxy sales order from Sage")
											Try
												tx.Rollback()
											Catch ex As Exception
												Logger.AppLogger.LogMsg(LogLevel.WARN, "Rollback failed: {0}", New Object() {ex.Message})
											End Try
										End If

									End Using
								Else
									'open shipment exist - use them'
									result.ClearError()
									' The open shipment loaded from the database is reused instead
									' of creating another one.
									result.Order = New GalaxyOrder()
									result.Order.SalesOrder = GalaxyOrder.SalesOrder
									'update extended comments as well'
									result.Order.SalesOrder.ExtComments = SageOrder.SalesOrder.ExtComments
									result.Order.SalesOrder.Locked = True
									result.Order.SalesOrder.LockedBy = station.Name
									result.Order.SalesOrder.LockedReason = ShipmentStatus.Open
									result.Order.SalesOrder.Status = SalesOrderStatus.Pending
									result.Order.Shipment = New GalaxyShipment(et)
									result.Order.Shipment.Status = ShipmentStatus.Open

									' A Galaxy line key with no item on the open shipment gets a
									' new shipment item, inserted in the refresh transaction below.
									Dim newShipItems As New List(Of GalaxyShipmentItem)
									For Each item As GalaxyItem In GalaxyOrder.ItemList
										Dim si As SageItem = SageOrder.GetLineItem(item.LineItemKey)
										If si Is Nothing Then
											result.SetError(ErrorCode.GalaxyError, "Failed to get sage item on {0}")
											ok = False
											Exit For
										Else
											' Existing shipment items are matched by line key. A
											' line with no shipment item gets a new one, queued
											' for insert in the transaction below.
											Dim shipItem As GalaxyShipmentItem = result.Order.Shipment.GetItem(item.LineItemKey)
											If shipItem Is Nothing Then
												shipItem = New GalaxyShipmentItem(result.Order.Shipment.ShipKey, si.SOLineDistKey, item.QtyAvailableToPick, si)
												result.Order.Shipment.Items.Add(shipItem)
												newShipItems.Add(shipItem)
											End If
											' Every shipment item, old or new, gets fresh Sage
											' data, a QtyAvailableToPick from the Galaxy item, and
											' the Galaxy line itself.
											result.Order.Shipment.SetSageItem(si)
											shipItem.QtyAvailableToPick = item.QtyAvailableToPick
											result.Order.Shipment.SetLineItem(item)
										End If
									Next

									' A failed cart load sets ok False. The transaction still
									' begins, but the inserts and updates are skipped and it rolls
									' back.
									If Not LoadCartsByShipKey(Connection, result.Order.Shipment.ShipKey, result.Order.CartList) Then
										result.SetError(ErrorCode.GalaxyDBError, "Could not load galaxy order cart items.")
										ok = False
									End If

									Dim tx As SqlClient.SqlTransaction = Connection.BeginTransaction("RefreshExportTicket")
									Using cmd As SqlCommand = Connection.CreateCommand
										cmd.Transaction = tx
										' Each insert is guarded by ok, so the first failure stops
										' the remaining inserts.
										For Each shipItem As GalaxyShipmentItem In newShipItems
											If ok Then
												ok = InsertShipmentItem(cmd, shipItem)
											End If
										Next
										' The shipment status update runs only if every queued
										' insert succeeded.
										If Not ok Then
											'earlier step failed - rolled back below'
										ElseIf Not UpdateShipmentStatus(cmd, result.Order.Shipment) Then
											result.SetError(ErrorCode.GalaxyDBError, "Failed to update export ticket line items.")
											ok = False
										Else
											result.ClearError()
											ok = True
										End If

										If Not ok Then
											'skip'
										ElseIf Not InsertSalesOrder(cmd, result.Order.SalesOrder) Then
											result.SetError(ErrorCode.GalaxyDBError, "Error updating sales order from Sage")
											ok = False
										Else
											result.ClearError()
											ok = True
										End If


										If (ok) Then
											CommitOrRollback(tx, result)
										Else
											result.SetError(ErrorCode.GalaxyDBError, "Error updating galaxy export ticket and sales order from Sage")
											Try
												tx.Rollback()
											Catch ex As Exception
												Logger.AppLogger.LogMsg(LogLevel.WARN, "Rollback failed: {0}", New Object() {ex.Message})
											End Try
										End If

									End Using
								End If


							End If
						End If
					Else
						'no such order in galaxy yet - create it
						result.Order = New GalaxyOrder
						' The new Galaxy sales order is built from Sage's sales order.
						result.Order.SalesOrder = New GalaxySalesOrder(SageOrder.SalesOrder)
						result.Order.SalesOrder.Locked = True
						result.Order.SalesOrder.LockedBy = station.Name
						result.Order.SalesOrder.LockedReason = ShipmentStatus.Open
						result.Order.SalesOrder.Status = SalesOrderStatus.Pending
						result.Order.Shipment = New GalaxyShipment(result.Order.SalesOrder.SOKey, ShipmentStatus.Open)
						result.Order.Shipment.Status = ShipmentStatus.Open
						' The Boolean result is ignored here, because errors reach the caller
						' through the response.
						Call SaveShipmentAndItems(Connection, result, SageOrder)
					End If
				Else
					result.SetError(ErrorCode.GalaxyDBError, "Error retrieving sales order from Galaxy database")
				End If


			Else
				' A failed station lookup returns the error code and message carried by the
				' station.
				result.SetError(station.ErrCode, station.ErrMsg)
			End If
		End Using
		sw.Stop()
		' The client address prefixes the timing log line.
		Logger.AppLogger.LogMsg(LogLevel.DEBUG, "{0}: result={1} elapsed={2}", New Object() {ClientAddress, result.ToString, sw.ElapsedMilliseconds.ToString})
		' Set on every path, just before returning.
		result.CurrentTime = Date.Now
		Return result
	End Function

	''' <summary>
	''' Creates a new Galaxy order in one transaction: sales order row, open shipment, then one
	''' Galaxy item and one shipment item per Sage line. It writes errors into the response and
	''' appends each inserted shipment item to its shipment. Returns True only when every step
	''' succeeded.
	''' </summary>
	Private Function SaveShipmentAndItems(conn As SqlClient.SqlConnection, ByRef response As RenleTro.GalaxyTrack.FenvoVia.Core.GalaxyOrderResponse, SageOrder As RenleTro.GalaxyTrack.FenvoVia.Core.SageOrder) As Boolean
		'new order is being created'

		Dim ok As Boolean = False

		' The command below enlists in this transaction. The commit or rollback happens after the
		' Using block ends, so disposing the command does not end the transaction.
		Dim tx As SqlClient.SqlTransaction = conn.BeginTransaction("NewGalaxyOrder")
		Using cmd As SqlCommand = conn.CreateCommand
			cmd.Transaction = tx
			ok = True

			'insert sales order to galaxy'
			ok = UpdateSalesOrder(cmd, response.Order.SalesOrder)
			If Not ok Then
				response.SetError(ErrorCode.GalaxyDBError, "Failed to add sales order")
				ok = False
			Else
				response.ClearError()
			End If

			If Not response.IsError Then
				If Not InsertShipment(cmd, response.Order.Shipment) Then
					response.SetError(ErrorCode.GalaxyDBError, "Failed to create shipment")
					ok = False
				Else
					response.ClearError()
				End If
			End If

			'add all sage items to galaxy and Shipment'
			If Not response.IsError Then
				For Each i As SageItem In SageOrder.ItemList
					' Each Galaxy item takes Sage's ordered and shipped quantities. Its
					' QtyAvailableToPick then becomes the shipment item's quantity.
					Dim litem As New GalaxyItem(response.Order.SalesOrder.SOKey, i.SOLineDistKey, i.QtyOrd, i.QtyShip)
					If ok Then
						ok = UpdateGalaxyItemCommand(cmd, litem)
					End If
					' The first failed insert sets the error and exits the loop, leaving ok False
					' for the rollback below.
					If Not ok Then
						response.SetError(ErrorCode.GalaxyDBError, "Failed to create galaxy item.")
						Exit For
					Else
						'add matching item to shipment'
						Dim shipItem As New GalaxyShipmentItem(response.Order.Shipment.ShipKey, litem.LineItemKey, litem.QtyAvailableToPick, i)
						shipItem.LineItem = litem
						If ok Then
							ok = InsertShipmentItem(cmd, shipItem)
						End If
						If Not ok Then
							response.SetError(ErrorCode.GalaxyDBError, "Failed to create galaxy shipment item.")
							Exit For
						Else
							' Only items whose insert succeeded are added to the shipment returned
							' in the response.
							response.Order.Shipment.Items.Add(shipItem)
						End If
					End If
				Next
			End If

		End Using

		' A commit happens only if every insert succeeded; anything else is rolled back in full.
		If (ok) Then
			CommitOrRollback(tx, response)
		Else
			response.SetError(ErrorCode.GalaxyDBError, "Error updating galaxy sales order from Sage")
			Try
				tx.Rollback()
			Catch ex As Exception
				Logger.AppLogger.LogMsg(LogLevel.WARN, "Rollback failed: {0}", New Object() {ex.Message})
			End Try
		End If

		Return ok
	End Function

End Class
