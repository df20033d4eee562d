' Static data-access helpers for the service: they add, edit and delete users and customer email
' records, and they read sales orders by combining Sage data with GalaxyTrack records. Most
' methods open their own SqlConnection through OpenConnection and run a parameterized command.
' Write methods return True only when exactly one row is affected. Read methods return a response
' message built with ErrorCode.NotSet and then settled by SetError or ClearError. GetSalesOrders
' runs in two phases: the Sage headers are read first, and the GalaxyTrack database is opened only
' when that read left no error.
Imports System.Data.SqlClient
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Data
Imports System.ServiceModel


Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region " Functions "

    ''' <summary>
    ''' Updates every editable user column, keyed on UserID. A UserID that matches no row updates
    ''' nothing and returns False. So does a connection that fails to open, because Success keeps
    ''' its initial False.
    ''' </summary>
    Friend Shared Function EditUser(ByVal User As UserRecord) As Boolean

        Dim Success As Boolean = False

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                Try

                    Using cmd As SqlCommand = conn.CreateCommand()
                        cmd.CommandText = "UPDATE Users SET UserName = @UserName, UserPin = @UserPin, Active = @Active, AdminLevel = @AdminLevel WHERE UserID = @UserID"
                        cmd.Parameters.AddWithValue("@UserName", User.UserName)
                        cmd.Parameters.AddWithValue("@UserPin", User.UserPin)
                        cmd.Parameters.AddWithValue("@Active", User.Active)
                        cmd.Parameters.AddWithValue("@AdminLevel", User.AdminLevel)
                        cmd.Parameters.AddWithValue("@UserID", User.UserID)

                        ' Only a count of exactly 1 is success. Both 0 (no such user) and any
                        ' count above 1 give False, even though in the second case the update has
                        ' already been applied.
                        Success = (cmd.ExecuteNonQuery() = 1)
                    End Using

                Catch ex As Exception
                    Success = False
                    ' Only ex.Message is logged, so the stack trace is lost. The method returns
                    ' False without rethrowing.
                    AppLogger.LogMsg(LogLevel.Error, "DELEditUser: {0}", ex.Message)

                End Try

            End If

        End Using

        Return Success

    End Function
    ''' <summary>
    ''' UserID is not in the column list, so its value comes from the table's own definition rather
    ''' than from the record. The table name comes from UserRecord.TABLE_NAME, while the columns are
    ''' written out literally here.
    ''' </summary>
    Friend Shared Function AddUser(ByVal User As UserRecord) As Boolean

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                Try

                    Using cmd As New SqlCommand("INSERT INTO " & UserRecord.TABLE_NAME & "(UserName, UserPin, Active, AdminLevel) " _
                                       & "VALUES (@UserName, @UserPin, @Active, @AdminLevel)", conn)

                        cmd.Parameters.AddWithValue("@UserName", User.UserName)
                        cmd.Parameters.AddWithValue("@UserPin", User.UserPin)
                        cmd.Parameters.AddWithValue("@Active", User.Active)
                        cmd.Parameters.AddWithValue("@AdminLevel", User.AdminLevel)

                        ' Returning inside the Using blocks still disposes the command and the
                        ' connection.
                        Return (cmd.ExecuteNonQuery() = 1)
                    End Using

                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, "Error in DELAddUser: {0}", ex.Message)

                End Try

            End If


        End Using

        ' Reached only when the connection failed to open or an exception was caught and logged.
        Return False

    End Function

    ''' <summary>
    ''' Only User.UserID is read. The other fields of the record play no part in which row is
    ''' deleted.
    ''' </summary>
    Friend Shared Function DeleteUser(ByVal User As UserRecord) As Boolean

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                Try
                    Using cmd As New SqlCommand("DELETE FROM Users WHERE UserID = @UserID", conn)
                        cmd.Parameters.Add(New SqlClient.SqlParameter("@UserID", User.UserID))

                        ' As with the other writes, a missing UserID gives 0 rows affected and so
                        ' returns False, not an error.
                        Return (cmd.ExecuteNonQuery() = 1)
                    End Using
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, "Error in DELDELETEUser: {0}", ex.Message)
                End Try


            End If


        End Using

        Return False

    End Function


    ''' <summary>
    ''' GetAllCustomerEmail fills msg.CustEmailList using the connection opened here. Its Boolean
    ''' result decides between the read-failure error and a cleared error.
    ''' </summary>
    Friend Shared Function GetCustomerEmailList() As CustomerEmailListResponse

        Dim sw = Stopwatch.StartNew()
        ' The placeholder text never reaches a caller. Every branch below ends in either SetError
        ' or ClearError.
        Dim msg As New CustomerEmailListResponse(ErrorCode.NotSet, "Delete Me")

        Using Conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(Conn, "") Then
                If Not GetAllCustomerEmail(Conn, msg.CustEmailList) Then
                    msg.SetError(ErrorCode.DatabaseFailure, "Unable to read customer email information")
                Else
                    msg.ClearError()
                End If
            Else
                msg.SetError(ErrorCode.DatabaseFailure, "Unable to connect to the database.")
            End If
        End Using

        sw.Stop()

        ' The timing is logged on every path, so failed calls also appear in the performance log.
        AppLogger.LogMsg(LogLevel.Performance, "getCustomerEmails completed in {0}", sw.ElapsedMilliseconds.ToString)

        Return msg

    End Function

    ''' <summary>
    ''' Inserts a new customer email row, with parameters built by
    ''' SqlConnectionManager.AsSqlParameter from the record's PROP_ name constants. CreatedDate is
    ''' taken from the record, while LastProcessed is always written as NULL on insert.
    ''' </summary>
    Friend Shared Function InsertCustomerEmail(ByVal email As CustomerEmailRecord) As Boolean

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                Try
                    Using cmd As New SqlCommand("INSERT INTO " & CustomerEmailRecord.TABLE_NAME & "(CustID, CustName, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, Subject, TextBody, CreatedDate, LastProcessed ) " _
                                         & "VALUES (@CustID, @CustName, @EmailAddresses, @CCEmailAddresses, @ReplyToEmailAddress, @Subject, @TextBody, @CreatedDate, @LastProcessed )", conn)
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CUST_ID, email.CustID, 50, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CUST_NAME, email.CustName, 500, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_EMAIL_ADDRESSES, email.EmailAddresses, 500, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CC_EMAIL_ADDRESSES, email.CCEmailAddresses, 500, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_REPLY_TO_EMAIL_ADDRESS, email.ReplyToEmailAddress, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_SUBJECT, email.Subject, 200, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_TEXT_BODY, email.TextBody, 2048, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CREATED_DATE, email.CreatedDate, False))
                        cmd.Parameters.AddWithValue("@" & CustomerEmailRecord.PROP_LAST_PROCESSED, DBNull.Value)

                        Return (cmd.ExecuteNonQuery() = 1)
                    End Using

                Catch ex As Exception
                    ' Here the whole exception is formatted into the message. EditUser and
                    ' StoreCustomerEmail log only ex.Message.
                    AppLogger.LogMsg(LogLevel.Error, String.Format("Error in DELAddNewCustomerEmailRecord(): {0}", ex))

                End Try
            End If

        End Using
        Return False
    End Function


    ''' <summary>
    ''' Updates the row whose CustID matches. CreatedDate is absent from the SET list, so it keeps
    ''' the value stored at insert time. LastProcessed is overwritten with the server's local
    ''' DateTime.Now on every call.
    ''' </summary>
    Friend Shared Function StoreCustomerEmail(ByVal email As CustomerEmailRecord) As Boolean
        Dim Success As Boolean = False

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                Try

                    Using cmd As SqlCommand = conn.CreateCommand()
                        cmd.CommandText = "UPDATE " & CustomerEmailRecord.TABLE_NAME & " SET CustName = @CustName, EmailAddresses = @EmailAddresses, CCEmailAddresses = @CCEmailAddresses, ReplyToEmailAddress = @ReplyToEmailAddress, " _
                                             & "Subject = @Subject, TextBody = @TextBody, LastProcessed = @LastProcessed WHERE CustID = @CustID"
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CUST_ID, email.CustID, 50, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CUST_NAME, email.CustName, 500, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_EMAIL_ADDRESSES, email.EmailAddresses, 500, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CC_EMAIL_ADDRESSES, email.CCEmailAddresses, 500, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_REPLY_TO_EMAIL_ADDRESS, email.ReplyToEmailAddress, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_SUBJECT, email.Subject, 200, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_TEXT_BODY, email.TextBody, 2048, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@" & CustomerEmailRecord.PROP_LAST_PROCESSED, DateTime.Now, False))

                        ' If CustID matches no row, nothing is inserted in its place and the
                        ' result is False.
                        Success = (cmd.ExecuteNonQuery() = 1)
                    End Using
                Catch ex As Exception
                    Success = False
                    AppLogger.LogMsg(LogLevel.Error, "Error in DELEditCustomerEmailInfoRecord(): {0}", ex.Message)

                End Try


            End If


        End Using

        Return Success

    End Function

    ''' <summary>
    ''' Deletes by CustID alone. A missing CustID returns False, and exceptions are logged and also
    ''' give False.
    ''' </summary>
    Friend Shared Function DeleteCustomerEmail(ByVal email As CustomerEmailRecord) As Boolean

        Using Conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(Conn, "") Then
                Try

                    Using cmd As New SqlCommand("DELETE FROM " & CustomerEmailRecord.TABLE_NAME & " WHERE CustID = @CustID", Conn)
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CustomerEmailRecord.PROP_CUST_ID, email.CustID, 50, False))

                        Return (cmd.ExecuteNonQuery() = 1)
                    End Using
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, String.Format("Error in DELDeleteCustomerEmailRecord(): {0}", ex))
                End Try

            End If

        End Using

        Return False

    End Function

    ''' <summary>
    ''' Reads a single Sage order by its key and sorts the result into three outcomes. A failed read
    ''' gives DatabaseFailure. A read that found nothing gives SalesOrderNotFound. A found order is
    ''' accepted only when its Status is 1, and any other value gives SalesOrderNotOpen.
    ''' </summary>
    Friend Shared Function GetSageSalesOrder(ByVal sagekey As String) As SalesOrderResponse

        Dim sw As Stopwatch
        Dim msg As SalesOrderResponse

        sw = Stopwatch.StartNew()
        msg = New SalesOrderResponse(ErrorCode.NotSet, "Delete Me")

        ' LoadSageOrder returning False means the read itself failed. A True result with
        ' SageSalesOrder still Nothing means the key matched no order.
        If LoadSageOrder(sagekey, msg.SageSalesOrder) = False Then
            'if the call fails
            msg.SetError(ErrorCode.DatabaseFailure, "Unable to read sales order information from Sage.")
        Else
            ' This Nothing check must come before SalesOrder.Status is read, or a missing order
            ' would throw instead of returning SalesOrderNotFound.
            If msg.SageSalesOrder Is Nothing Then
                msg.SetError(ErrorCode.SalesOrderNotFound, "Unable to locate the specified SalesOrder - UI #, or Sage Key is invalid.")
            ElseIf msg.SageSalesOrder.SalesOrder.Status = 1 Then
                msg.ClearError()
            Else
                msg.SetError(ErrorCode.SalesOrderNotOpen, "The specified SalesOrder is not open for receiving.")
            End If
        End If

        sw.Stop()

        AppLogger.LogMsg(LogLevel.Performance, "GetSalesOrder completed in {0}", sw.ElapsedMilliseconds.ToString)

        Return msg

    End Function

    ''' <summary>
    ''' The delete runs only if the connection opened, because AndAlso skips DeleteSalesOrderRecord
    ''' otherwise. The activity entry holding the user's ID and the note is written only after a
    ''' successful delete. There is no Try here, so exceptions, including a Nothing user, reach the
    ''' caller.
    ''' </summary>
    Friend Shared Function DeleteSalesOrder(ByVal salesOrderId As Integer, ByVal note As String, ByVal user As UserRecord) As Boolean

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") AndAlso DeleteSalesOrderRecord(conn, salesOrderId) Then
                ' InsertUserActivity's result is not checked, so True is returned whether or not
                ' the activity row was written.
                InsertUserActivity(conn, New UserActivity(UserActivity.ActivityType.SalesOrderDeleted, user.UserID, note))
                Return True
            End If
        End Using

        Return False

    End Function

    ''' <summary>
    ''' Reads order headers from Sage filtered by ship priority. Each order is then matched to its
    ''' GalaxyTrack record, filtered by status, and returned as GalaxySalesOrder objects carrying
    ''' the merged Sage data.
    ''' </summary>
    Friend Shared Function GetSalesOrders(ByVal priority As SageShipPriority, ByVal status As SalesOrderStatus) As SalesOrderListResponse

        Dim msg As New SalesOrderListResponse(ErrorCode.NotSet, "Delete Me")
        Dim Success As Boolean = False
        Dim sageOrders As New List(Of SageSalesOrder)

        Using sageConn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            If OpenConnection(sageConn, "") Then
                ' SageShipPriority.All loads every order. Any other value is passed as its Integer
                ' value to the ship-priority query.
                Select Case priority
                    Case SageShipPriority.All
                        Success = LoadAllSalesOrders(sageConn, sageOrders)
                    Case Else
                        Success = GetSalesOrderHeadersByShipPriority(sageConn, CInt(priority), sageOrders)
                End Select

                If Not Success Then
                    msg.SetError(ErrorCode.DatabaseFailure, "Unable to read sales order information from Sage.")
                Else
                    msg.ClearError()
                End If
            Else
                msg.SetError(ErrorCode.DatabaseFailure, "Unable to connect to the Sage database.")
            End If
        End Using

        ' The GalaxyTrack phase runs only after a successful Sage phase. On a Sage failure,
        ' SalesOrders is never assigned here.
        If Not msg.IsError Then
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                If OpenConnection(conn, "") Then
                    msg.SalesOrders = New List(Of GalaxySalesOrder)

                    For Each sageOrder As SageSalesOrder In sageOrders
                        Dim order As GalaxySalesOrder = Nothing
                        Dim ErrMsg As String = Nothing

                        ' SOKey is converted to a string to use as the GalaxyTrack lookup key. A
                        ' failed lookup sets the error but the loop keeps going, so the response
                        ' can hold both an error (from the last failure) and a partial list.
                        If Not LoadSalesOrder(conn, CStr(sageOrder.SOKey), order, ErrMsg) Then
                            msg.SetError(ErrorCode.DatabaseFailure, ErrMsg)
                        Else
                            ' A Sage order with no GalaxyTrack record is kept, as a new
                            ' GalaxySalesOrder built from the Sage data, only under the Open or
                            ' All filter. Under Closed or BackOrdered it is skipped.
                            If order Is Nothing Then
                                Select Case status
                                    Case SalesOrderStatus.Open, SalesOrderStatus.All
                                        order = New GalaxySalesOrder(sageOrder)
                                End Select
                            Else
                                ' An order that has a GalaxyTrack record must match the requested
                                ' status. For example, with status Closed, a record whose Status
                                ' is Open is set to Nothing and dropped.
                                Select Case status
                                    Case SalesOrderStatus.Open
                                        If Not (order.Status = SalesOrderStatus.Open) Then
                                            order = Nothing
                                        End If
                                    Case SalesOrderStatus.BackOrdered
                                        ' BackOrdered requires both the BackOrdered flag and the
                                        ' BackOrdered status. A record with the flag set but
                                        ' status Open is dropped.
                                        If Not (order.BackOrdered AndAlso order.Status = SalesOrderStatus.BackOrdered) Then
                                            order = Nothing
                                        End If
                                    Case SalesOrderStatus.Closed
                                        If Not (order.Status = SalesOrderStatus.Closed) Then
                                            order = Nothing
                                        End If
                                    ' All keeps every existing record as it is. Case Else drops
                                    ' orders for any status value not listed above.
                                    Case SalesOrderStatus.All
                                    Case Else
                                        order = Nothing
                                End Select

                                If order IsNot Nothing Then
                                    order.MergeSageSalesOrder(sageOrder)
                                End If
                            End If

                            If order IsNot Nothing Then
                                msg.SalesOrders.Add(order)
                            End If
                        End If
                    Next
                Else
                    ' Here the Sage read succeeded but the GalaxyTrack connection failed.
                    ' SalesOrders is left unassigned and the error replaces the earlier cleared
                    ' state.
                    msg.SetError(ErrorCode.DatabaseFailure, "Unable to connect to the database.")
                End If
            End Using
        End If

        Return msg

    End Function
#End Region


End Class
