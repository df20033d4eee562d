' Moves sales order data between SQL Server and GalaxySalesOrder objects for the core service. One
' function reads a single row into a new order object, and the rest run parameterized non-query
' commands keyed on the order key. Every statement text and parameter name is fetched from
' Resources.StringTable by number. LoadSalesOrder, DeleteSalesOrderRecord and
' DeleteSalesOrderByKey create and dispose their own command on the caller's connection.
' UpdateSalesOrder, InsertSalesOrder and DeleteSalesOrderLines reuse a command the caller owns,
' clearing its parameters and replacing its text on each call. Nothing is rethrown: failures are
' caught, logged through AppLogger and reported as False.
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Discovery
Imports System.ServiceProcess
Imports Microsoft.VisualBasic.ApplicationServices
Imports RenleTro.Data
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region " Stuff to handle System.Data stuff "

    ''' <summary>
    ''' Reads the row returned for soKey into salesOrder, and callers must handle three outcomes.
    ''' True with salesOrder set means found. True with salesOrder Nothing means the query ran but
    ''' returned no row. False means an exception, with its message in errMsg. The connection must
    ''' already be open, as SqlCommand.ExecuteReader requires.
    ''' </summary>
    Private Shared Function LoadSalesOrder(ByVal conn As SqlClient.SqlConnection, ByVal soKey As String, ByRef salesOrder As GalaxySalesOrder, ByRef errMsg As String) As Boolean
        ' Both ByRef outputs are reset first, so a caller never sees values left over from an
        ' earlier call, even when an exception ends the function early.
        LoadSalesOrder = False
        salesOrder = Nothing
        errMsg = Nothing
        Try
            Using cmd As SqlClient.SqlCommand = conn.CreateCommand()
                cmd.CommandText = Resources.StringTable.GetString(78772)
                cmd.Parameters.AddWithValue(Resources.StringTable.GetString(24736), soKey)
                Using rdr = cmd.ExecuteReader()
                    ' Only the first row is used; any further rows from the query are ignored.
                    If rdr.Read() Then
                        ' The text passed as soKey must parse as an Integer. Otherwise CInt throws
                        ' here, the catch logs it, and the function returns False even though the
                        ' query succeeded.
                        salesOrder = New GalaxySalesOrder(CInt(soKey))
                        ' The constructor receives the parsed soKey, but .SOKey is then
                        ' overwritten with the value read from the row. Each Get*Value call is
                        ' given a fallback value after the column. These fallbacks are zero,
                        ' False, Nothing or DateTime.MinValue, except for ShipPriority, whose
                        ' fallback is 3.
                        With salesOrder
                            .SOKey = GetIntegerValue(rdr(Resources.StringTable.GetString(22910)), 0)
                            .SOUpdateCounter = GetIntegerValue(rdr(Resources.StringTable.GetString(79848)), 0)
                            .SOUpdateDate = GetDateValue(rdr(Resources.StringTable.GetString(79882)), DateTime.MinValue)
                            .SOUpdateUserID = GetStringValue(rdr(Resources.StringTable.GetString(79910)), Nothing, True)
                            .BackOrdered = GetBooleanValue(rdr(Resources.StringTable.GetString(79942)), False)
                            .BackOrderedBy = GetStringValue(rdr(Resources.StringTable.GetString(79968)), Nothing, True)
                            .BackOrderedDate = GetDateValue(rdr(Resources.StringTable.GetString(22960)), DateTime.MinValue)
                            .Status = GetIntegerValue(rdr(Resources.StringTable.GetString(22924)), 0)
                            .Locked = GetBooleanValue(rdr(Resources.StringTable.GetString(79998)), False)
                            .LockedBy = GetStringValue(rdr(Resources.StringTable.GetString(80014)), Nothing, True)
                            .LockedReason = GetIntegerValue(rdr(Resources.StringTable.GetString(80034)), 0)
                            .Closed = GetBooleanValue(rdr(Resources.StringTable.GetString(80062)), False)
                            .ClosedDate = GetDateValue(rdr(Resources.StringTable.GetString(80078)), DateTime.MinValue)
                            .TranNo = GetStringValue(rdr(Resources.StringTable.GetString(23030)), Nothing, True)
                            .TranDate = GetDateValue(rdr(Resources.StringTable.GetString(23046)), DateTime.MinValue)
                            .TranCmnt = GetStringValue(rdr(Resources.StringTable.GetString(80102)), Nothing, True)
                            .ShipPriority = GetIntegerValue(rdr(Resources.StringTable.GetString(80122)), 3)
                            .ShipMethodId = GetStringValue(rdr(Resources.StringTable.GetString(80150)), Nothing, True)
                            .CustKey = GetIntegerValue(rdr(Resources.StringTable.GetString(80178)), 0)
                            .CustName = GetStringValue(rdr(Resources.StringTable.GetString(22940)), Nothing, True)
                            .CustID = GetStringValue(rdr(Resources.StringTable.GetString(22994)), Nothing, True)
                            .CustPONo = GetStringValue(rdr(Resources.StringTable.GetString(23010)), Nothing, True)
                            .ShipToAddrKey = GetIntegerValue(rdr(Resources.StringTable.GetString(80196)), 0)
                            ' When this falls back to DateTime.MinValue, UpdateSalesOrder and
                            ' InsertSalesOrder later treat the date as unset and replace it with
                            ' the current time.
                            .FetchDate = GetDateValue(rdr(Resources.StringTable.GetString(80226)), DateTime.MinValue)
                            .UpdateFetchDate = GetDateValue(rdr(Resources.StringTable.GetString(80248)), DateTime.MinValue)
                            .GenericPackSlip = GetBooleanValue(rdr(Resources.StringTable.GetString(80282)), False)
                        End With
                    Else
                        salesOrder = Nothing
                    End If
                    ' Set on both branches, so an empty result set still counts as success; only
                    ' an exception leaves the result False.
                    LoadSalesOrder = True
                End Using
            End Using
        Catch ex As Exception
            errMsg = ex.Message
            ' The exception object itself is logged, not only its message, and the function value
            ' stays False from its first assignment.
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(70296), ex)
        End Try
    End Function

    ''' <summary>
    ''' Binds every field of salesOrder as a named parameter on the caller's command and runs it.
    ''' Returns True only when exactly one row is affected; zero rows or several rows both give
    ''' False, with no log entry. Because the command is shared, any parameters the caller had added
    ''' are discarded. The caller supplies the connection and any transaction on cmd.
    ''' </summary>
    Private Function UpdateSalesOrder(ByVal cmd As SqlClient.SqlCommand, ByVal salesOrder As GalaxySalesOrder) As Boolean
        UpdateSalesOrder = False
        Try
            cmd.Parameters.Clear()
            cmd.CommandText = Resources.StringTable.GetString(80316)
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24736), salesOrder.SOKey))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81736), salesOrder.SOUpdateCounter))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81772), salesOrder.SOUpdateDate, False))
            ' The integer after a string value is the size handed to AsSqlParameter (30 here; 10,
            ' 50, 40, 12 and 15 for other strings). The Boolean after it differs per column, so
            ' keep both in step with InsertSalesOrder when changing a column.
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81802), salesOrder.SOUpdateUserID, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81836), salesOrder.BackOrdered))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81864), salesOrder.BackOrderedBy, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24770), salesOrder.BackOrderedDate, True))
            ' Status and LockedReason are converted with CInt before binding so they go in as
            ' integers, matching how LoadSalesOrder reads them back with GetIntegerValue.
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24752), CInt(salesOrder.Status)))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81896), salesOrder.Locked))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81914), salesOrder.LockedBy, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81936), CInt(salesOrder.LockedReason)))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81966), salesOrder.Closed))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81984), salesOrder.ClosedDate, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82010), salesOrder.TranNo, 10, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82028), salesOrder.TranDate, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82050), salesOrder.TranCmnt, 50, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82072), salesOrder.ShipPriority))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82102), salesOrder.ShipMethodId, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82132), salesOrder.CustKey))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82152), salesOrder.CustName, 40, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(28350), salesOrder.CustID, 12, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82174), salesOrder.CustPONo, 15, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82196), salesOrder.ShipToAddrKey))
            ' Stamps an unset FetchDate on the object itself, not just on the parameter, so the
            ' caller's order keeps the new value even if the statement then fails. Example: an
            ' order loaded with no fetch date holds DateTime.MinValue, and this line turns it into
            ' the current local time.
            If salesOrder.FetchDate.Equals(DateTime.MinValue) Then salesOrder.FetchDate = DateTime.Now
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82228), salesOrder.FetchDate, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82252), salesOrder.UpdateFetchDate, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82288), salesOrder.GenericPackSlip))
            UpdateSalesOrder = cmd.ExecuteNonQuery() = 1
        Catch ex As Exception
            UpdateSalesOrder = False
            ' Logs the order's ToString and the exception message as arguments to the string-table
            ' message; unlike LoadSalesOrder, the exception object is not passed.
            AppLogger.LogMsg(LogLevel.Warning, Resources.StringTable.GetString(82324), salesOrder.ToString, ex.Message)
        End Try
        Return UpdateSalesOrder
    End Function

    ''' <summary>
    ''' Runs a single keyed statement on a command it creates on conn and returns True only when
    ''' exactly one row is affected. A False result does not prove the database is unchanged: if the
    ''' statement affects two rows, it has still run, and nothing here reverses it.
    ''' </summary>
    Private Shared Function DeleteSalesOrderRecord(ByVal conn As SqlClient.SqlConnection, ByVal soKey As Integer) As Boolean
        DeleteSalesOrderRecord = False
        Try
            Using cmd As SqlClient.SqlCommand = conn.CreateCommand()
                cmd.CommandText = Resources.StringTable.GetString(82480)
                cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24736), soKey))
                DeleteSalesOrderRecord = cmd.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            DeleteSalesOrderRecord = False
            AppLogger.LogMsg(LogLevel.Warning, Resources.StringTable.GetString(82574), soKey.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same parameter set and sizes as UpdateSalesOrder, on the caller's shared command
    ''' with its parameters cleared first. It is also True only for exactly one affected row. The
    ''' function value is returned through its name, as there is no Return statement.
    ''' </summary>
    Private Function InsertSalesOrder(ByVal cmd As SqlClient.SqlCommand, ByVal so As GalaxySalesOrder) As Boolean
        InsertSalesOrder = False
        Try
            cmd.Parameters.Clear()
            cmd.CommandText = Resources.StringTable.GetString(82736)
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24736), so.SOKey))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81736), so.SOUpdateCounter))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81772), so.SOUpdateDate, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81802), so.SOUpdateUserID, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81836), so.BackOrdered))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81864), so.BackOrderedBy, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24770), so.BackOrderedDate, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24752), CInt(so.Status)))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81896), so.Locked))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81914), so.LockedBy, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81936), CInt(so.LockedReason)))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81966), so.Closed))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(81984), so.ClosedDate, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82010), so.TranNo, 10, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82028), so.TranDate, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82050), so.TranCmnt, 50, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82072), so.ShipPriority))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82102), so.ShipMethodId, 30, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82132), so.CustKey))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82152), so.CustName, 40, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82196), so.ShipToAddrKey))
            ' Same stamping of an unset FetchDate as in UpdateSalesOrder, written back onto so.
            If so.FetchDate.Equals(DateTime.MinValue) Then so.FetchDate = DateTime.Now
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82228), so.FetchDate, False))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82252), so.UpdateFetchDate, True))
            ' CustID and CustPONo are added later here than in UpdateSalesOrder. SqlClient matches
            ' parameters by name, so the order of the list does not change the result.
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(28350), so.CustID, 12, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82174), so.CustPONo, 15, True))
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(82288), so.GenericPackSlip))
            InsertSalesOrder = cmd.ExecuteNonQuery() = 1
        Catch ex As Exception
            InsertSalesOrder = False
            AppLogger.LogMsg(LogLevel.Warning, Resources.StringTable.GetString(84240),
                             so.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Declared As Object, so callers receive a boxed Boolean. It is False on an exception or when
    ''' the affected-row count is not exactly one, and True otherwise. It builds its own command on
    ''' conn like DeleteSalesOrderRecord, but logs a different string-table message.
    ''' </summary>
    Private Function DeleteSalesOrderByKey(ByVal conn As SqlClient.SqlConnection, ByVal soKey As Integer) _
    As Object
        DeleteSalesOrderByKey = False
        Try
            Using cmd As SqlClient.SqlCommand = conn.CreateCommand()
                cmd.Parameters.Clear()
                cmd.CommandText = Resources.StringTable.GetString(84396)
                cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24736), soKey))
                DeleteSalesOrderByKey = cmd.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            DeleteSalesOrderByKey = False
            AppLogger.LogMsg(LogLevel.Warning, Resources.StringTable.GetString(84844), soKey.ToString,
                             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares the caller's command like UpdateSalesOrder. The result is True only when the
    ''' statement reports at least one affected row.
    ''' </summary>
    Private Function DeleteSalesOrderLines(ByVal cmd As SqlClient.SqlCommand, ByVal soKey As Integer) As Boolean
        DeleteSalesOrderLines = False
        Try
            cmd.Parameters.Clear()
            cmd.CommandText = Resources.StringTable.GetString(85004)
            cmd.Parameters.Add(AsSqlParameter(Resources.StringTable.GetString(24736), soKey))
            ' Example: removing lines for an order that has none returns False with nothing
            ' logged, while three matching lines return True. Callers that treat False as an error
            ' need to allow for the empty case.
            DeleteSalesOrderLines = cmd.ExecuteNonQuery() >= 1
        Catch ex As Exception
            DeleteSalesOrderLines = False
            AppLogger.LogMsg(LogLevel.Warning, Resources.StringTable.GetString(85492), soKey.ToString,
                             ex.Message)
        End Try
    End Function
#End Region

End Class
