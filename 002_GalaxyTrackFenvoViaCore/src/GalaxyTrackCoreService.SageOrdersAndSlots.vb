' Reads sales orders, shipping method codes, bill-to and ship-to addresses, and warehouse slot
' locations from SQL Server into the service's result objects. Each method runs one parameterized
' query on a connection the caller supplies and leaves open, and maps reader columns through
' SqlConnectionManager helpers that substitute a default for missing values. Each sets its ByRef
' result before querying. A method returns True when the query completes and False when an
' exception is caught and logged, so callers must also inspect the result object to tell "found"
' from "empty".
Imports System.Data.SqlClient

Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Partial Public Class GalaxyTrackCoreService
    Implements RenleTro.GalaxyTrack.FenvoVia.Core.ICoreService

#Region "SAGE"

    ''' <summary>
    ''' One reader row arrives per order line. The header is built from the first row and every row,
    ''' the first included, adds one SageItem. Three rows give one order with three items. When no
    ''' row matches, order stays Nothing while the function still returns True, so callers must
    ''' check both.
    ''' </summary>
    Private Shared Function TryLoadSageOrder(ByVal connection As SqlConnection, ByVal tranNo As String, ByRef order As SageOrder) As Boolean
        Dim rt = False
        ' The configured catalog name is wrapped in square brackets and substituted for the {0}
        ' placeholder of the GetOrderInfo template. It cannot be passed as a SQL parameter because
        ' it is part of the query text.
        Dim sdb = "[" + App.Configuration.SQLGalaxyTrackInitialCatalog + "]"
        Dim cmds = String.Format(SageSQL.GetOrderInfo, sdb)
        order = Nothing

        Try
            Using cmd As SqlCommand = connection.CreateCommand()
                cmd.CommandText = cmds
                cmd.Parameters.AddWithValue("@pSOTranNo", tranNo)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        ' Header columns from later rows are never read, so the order header
                        ' reflects only the first row returned.
                        If order Is Nothing Then
                            order = New SageOrder
                            With order.SalesOrder
                                .SOKey = SqlConnectionManager.GetIntegerValue(dr("SOKey"), 0)
                                .TranDate = SqlConnectionManager.GetDateValue(dr("TranDate"), DateTime.MinValue)
                                .TranNo = SqlConnectionManager.GetStringValue(dr("TranNo"), Nothing, True)
                                .TranCmnt = SqlConnectionManager.GetStringValue(dr("TranCmnt"), Nothing, True)
                                .dfltShipPriority = SqlConnectionManager.GetIntegerValue(dr("dfltShipPriority"), 0)
                                .dfltShipToAddrKey = SqlConnectionManager.GetIntegerValue(dr("dfltShipToAddrKey"), 0)
                                .dfltShipDate = SqlConnectionManager.GetDateValue(dr("dfltShipDate"), DateTime.MinValue)
                                .Status = SqlConnectionManager.GetIntegerValue(dr("Status"), 0)
                                .ShipMethodId = SqlConnectionManager.GetStringValue(dr("ShipMethodId"), Nothing, True)
                                .UpdateCounter = SqlConnectionManager.GetIntegerValue(dr("UpdateCounter"), 0)
                                .UpdateDate = SqlConnectionManager.GetDateValue(dr("UpdateDate"), DateTime.MinValue)
                                .UpdateUserID = SqlConnectionManager.GetStringValue(dr("UpdateUserID"), Nothing, True)
                                ' UserFld4 is the one header field that defaults to an empty
                                ' string rather than Nothing.
                                .UserFld4 = SqlConnectionManager.GetStringValue(dr("UserFld4"), "", True)
                                .CustPONo = SqlConnectionManager.GetStringValue(dr("CustPONo"), Nothing, True)
                                .CustID = SqlConnectionManager.GetStringValue(dr("CustID"), Nothing, True)
                                .CustKey = SqlConnectionManager.GetIntegerValue(dr("CustKey"), 0)
                                .CustName = SqlConnectionManager.GetStringValue(dr("CustName"), Nothing, True)
                            End With
                        End If

                        Dim sageItem = New SageItem
                        With sageItem
                            .Description = SqlConnectionManager.GetStringValue(dr("IMItemDesc"), Nothing, True)
                            .ItemID = SqlConnectionManager.GetStringValue(dr("ItemID"), Nothing, True)
                            .QtyOnBO = SqlConnectionManager.GetDecimalValue(dr("QtyOnBO"), Decimal.Zero)
                            .QtyOpenToShip = SqlConnectionManager.GetDecimalValue(dr("QtyOpenToShip"), Decimal.Zero)
                            .QtyOrd = SqlConnectionManager.GetDecimalValue(dr("QtyOrd"), Decimal.Zero)
                            .QtyShip = SqlConnectionManager.GetDecimalValue(dr("QtyShip"), Decimal.Zero)
                            .UnitMeasID = SqlConnectionManager.GetStringValue(dr("UnitMeasID"), Nothing, True)
                            .UPC = SqlConnectionManager.GetStringValue(dr("UPC"), Nothing, True)
                            .SOLineDistKey = SqlConnectionManager.GetIntegerValue(dr("SOLineDistKey"), 0)
                            .SOLineNo = SqlConnectionManager.GetIntegerValue(dr("SOLineNo"), 0)
                            .ExtCmnt = SqlConnectionManager.GetStringValue(dr("ExtCmnt"), Nothing, True)
                            .CustItemNo = SqlConnectionManager.GetStringValue(dr("CustItemNo"), Nothing, True)
                            .CustItemDesc = SqlConnectionManager.GetStringValue(dr("CustItemDesc"), Nothing, True)
                            .QtyOnHand = SqlConnectionManager.GetDecimalValue(dr("QtyOnHand"), Decimal.Zero)
                            .QtyAvailable = SqlConnectionManager.GetDecimalValue(dr("QtyAvailable"), Decimal.Zero)
                            .BinLocation = SqlConnectionManager.GetStringValue(dr("BinLoc"), Nothing, True)
                        End With
                        order.ItemList.Add(sageItem)
                    End While
                End Using
            End Using

            ' This is reached even when the reader returned no rows.
            rt = True
        Catch ex As Exception
            ' If the failure happens partway through the rows, order keeps the header and whatever
            ' items were added before the exception, even though False is returned.
            rt = False
            AppLogger.LogMsg(LogLevel.Error, "GetOrderInfo: {0}", ex)
        End Try

        Return rt
    End Function

    ''' <summary>
    ''' Collects the ShipMethodId of each row in reader order. Duplicates are kept, and a null
    ''' column adds a Nothing entry. On failure, codes holds the entries read before the exception,
    ''' so a partial list comes with a False result.
    ''' </summary>
    Private Shared Function TryLoadCodes(ByVal connection As SqlConnection, ByVal soKey As Integer, ByRef codes As List(Of String)) As Boolean
        Dim rt = False
        codes = New List(Of String)

        Try
            Using cmd As SqlCommand = connection.CreateCommand()
                cmd.CommandText = SageSQL.GetShippingMethods
                cmd.Parameters.AddWithValue("@pSOKey", soKey)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        Dim obj = SqlConnectionManager.GetStringValue(dr("ShipMethodId"), Nothing, True)
                        codes.Add(obj)
                    End While
                End Using
            End Using

            rt = True
        Catch ex As Exception
            rt = False
            AppLogger.LogMsg(LogLevel.Error, "GetShippingMethods: {0}", ex)
        End Try

        Return rt
    End Function

    ''' <summary>
    ''' This is an instance method, unlike the other loaders in this region. The response starts in
    ''' an error state, and that error is cleared only after the reader finishes without throwing.
    ''' </summary>
    Private Function TryLoadBillToShipToAddress(ByVal connection As SqlConnection, ByVal tranNo As String, ByRef response As BillToShipToAddressResponse) As Boolean
        Dim rt = False
        response = New BillToShipToAddressResponse(ErrorCode.General, "ERR_GETSHIPMETHODSFAIL")

        Try
            Using cmd As SqlCommand = connection.CreateCommand()
                cmd.CommandText = SageSQL.GetAddressBySystemId
                ' The transaction number is left-padded with zeros to ten characters, so "123" is
                ' sent as "0000000123". A longer value is sent unchanged. A Nothing tranNo throws
                ' here, inside the Try, and ends as a False result.
                cmd.Parameters.AddWithValue("@pSOTranNo", tranNo.PadLeft(10, "0"c))
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' Only the first row is used. With no row, both addresses stay unset, yet the
                    ' error is still cleared below and True is returned.
                    If dr.Read() Then
                        response.BillToAddress = New SageAddress
                        With response.BillToAddress
                            .AddrName = SqlConnectionManager.GetStringValue(dr("BillAddrName"), Nothing, True)
                            .AddrLine1 = SqlConnectionManager.GetStringValue(dr("BillAddr1"), Nothing, True)
                            .AddrLine2 = SqlConnectionManager.GetStringValue(dr("BillAddr2"), Nothing, True)
                            .AddrLine3 = SqlConnectionManager.GetStringValue(dr("BillAddr3"), Nothing, True)
                            .AddrLine4 = SqlConnectionManager.GetStringValue(dr("BillAddr4"), Nothing, True)
                            .AddrLine5 = SqlConnectionManager.GetStringValue(dr("BillAddr5"), Nothing, True)
                            .City = SqlConnectionManager.GetStringValue(dr("BillCity"), Nothing, True)
                            .StateID = SqlConnectionManager.GetStringValue(dr("BillStateID"), Nothing, True)
                            .PostalCode = SqlConnectionManager.GetStringValue(dr("BillPostalCode"), Nothing, True)
                            .CountryID = SqlConnectionManager.GetStringValue(dr("BillCountryID"), Nothing, True)
                            ' The residential flag defaults to False when the column is null.
                            .IsResidential = SqlConnectionManager.GetBooleanValue(dr("BillResidentialAddr"), False)
                        End With

                        response.ShipToAddress = New SageAddress
                        With response.ShipToAddress
                            .AddrName = SqlConnectionManager.GetStringValue(dr("ShipAddrName"), Nothing, True)
                            .AddrLine1 = SqlConnectionManager.GetStringValue(dr("ShipAddr1"), Nothing, True)
                            .AddrLine2 = SqlConnectionManager.GetStringValue(dr("ShipAddr2"), Nothing, True)
                            .AddrLine3 = SqlConnectionManager.GetStringValue(dr("ShipAddr3"), Nothing, True)
                            .AddrLine4 = SqlConnectionManager.GetStringValue(dr("ShipAddr4"), Nothing, True)
                            .AddrLine5 = SqlConnectionManager.GetStringValue(dr("ShipAddr5"), Nothing, True)
                            .City = SqlConnectionManager.GetStringValue(dr("ShipCity"), Nothing, True)
                            .StateID = SqlConnectionManager.GetStringValue(dr("ShipStateID"), Nothing, True)
                            .PostalCode = SqlConnectionManager.GetStringValue(dr("ShipPostalCode"), Nothing, True)
                            .CountryID = SqlConnectionManager.GetStringValue(dr("ShipCountryID"), Nothing, True)
                            .IsResidential = SqlConnectionManager.GetBooleanValue(dr("ShipResidentialAddr"), False)
                        End With
                    End If
                End Using
            End Using

            ' The error is cleared only once the reader has closed without an exception. Any
            ' exception skips this step and leaves the initial error in place.
            response.ClearError()
            rt = True
        Catch ex As Exception
            rt = False
            AppLogger.LogMsg(LogLevel.Error, "GetAddressbySystemId : {0}", ex)
        End Try

        Return rt
    End Function

#End Region

#Region "MATERIAL HANDLING SYSTEM"

    ''' <summary>
    ''' Success and "found" are reported separately. The result is True whenever the reader opens.
    ''' slotResponse carries the outcome: a cleared error with SlotLoc set, NotFound when no row
    ''' matched, or Sql with the exception message on failure.
    ''' </summary>
    Friend Shared Function TryLoadSlotLocation(ByVal sc As SqlConnection, ByVal slotID As String, ByRef slotResponse As IMS.SlotLocationResponse) As Boolean
        Dim rt As Boolean = False

        Dim cmdSQL As String = IMS.SqlStatements.GetSlotLocation
        slotResponse = New IMS.SlotLocationResponse(ErrorCode.General, "ERR_SLOTLOCATION")
        Try
            Using cmd = New SqlClient.SqlCommand(cmdSQL, sc)
                ' The parameter is built through the shared helper with a length argument of 10
                ' and False as its last argument, rather than with AddWithValue as the Sage
                ' loaders do.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@pSlotID", slotID, 10, False))

                Using rdr = cmd.ExecuteReader()
                    ' The flag is set before Read, so a query that matches no slot still returns
                    ' True.
                    rt = True
                    If rdr.Read() Then
                        slotResponse.ClearError()
                        ' Every field of the slot defaults to String.Empty rather than Nothing, so
                        ' callers can read them without null checks.
                        slotResponse.SlotLoc = New IMS.SlotLocation
                        With slotResponse.SlotLoc
                            .SlotID = SqlConnectionManager.GetStringValue(rdr("SlotId"), String.Empty, True)
                            .Section = SqlConnectionManager.GetStringValue(rdr("Section"), String.Empty, True)
                            .Row = SqlConnectionManager.GetStringValue(rdr("Row"), String.Empty, True)
                            .Slot = SqlConnectionManager.GetStringValue(rdr("Slot"), String.Empty, True)
                            .Level = SqlConnectionManager.GetStringValue(rdr("Level"), String.Empty, True)
                            .SlotType = SqlConnectionManager.GetStringValue(rdr("SlotType"), String.Empty, True)
                        End With
                    Else
                        ' NotFound distinguishes a missing slot from a query failure, which the
                        ' catch block reports as Sql.
                        slotResponse.SetError(ErrorCode.NotFound, "ERR_NO_SLOTLOCATION")
                    End If
                End Using
            End Using
        Catch ex As Exception
            rt = False
            ' The exception message replaces the initial general error. Even if a row had been
            ' read and the error cleared, a later exception resets the code to Sql and the
            ' function returns False.
            slotResponse.SetError(ErrorCode.Sql, ex.Message)
            ' The requested slot ID is included in the log entry so the failing lookup can be
            ' identified.
            AppLogger.LogMsg(LogLevel.Error, String.Format("GetSlotLocation(2) Error Getting SlotID[{0}] {1}", slotID, ex))

        End Try

        Return rt

    End Function

#End Region

End Class
