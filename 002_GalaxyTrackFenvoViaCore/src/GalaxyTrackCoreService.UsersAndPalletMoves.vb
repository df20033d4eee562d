' Reads user and customer email rows, records pallet moves, and looks up a pallet's location in
' the GalaxyTrack database. SubmitPalletMove and SubmitPalletMoveTimed open their own connection,
' check the station for authToken, and run one statement built from the six PalletLocation fields.
' ExecutePalletMove, RunPalletMove and FindLatestPalletLocation instead reuse a command the caller
' owns: they clear its parameters and replace its text, so they run on whatever connection and
' transaction that command already has. The move methods report through a CoreResponse, while the
' loaders report through a Boolean result or a ByRef argument.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreService

    ''' <summary>
    ''' Replaces users with a new list, then fills it with every user row. Returns True only when the
    ''' whole reader has been consumed.
    ''' </summary>
    Private Shared Function LoadUsers(conn As SqlConnection, ByRef users As List(Of UserRecord)) As Boolean

        LoadUsers = False
        users = New List(Of UserRecord)

        Try
            Using cmd As SqlCommand = New SqlCommand(CoreSqlResource.GetAllUsers, conn)
                Using sdr As SqlDataReader = cmd.ExecuteReader
                    Do While sdr.Read

                        Dim record = New UserRecord
                        record.UserID = SqlConnectionManager.GetIntegerValue(sdr(CoreSqlResource.Field_UserID), 0)
                        record.UserName = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_UserName), Nothing, True)
                        record.UserPin = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_UserPin), Nothing, True)
                        record.Active = SqlConnectionManager.GetBooleanValue(sdr(CoreSqlResource.Field_Active), False)
                        record.AdminLevel = SqlConnectionManager.GetIntegerValue(sdr(CoreSqlResource.Field_AdminLevel), 0)

                        users.Add(record)

                    Loop

                    ' Set only after the loop ends. An exception mid-read returns False, while users
                    ' still holds the rows read up to that point.
                    LoadUsers = True
                End Using
            End Using
        Catch ex As Exception
            LoadUsers = False
            ' The exception message goes to the log only. The caller gets False and no message, so
            ' the cause can only be found in the log.
            AppLogger.LogMsg(LogLevel.Exception, CoreSqlResource.GetCriticalMsg, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Records one pallet move as an audit row on a new connection, after checking that authToken
    ''' maps to a station. The empty flag picks the statement, and both statements take the same six
    ''' parameters. The number of affected rows is not checked, so a statement that changes nothing
    ''' still returns a cleared response. Only an exception turns into SqlError.
    ''' </summary>
    Private Shared Function SubmitPalletMove(authToken As String, palletLocation As IMS.PalletLocation, empty As Boolean) As CoreResponse

        Dim timer As Stopwatch = Stopwatch.StartNew()

        GetClientAddress()

        ' The response starts as an Unknown error with the generic message. Only a successful
        ' station check clears it, so every path that skips that check still returns an error.
        Dim response = New CoreResponse(ErrorCode.Unknown, ErrMsg_Generic)
        Dim sm As StationMaster = Nothing
        Dim sql As String = String.Empty

        ' True selects the FromEmptyLocation variant of the audit statement. Any other value
        ' selects the normal one. The parameters bound below are the same for both.
        If empty = True Then
            sql = CoreSqlResource.CreateAuditTrackingManualConversionFromEmptyLocation
        Else
            sql = CoreSqlResource.CreateAuditTrackingManualConversion
        End If

        ' This method never calls Open, but ExecuteNonQuery needs an open connection. The
        ' statement therefore relies on conn being open after TryGetStationOnConnection returns.
        ' End Using disposes conn on every path, including after an exception.
        Using conn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

            If TryGetStationOnConnection(conn, authToken, sm) = True Then
                response.ClearError()
            Else
                ' On failure, the station's own error code and message become the response. The
                ' move is then skipped by the IsError test below.
                response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If response.IsError = False Then

                Try
                    Using cmd = New SqlCommand(sql, conn)

                        ' Pallet, locations and user are sized to 50 characters and State to 20.
                        ' TimeStamp goes through the AsSqlParameter overload that takes no size.
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_Pallet, palletLocation.PalletID, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_FromLocation, palletLocation.FromLocation, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_ToLocation, palletLocation.ToLocation, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_State, palletLocation.State, 20, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_User, palletLocation.User, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_TimeStamp, palletLocation.TimeStamp, True))
                        cmd.ExecuteNonQuery()
                    End Using

                Catch ex As Exception
                    ' Any execution error replaces the cleared response with SqlError and the
                    ' exception text. No log entry is written here.
                    response.SetError(ErrorCode.SqlError, ex.Message)
                End Try


            End If


        End Using

        Return response

    End Function

    ''' <summary>
    ''' Records a pallet move through the caller's command, so the caller decides the connection and
    ''' any transaction. Success needs exactly one affected row. For example, a statement that
    ''' affects 0 rows, or 2, returns SqlError with ErrorMsg_SqlError even though no exception was
    ''' raised.
    ''' </summary>
    Private Shared Function ExecutePalletMove(cmd As SqlCommand, palletLocation As IMS.PalletLocation, empty As Boolean) As CoreResponse

        Dim response = New CoreResponse(ErrorCode.Unknown, ErrMsg_Generic)

        Dim sql = String.Empty

        If empty = True Then
            sql = CoreSqlResource.InsertPalletMoveFromEmptyLocation
        Else
            sql = CoreSqlResource.InsertPalletMove
        End If

        Try

            ' The same command may already hold parameters with these names from an earlier call.
            ' Clearing first stops the Add calls below from creating duplicates.
            cmd.Parameters.Clear()
            ' CommandText is overwritten, so the caller's earlier statement on cmd is lost.
            ' Callers must set it again before reusing cmd.
            cmd.CommandText = sql
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_Pallet, palletLocation.PalletID, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_FromLocation, palletLocation.FromLocation, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_ToLocation, palletLocation.ToLocation, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_State, palletLocation.State, 20, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_User, palletLocation.User, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_TimeStamp, palletLocation.TimeStamp, True))

            If cmd.ExecuteNonQuery = 1 Then
                response.ClearError()
            Else
                response.SetError(ErrorCode.SqlError, ErrorMsg_SqlError)
            End If
        Catch ex As Exception
            response.SetError(ErrorCode.SqlError, ex.Message)
        End Try

        Return response

    End Function


    ''' <summary>
    ''' Follows the same station check and connection flow as SubmitPalletMove. It always runs
    ''' GetManualConversionLocation, and there is no empty flag to choose a statement. As in
    ''' SubmitPalletMove, the affected row count is not checked, so only an exception turns the
    ''' response into an error.
    ''' </summary>
    Private Shared Function SubmitPalletMoveTimed(authToken As String, palletLocation As IMS.PalletLocation) As CoreResponse

        Dim timer As Stopwatch = Stopwatch.StartNew()

        GetClientAddress()

        Dim response = New CoreResponse(ErrorCode.Unknown, ErrMsg_Generic)
        Dim sm As StationMaster = Nothing
        Dim sql As String = String.Empty

        sql = CoreSqlResource.GetManualConversionLocation

        Using conn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

            If TryGetStationOnConnection(conn, authToken, sm) = True Then
                response.ClearError()
            Else
                response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If response.IsError = False Then

                Try
                    Using cmd = New SqlCommand(sql, conn)

                        ' The pallet parameter passes False as the last AsSqlParameter argument,
                        ' where the other five pass True.
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_Pallet, palletLocation.PalletID, 50, False))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_FromLocation, palletLocation.FromLocation, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_ToLocation, palletLocation.ToLocation, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_State, palletLocation.State, 20, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_User, palletLocation.User, 50, True))
                        cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_TimeStamp, palletLocation.TimeStamp, True))
                        cmd.ExecuteNonQuery()
                    End Using

                Catch ex As Exception
                    ' Any error in building or running the command replaces the cleared response.
                    ' An error from the station check never reaches this point.
                    response.SetError(ErrorCode.SqlError, ex.Message)
                End Try


            End If


        End Using

        timer.Stop()

        Return response

    End Function

    ''' <summary>
    ''' The counterpart of SubmitPalletMoveTimed for a command the caller owns. It clears the
    ''' parameters and sets GetManualConversionLocation as the text, then requires exactly one
    ''' affected row.
    ''' </summary>
    Private Shared Function RunPalletMove(cmd As SqlCommand, palletLocation As IMS.PalletLocation) As CoreResponse

        Dim timer As Stopwatch = Stopwatch.StartNew()

        Dim response = New CoreResponse(ErrorCode.Unknown, ErrMsg_Generic)
        Dim sql = CoreSqlResource.GetManualConversionLocation

        Try

            cmd.Parameters.Clear()
            cmd.CommandText = sql
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_Pallet, palletLocation.PalletID, 50, False))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_FromLocation, palletLocation.FromLocation, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_ToLocation, palletLocation.ToLocation, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_State, palletLocation.State, 20, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_User, palletLocation.User, 50, True))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(CoreSqlResource.ParamName_TimeStamp, palletLocation.TimeStamp, True))

            If cmd.ExecuteNonQuery = 1 Then
                response.ClearError()
            Else
                ' The message joins PalletMoveFailedMsg, the pallet ID and the from-location with
                ' no separator. For example, pallet "P1" moved from "A01" appends "P1A01" to the
                ' resource text.
                response.SetError(ErrorCode.SqlError, CoreSqlResource.PalletMoveFailedMsg & palletLocation.PalletID & palletLocation.FromLocation)
            End If
        Catch ex As Exception
            ' An exception and a wrong row count both give SqlError. Only the message text tells
            ' them apart.
            response.SetError(ErrorCode.SqlError, ex.Message)
        End Try

        timer.Stop()

        Return response

    End Function

    ''' <summary>
    ''' Copies the pallet's location into palletLocation. With several rows, the last one wins. With
    ''' no rows, palletLocation keeps the caller's value and no error is set.
    ''' </summary>
    Private Shared Function FindPalletLocation(conn As SqlConnection, ByRef palletLocation As IMS.PalletLocation, palletId As String) As CoreResponse

        Dim response As New CoreResponse

        Try
            Using cmd = New SqlCommand(CoreSqlResource.GetLocationByPallet, conn)

                ' AddWithValue infers the parameter type from palletId. A Nothing palletId is sent
                ' as a parameter with no value, which SQL Server rejects at ExecuteReader. That
                ' exception then ends up in the Catch below as SqlDataError.
                cmd.Parameters.AddWithValue(CoreSqlResource.ParamName_Pallet, palletId)
                Using sdr = cmd.ExecuteReader

                    Do While sdr.Read
                        Dim l = New IMS.PalletLocation
                        l.PalletID = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_PalletID), Nothing, True)
                        l.FromLocation = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_FromLocation), Nothing, True)
                        l.ToLocation = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_ToLocation), Nothing, True)
                        l.State = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_State), Nothing, True)
                        l.User = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_User), Nothing, True)
                        l.TimeStamp = SqlConnectionManager.GetDateValue(sdr(CoreSqlResource.Field_TimeStamp), DateTime.MinValue)

                        If l IsNot Nothing Then
                            palletLocation = l
                        Else
                            palletLocation = Nothing
                            response.SetError(ErrorCode.SqlDataError, CoreSqlResource.PalletNotFoundMsg & palletId)
                        End If
                    Loop

                End Using

            End Using

        Catch ex As Exception
            ' Unlike FindLatestPalletLocation, palletLocation is not reset here. After a failure
            ' mid-read, it may still hold a row read before the exception.
            response.SetError(ErrorCode.SqlDataError, ex.Message)
            ' The exception is both returned in the response and logged, so callers need not log
            ' it again.
            AppLogger.LogMsg(LogLevel.Exception, CoreSqlResource.GetCriticalMsg, ex.Message)
        End Try

        Return response

    End Function

    ''' <summary>
    ''' Loads the most recent location for pallet palletId through the caller's command. When several rows
    ''' come back, the last one read wins. Callers must check palletLocation for Nothing as well as the response,
    ''' because finding no rows is not an error.
    ''' </summary>
    Private Shared Function FindLatestPalletLocation(cmd As SqlCommand, ByRef palletLocation As IMS.PalletLocation, palletId As String) As CoreResponse

        Dim response As New CoreResponse

        Try
            cmd.Parameters.Clear()
            ' This replaces whatever statement and parameters the caller left on cmd. A caller
            ' that reuses cmd afterwards must set both again.
            cmd.CommandText = CoreSqlResource.GetLatestLocationByPallet
            ' The type is set to NVarChar explicitly, while FindPalletLocation uses AddWithValue.
            ' No size is given, so the size follows the length of the value sent.
            cmd.Parameters.Add(New SqlParameter(CoreSqlResource.ParamName_Pallet, SqlDbType.NVarChar)).Value = palletId

            Using sdr = cmd.ExecuteReader

                ' Tells "no rows" apart from "rows read", so palletLocation is set to Nothing only when the
                ' query returned nothing.
                Dim bFoundRecord As Boolean = False

                Do While sdr.Read

                    bFoundRecord = True

                    Dim l = New IMS.PalletLocation
                    l.PalletID = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_PalletID), Nothing, True)
                    l.FromLocation = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_FromLocation), Nothing, True)
                    l.ToLocation = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_ToLocation), Nothing, True)
                    l.State = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_State), Nothing, True)
                    l.User = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_User), Nothing, True)
                    l.TimeStamp = SqlConnectionManager.GetDateValue(sdr(CoreSqlResource.Field_TimeStamp), DateTime.MinValue)

                    palletLocation = l

                Loop

                If Not bFoundRecord Then
                    ' For example, a pallet with no location rows leaves bFoundRecord False.
                    ' palletLocation becomes Nothing even if the caller passed in a filled value,
                    ' and the response stays without an error.
                    palletLocation = Nothing
                End If

            End Using

        Catch ex As Exception
            ' After an exception, palletLocation is set to Nothing so the caller never sees a partly filled
            ' location.
            palletLocation = Nothing
            response.SetError(ErrorCode.SqlDataError, ex.Message)
            ' Unlike the other Catch blocks in this class, the exception text is put into
            ' GetLocationErrorFormat before logging, instead of being passed as a separate
            ' argument.
            AppLogger.LogMsg(LogLevel.Exception, String.Format(CoreSqlResource.GetLocationErrorFormat, ex.Message))
        End Try

        Return response

    End Function

    ''' <summary>
    ''' Same contract as LoadUsers. records is always a new list, True comes only after every row is read,
    ''' and a failure leaves False with whatever rows were already added.
    ''' </summary>
    Private Shared Function GetAllCustomerEmail(conn As SqlConnection, ByRef records As List(Of CustomerEmailRecord)) As Boolean

        GetAllCustomerEmail = False
        records = New List(Of CustomerEmailRecord)

        Try
            Using cmd As SqlCommand = New SqlCommand(CoreSqlResource.GetCustomerEmailList, conn)
                Using sdr As SqlDataReader = cmd.ExecuteReader
                    Do While sdr.Read

                        Dim record = New CustomerEmailRecord
                        ' Each string column is read with the same GetStringValue arguments as the
                        ' user and pallet fields, so empty and null columns are handled the same
                        ' way throughout this file.
                        record.CustID = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_CUSTID), Nothing, True)
                        record.CustName = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_CustName), Nothing, True)
                        record.EmailAddresses = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_EmailAddresses), Nothing, True)
                        record.CCEmailAddresses = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_CCEmailAddresses), Nothing, True)
                        record.ReplyToEmailAddress = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_ReplyToEmailAddress), Nothing, True)
                        record.Subject = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_EmailSubject), Nothing, True)
                        record.TextBody = SqlConnectionManager.GetStringValue(sdr(CoreSqlResource.Field_EmailBody), Nothing, True)
                        ' Both dates pass DateTime.MinValue to GetDateValue, as the pallet
                        ' TimeStamp does.
                        record.CreatedDate = SqlConnectionManager.GetDateValue(sdr(CoreSqlResource.Field_CreatedDate), DateTime.MinValue)
                        record.ModifiedDate = SqlConnectionManager.GetDateValue(sdr(CoreSqlResource.Field_ModifiedDate), DateTime.MinValue)

                        records.Add(record)

                    Loop

                    GetAllCustomerEmail = True
                End Using
            End Using
        Catch ex As Exception
            GetAllCustomerEmail = False
            ' Failures are logged with GetErrorMsg, while LoadUsers and FindPalletLocation log
            ' with GetCriticalMsg.
            AppLogger.LogMsg(LogLevel.Exception, CoreSqlResource.GetErrorMsg, ex.Message)
        End Try

    End Function

End Class
