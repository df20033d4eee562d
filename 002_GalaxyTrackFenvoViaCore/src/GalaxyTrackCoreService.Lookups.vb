' Serves lookup requests from stations: bill-to and ship-to addresses, order hold status, items by
' UPC, available quantities, slot locations, and user activity logging. Each request turns the
' caller's auth token into a StationMaster first. It then opens a connection built from a
' GlobalFunctions connection string, either Sage 500 or GalaxyTrack, and hands that connection and
' the response to a helper that fills it in. Responses start as ErrorCode.Unknown, and the error
' is cleared only when the station check succeeds. Every request that returns normally logs its
' elapsed milliseconds with a masked token and stamps CurrentTime on the response.
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports RenleTro.Logger
Imports RenleTro.WWUtilities
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports Westwind.Utilities
Imports RenleTro
Imports System.Runtime.Remoting.Messaging
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports RenleTro.GalaxyTrack.FenvoVia.Core.XPO

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService


    ''' <summary>
    ''' Reads the addresses for a sales order number from the Sage 500 database through
    ''' TryLoadBillToShipToAddress. The error is cleared only when that loader returns True. On
    ''' False, the response keeps whatever error it then holds, which starts as ErrorCode.Unknown.
    ''' </summary>
    Public Function GetBillToShipToAddressesBySalesOrder(AuthToken As String, SalesOrderNo As String) As BillToShipToAddressResponse Implements ICoreService.GetBillToShipToAddressesBySalesOrder
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New BillToShipToAddressResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        If TryGetStation(AuthToken, thisStationMaster) Then
            Using conn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                If OpenConnection(conn, "") Then
                    If TryLoadBillToShipToAddress(conn, SalesOrderNo, res) Then
                        res.ClearError()
                    End If
                Else
                    res.SetError(ErrorCode.DatabaseConnectionError)
                End If
            End Using
        Else
            ' The failure path reads ErrCode and ErrMsg from the station object. TryGetStation
            ' must therefore hand back a non-Nothing StationMaster even when it fails, or this
            ' line throws a NullReferenceException.
            res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
        End If

        sw.Stop()
        ' Only the last four characters of the token reach the log, through MaskAuthToken.
        AppLogger.LogMsg(LogLevel.Info, "GetBillToShipToAddressesBySalesOrder({0}, {1}) - {2}", ClientAddress, MaskAuthToken(AuthToken), sw.ElapsedMilliseconds.ToString)
        ' CurrentTime is set on every path, failures included, so the client always gets the
        ' server's time with the response.
        res.CurrentTime = DateTime.Now
        Return res
    End Function

    ''' <summary>
    ''' Follows the same flow as the address lookup, but calls GetHoldStatus and keys the order by
    ''' the integer SOKey instead of the sales order number.
    ''' </summary>
    Public Function CheckOrderHoldStatus(AuthToken As String, SOKey As Integer) As HoldStatusResponse Implements ICoreService.CheckOrderHoldStatus
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New HoldStatusResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        If TryGetStation(AuthToken, thisStationMaster) Then
            Using conn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                If OpenConnection(conn, "") Then
                    If GetHoldStatus(conn, SOKey, res) Then
                        res.ClearError()
                    End If
                Else
                    res.SetError(ErrorCode.DatabaseConnectionError)
                End If
            End Using
        Else
            res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
        End If

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, "CheckOrderHoldStatus({0}, {1}) - {2}", ClientAddress, MaskAuthToken(AuthToken), sw.ElapsedMilliseconds.ToString)
        res.CurrentTime = DateTime.Now
        Return res

    End Function

    ''' <summary>
    ''' The IMS variant runs both the station check and the item read on the one GalaxyTrack
    ''' connection and passes True to TryReadItem. LookupItemByUPC instead reads from Sage 500 and
    ''' passes False.
    ''' </summary>
    Public Function LookupItemByUPC_IMS(AuthToken As String, ItemUPC As String) As ItemResponse Implements ICoreService.LookupItemByUPC_IMS
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New ItemResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        Using GalaxySubConnection As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(GalaxySubConnection, "") Then
                thisStationMaster = GetStationMaster(GalaxySubConnection, AuthToken)
                ' If GetStationMaster returns Nothing, neither branch runs and the response keeps
                ' the ErrorCode.Unknown it was built with.
                If thisStationMaster IsNot Nothing Then
                    If thisStationMaster.IsError Then
                        res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
                    Else
                        ' The event label is the same as the one LookupItemByUPC uses, so
                        ' listeners cannot tell the two calls apart by label.
                        RaiseEvent ClientTransactionReceived(thisStationMaster, "LookupItemByUPC()")
                        res.ClearError()
                    End If
                End If
            Else ' no db connection
                res.SetError(ErrorCode.DatabaseConnectionError, "Connection to GalaxySubKey fail to connect")
            End If
            ' This check runs whether or not the connection opened. When the open failed, the
            ' error set above is what stops the item read.
            If res.IsError = False Then
                TryReadItem(GalaxySubConnection, ItemUPC, res, True)
            End If
        End Using
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, "LookupItemByUPC_IMS({0}, {1}, {2}) - {3}", ClientAddress, MaskAuthToken(AuthToken), ItemUPC, sw.ElapsedMilliseconds.ToString)
        res.CurrentTime = DateTime.Now
        Return res

    End Function

    Public Function LookupItemByUPC(AuthToken As String, ItemUPC As String) As ItemResponse Implements ICoreService.LookupItemByUPC
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New ItemResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        Using GalaxySubConnection As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(GalaxySubConnection, "") Then
                thisStationMaster = GetStationMaster(GalaxySubConnection, AuthToken)
                If thisStationMaster IsNot Nothing Then
                    If thisStationMaster.IsError Then
                        res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
                    Else
                        RaiseEvent ClientTransactionReceived(thisStationMaster, "LookupItemByUPC()")
                        res.ClearError()
                    End If
                End If
            Else ' no db connection
                res.SetError(ErrorCode.DatabaseConnectionError, "Connection to GalaxySubKey fail to connect")
            End If
            If res.IsError = False Then
                ' The Sage 500 connection is nested inside the GalaxyTrack one, so both stay open
                ' during the read. Its failure message names OrderKey, which lets the two
                ' connection failures be told apart.
                Using orderConn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                    If OpenConnection(orderConn, "") Then
                        TryReadItem(orderConn, ItemUPC, res, False)
                    Else
                        res.SetError(ErrorCode.DatabaseConnectionError, "Connection to OrderKey Fail to connect")
                    End If
                End Using
            End If
        End Using
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, "LookupItemByUPC({0}, {1}, {2}) - {3}", ClientAddress, MaskAuthToken(AuthToken), ItemUPC, sw.ElapsedMilliseconds.ToString)
        res.CurrentTime = DateTime.Now
        Return res
    End Function

    ''' <summary>
    ''' The second connection uses the same GalaxyTrack connection string as the station check, so
    ''' two connections to one database are open at once.
    ''' </summary>
    Public Function CheckAvailableIMSQty(AuthToken As String, GSI As GalaxyShipmentItem) As IMSQtyResponse Implements ICoreService.CheckAvailableIMSQty
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New IMSQtyResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing
        Dim ok As Integer = 0

        Using GalaxySubConnection As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(GalaxySubConnection, "") Then
                thisStationMaster = GetStationMaster(GalaxySubConnection, AuthToken)
                If thisStationMaster IsNot Nothing Then
                    If thisStationMaster.IsError Then
                        res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
                    Else
                        RaiseEvent ClientTransactionReceived(thisStationMaster, "CheckAvailableIMSQty()")
                        res.ClearError()
                    End If
                End If
            Else ' no db connection
                res.SetError(ErrorCode.DatabaseConnectionError, "Connection to GalaxySubKey fail to connect")
            End If
            If res.IsError = False Then
                Using orderConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                    If OpenConnection(orderConn, "") Then
                        ' The response returned by ReadAvailableQty replaces res, so its error
                        ' state is what gets logged, stamped and returned.
                        res = ReadAvailableQty(orderConn, GSI, res)
                    Else
                        res.SetError(ErrorCode.DatabaseConnectionError, "Connection to GalaxySubKey fail to connect")
                    End If
                End Using
            End If
        End Using

        If ok = 0 Then
            res.ErrMsg = res.ErrMsg
        End If
        sw.Stop()
        ' GSI is dereferenced here on every path that reaches the log. A Nothing GSI therefore
        ' throws even when authentication already failed.
        AppLogger.LogMsg(LogLevel.Info, "CheckAvailableIMSQty({0}, {1}, {2}, {3}) - {4}", ClientAddress, MaskAuthToken(AuthToken), GSI.ItemID, GSI.PickedFromSlotLocation, sw.ElapsedMilliseconds.ToString)
        res.CurrentTime = DateTime.Now
        Return res
    End Function

    ''' <summary>
    ''' The slot lookup reuses the connection that validated the station instead of opening a second
    ''' one.
    ''' </summary>
    Public Function LookupBINLocationBySlotID(AuthToken As String, SlotID As String) As SlotLocationResponse Implements ICoreService.LookupBINLocationBySlotID
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New SlotLocationResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        Using GalaxySubConnection As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(GalaxySubConnection, "") Then
                thisStationMaster = GetStationMaster(GalaxySubConnection, AuthToken)
                If thisStationMaster IsNot Nothing Then
                    If thisStationMaster.IsError Then
                        res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
                    Else
                        RaiseEvent ClientTransactionReceived(thisStationMaster, "LookupBINLocation()")
                        res.ClearError()
                    End If
                End If
            Else ' no db connection
                res.SetError(ErrorCode.DatabaseConnectionError, "Connection to GalaxySubKey fail to connect")
            End If
            If res.IsError = False Then
                TryLoadSlotLocation(GalaxySubConnection, SlotID, res)
            End If
        End Using

        sw.Stop()
        ' The message is formatted up front with String.Format, and the elapsed milliseconds are
        ' passed as a number rather than a string.
        AppLogger.LogMsg(LogLevel.Info, String.Format("LookupBINLocationBySlotID({0}, {1}, {2}) - {3}", ClientAddress, MaskAuthToken(AuthToken), SlotID, sw.ElapsedMilliseconds))
        res.CurrentTime = DateTime.Now
        Return res
    End Function

    ''' <summary>
    ''' The service contract delegates to the shared implementation, so other code in the assembly
    ''' can apply an activity without a service instance.
    ''' </summary>
    Public Function LogActivity(AuthToken As String, Act As UserActivity) As CoreResponse Implements ICoreService.LogActivity
        Return ApplyUserActivity(AuthToken, Act)
    End Function

    ''' <summary>
    ''' Because this method is Shared, the events it raises and GetClientAddress must be Shared
    ''' members as well. It authenticates, stamps the station name, runs side effects for the
    ''' activity type, and then records the activity.
    ''' </summary>
    Friend Shared Function ApplyUserActivity(authToken As String, activity As UserActivity) As CoreResponse
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim res As New CoreResponse(ErrorCode.Unknown)
        Dim thisStationMaster As StationMaster = Nothing

        Dim verifyPartner As Boolean = False
        Using GalaxySubConnection As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' The connection is passed in unopened, and every later database call in this method
            ' reuses it.
            If TryGetStationOnConnection(GalaxySubConnection, authToken, thisStationMaster) Then
                res.ClearError()
            Else
                res.SetError(thisStationMaster.ErrCode, thisStationMaster.ErrMsg)
            End If
            If Not res.IsError Then
                ' The station name is copied onto the activity before the insert, so the recorded
                ' row names the station the request came from.
                activity.StationName = thisStationMaster.Name
                Select Case activity.Activity
                    Case UserActivity.ActivityType.LogIn
                        ' A positive UserLoggedIn means the station is occupied. For example, with
                        ' UserLoggedIn 7, a login by UserId 7 passes as a re-login, while UserId 9
                        ' is rejected. Values of 0 or -1 let anyone log in.
                        If thisStationMaster.UserLoggedIn > 0 Then
                            If thisStationMaster.UserLoggedIn <> activity.UserId Then
                                res.SetError(ErrorCode.SystemError, "This Station is in used by another user. Please ask the user to logout or use other station")
                                ' A rejected login returns here, before InsertUserActivity, so it
                                ' is not recorded as an activity.
                                sw.Stop()
                                AppLogger.LogMsg(LogLevel.Info, String.Format("LogActivity({0}, {1}) - {2}", ClientAddress, MaskAuthToken(authToken), 2))
                                res.CurrentTime = DateTime.Now
                                Return res
                            End If
                        End If

                        SetUserLoggedInStatus(GalaxySubConnection, authToken, activity.UserId)
                        ' The station is reloaded after the update so that ClientConnectionChanged
                        ' carries the new logged-in user rather than the stale copy.
                        thisStationMaster = GetStationMaster(GalaxySubConnection, authToken)
                        RaiseEvent ClientConnectionChanged(thisStationMaster, True)

                    Case UserActivity.ActivityType.BillandShip
                        AppLogger.LogMsg(LogLevel.Info, "auth token {0} imsauth {1}", MaskAuthToken(thisStationMaster.AuthToken), MaskAuthToken(thisStationMaster.IMSAuthToken))
                        ' When both tokens are present, only a flag is set, and that flag changes
                        ' the success message below. Otherwise the station's user is set to -1,
                        ' which the LogIn guard treats as a free station, and
                        ' ClientConnectionChanged is raised.
                        If (thisStationMaster.AuthToken IsNot Nothing And thisStationMaster.IMSAuthToken IsNot Nothing) Then
                            verifyPartner = True
                        Else
                            SetUserLoggedInStatus(GalaxySubConnection, authToken, -1)
                            RaiseEvent ClientConnectionChanged(thisStationMaster, True)
                        End If


                    ' This case compares against a value from Audits rather than
                    ' UserActivity.ActivityType. It stores the pack slip and raises
                    ' PackSlipPrinted with no sender. Activity types that match no case go
                    ' straight to the insert.
                    Case Audits.PackSlipLogged
                        Dim newPackSlip As New EmailManager.PackSlipLog(activity.ActivityTime, activity.CustID, activity.SalesOrder, activity.Data)
                        InsertPackSlipLog(GalaxySubConnection, newPackSlip)
                        RaiseEvent PackSlipPrinted(Nothing, New EmailManager.PackSlipEventArgs(newPackSlip))

                End Select

                ' Every activity that reaches this point is recorded, including those already
                ' handled by a case above.
                If InsertUserActivity(GalaxySubConnection, activity) Then
                    If verifyPartner Then
                        ' A verified partner gets ErrorCode.Success plus a message instead of
                        ' ClearError. The client sees a success code together with the "Verify SIT
                        ' Partner" text as its cue.
                        res.SetError(ErrorCode.Success, "Verify SIT Partner")
                    Else
                        res.ClearError()
                    End If

                Else
                    res.SetError(ErrorCode.DatabaseConnectionError, "Something goes wrong with the activity log")
                End If
            End If
        End Using
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, String.Format("LogActivity({0}, {1}) - {2}", ClientAddress, MaskAuthToken(authToken), 2))
        res.CurrentTime = DateTime.Now
        Return res
    End Function

    ''' <summary>
    ''' Nothing or an empty token is returned unchanged. A token of four characters or fewer, such
    ''' as "abc", becomes "****". Longer tokens keep their last four characters, so "abcdef1234"
    ''' becomes "****1234".
    ''' </summary>
    Private Shared Function MaskAuthToken(token As String) As String
        If String.IsNullOrEmpty(token) Then
            Return token
        End If
        If token.Length <= 4 Then
            Return "****"
        End If
        Return "****" & token.Substring(token.Length - 4)
    End Function
End Class
