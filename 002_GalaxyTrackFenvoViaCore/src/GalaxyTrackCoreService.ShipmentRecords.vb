' Reads shipment headers and their items from SQL Server into DBGalaxyShipment objects, writes
' single shipment items back, and loads an order through a separately opened connection. Each
' loader runs a query whose text, parameter names and column names all come from
' Resources.StringTable. It walks a joined result in which every row carries the header columns
' plus optional item columns, starting a header when the shipment key first appears and attaching
' an item only when the item's key is positive. The insert and update helpers reuse a caller's
' SqlCommand, clearing its parameters each time, so several calls can run in turn on one command.
' The loaders and writers catch any exception, log its message through AppLogger and return False
' rather than throwing.
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports System.Data.SqlClient
Imports RenleTro.Data
Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

    ''' <summary>
    ''' Returns True whenever the query ran without an exception, so True with shipment still
    ''' Nothing means no row matched shipKey; callers have to check both the result and the object.
    ''' </summary>
    Private Function LoadShipmentByKey(ByVal connection As SqlConnection, ByVal shipKey As Integer, ByRef shipment As DBGalaxyShipment) As Boolean
        Dim success = False
        ' Cleared before the query so that an empty result or a failure never hands back an object
        ' the caller passed in.
        shipment = Nothing


        Try
            Using command = connection.CreateCommand
                command.CommandText = Resources.StringTable.GetString(99126)
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(97062), shipKey))
                Using reader = command.ExecuteReader
                    While reader.Read
                        ' Header columns are taken from the first row only; later rows repeat them
                        ' for each joined item and contribute just their item columns.
                        If shipment Is Nothing Then
                            shipment = New DBGalaxyShipment
                            With shipment
                                .ShipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(30248)), 0)
                                .SOKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22910)), 0)
                                .CreateDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(30266)), Nothing)
                                .Status = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22924)), 0)
                                .Closed = SqlConnectionManager.GetBooleanValue(reader(Resources.StringTable.GetString(80062)), False)
                                .ClosedDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(80078)), Nothing)
                            End With
                        End If
                        Dim itemShipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100128)), 0)
                        ' As in the other loaders, rows whose item columns are null read back as
                        ' zero keys and add no item.
                        If itemShipKey > 0 Then
                            Dim item As New DBGalaxyShipmentItem
                            With item
                                .ShipItemkey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100102)), 0)
                                .ShipKey = itemShipKey
                                .LineItemKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(86964)), 0)
                                .QtyPicked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23090)), Decimal.Zero)
                                .QtyPacked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23112)), Decimal.Zero)
                                .QtyShipped = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23134)), Decimal.Zero)
                                .PickedFromSlotLocation = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(100150)), Nothing, True)
                            End With
                            ' Items are appended in reader order with no duplicate check, so a
                            ' repeated row yields a repeated item.
                            shipment.Items.Add(item)
                        End If
                    End While
                End Using
                ' Set only after the reader has been read to the end and disposed, so any
                ' exception from the query or a column read skips it.
                success = True
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(100198), ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Builds one header per run of rows sharing a ShipKey, starting a new one whenever the key
    ''' differs from the previous row's. Rows of one shipment must therefore be adjacent: keys 7, 7,
    ''' 8, 7 would give three entries, two of them for shipment 7.
    ''' </summary>
    Private Function LoadShipmentList(ByVal connection As SqlConnection, ByVal soKey As Integer, ByRef shipments As List(Of DBGalaxyShipment)) As Boolean
        Dim success = False
        Try
            Using command = connection.CreateCommand
                command.CommandText = Resources.StringTable.GetString(100328)
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(24736), soKey))
                ' The list is created before reading, so an exception partway through leaves the
                ' ByRef list holding the shipments already added while the function returns False;
                ' if CreateCommand itself throws, the caller's list is left as it was.
                shipments = New List(Of DBGalaxyShipment)
                Dim shipKey = 0
                Dim shipment As DBGalaxyShipment = Nothing
                Using reader = command.ExecuteReader
                    While reader.Read
                        shipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(30248)), 0)
                        ' Example: rows with ShipKey 12, 12, 15 give two headers; the first row
                        ' carrying 15 fails the key comparison and starts the second.
                        If shipment Is Nothing OrElse shipment.ShipKey <> shipKey Then
                            shipment = New DBGalaxyShipment
                            With shipment
                                .ShipKey = shipKey
                                .SOKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22910)), 0)
                                .CreateDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(30266)), Nothing)
                                .Status = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22924)), 0)
                                .Closed = SqlConnectionManager.GetBooleanValue(reader(Resources.StringTable.GetString(80062)), False)
                                .ClosedDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(80078)), Nothing)
                            End With
                            ' Added to the list before its items are read, so a shipment whose
                            ' rows carry no item key still appears, with an empty Items
                            ' collection.
                            shipments.Add(shipment)
                        End If
                        Dim itemShipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100128)), 0)
                        If itemShipKey > 0 Then
                            Dim item As New DBGalaxyShipmentItem
                            With item
                                .ShipItemkey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100102)), 0)
                                .ShipKey = itemShipKey
                                .LineItemKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(86964)), 0)
                                .QtyPicked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23090)), Decimal.Zero)
                                .QtyPacked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23112)), Decimal.Zero)
                                .QtyShipped = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23134)), Decimal.Zero)
                                .PickedFromSlotLocation = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(100150)), Nothing, True)
                            End With
                            ' Attaches to the header built for this row's ShipKey, since the check
                            ' above has just created or kept it.
                            shipment.Items.Add(item)
                        End If
                    End While
                End Using
                success = True
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(101298), ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Uses the same key-change grouping as LoadShipmentList but keeps a single object, replacing
    ''' it when the ShipKey changes; if rows for more than one ShipKey came back, only the last
    ''' group ends up in shipment.
    ''' </summary>
    Private Function LoadShipmentByOrderAndKey(ByVal connection As SqlConnection, ByVal soKey As Integer, ByVal shipKey As Integer, ByRef shipment As DBGalaxyShipment) As Boolean
        Dim success = False


        ' Reset so that no result, or a failure, leaves shipment as Nothing rather than the
        ' caller's earlier value.
        shipment = Nothing

        Try
            Using command = connection.CreateCommand
                command.CommandText = Resources.StringTable.GetString(101422)
                ' Both the order key and the shipment key are sent, so a shipment is returned only
                ' when it matches both.
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(24736), soKey))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(24752), shipKey))
                Dim rowShipKey = 0
                Using reader = command.ExecuteReader
                    While reader.Read
                        rowShipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(30248)), 0)
                        If shipment Is Nothing OrElse shipment.ShipKey <> rowShipKey Then
                            shipment = New DBGalaxyShipment
                            With shipment
                                .ShipKey = rowShipKey
                                .SOKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22910)), 0)
                                .CreateDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(30266)), Nothing)
                                .Status = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(22924)), 0)
                                .Closed = SqlConnectionManager.GetBooleanValue(reader(Resources.StringTable.GetString(80062)), False)
                                .ClosedDate = SqlConnectionManager.GetDateValue(reader(Resources.StringTable.GetString(80078)), Nothing)
                            End With
                        End If
                        Dim itemShipKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100128)), 0)
                        If itemShipKey > 0 Then
                            Dim item As New DBGalaxyShipmentItem
                            With item
                                .ShipItemkey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(100102)), 0)
                                .ShipKey = itemShipKey
                                .LineItemKey = SqlConnectionManager.GetIntegerValue(reader(Resources.StringTable.GetString(86964)), 0)
                                .QtyPicked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23090)), Decimal.Zero)
                                .QtyPacked = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23112)), Decimal.Zero)
                                .QtyShipped = SqlConnectionManager.GetDecimalValue(reader(Resources.StringTable.GetString(23134)), Decimal.Zero)
                                .PickedFromSlotLocation = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(100150)), Nothing, True)
                            End With
                            shipment.Items.Add(item)
                        End If
                    End While
                End Using
                success = True
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(101298), ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' item is passed ByRef and its ShipItemkey is overwritten with the first column of the first
    ''' row that ExecuteScalar returns. Clearing the parameters first lets the same command be
    ''' reused after earlier calls, since the CommandText is also replaced here.
    ''' </summary>
    Private Function InsertShipmentItem(ByVal command As SqlCommand, ByRef item As GalaxyShipmentItem) As Boolean
        Dim success = False
        Try

            command.Parameters.Clear()
            command.CommandText = Resources.StringTable.GetString(102552)
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(97062), item.ShipKey))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(88736), item.LineItemKey))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(88790), item.QtyPicked))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(88814), item.QtyPacked))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(67136), item.QtyShipped))
            ' Unlike the numeric values, the slot location is added with a length of 50 and an
            ' extra flag.
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(103030), item.PickedFromSlotLocation, 50, True))
            ' CInt(Nothing) yields 0 when no row comes back, which fails the check below; a DBNull
            ' value makes CInt throw, and that is caught and logged. Example: a scalar of 1542
            ' sets ShipItemkey to 1542 and success to True.
            item.ShipItemkey = CInt(command.ExecuteScalar())
            success = item.ShipItemkey > 0

        Catch ex As Exception
            success = False
            ' The item's ToString output is logged along with the message, so the failing values
            ' can be traced.
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(103080), item.ToString, ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Finds the row by ShipItemkey and sends only the three quantities and the slot location, so
    ''' ShipKey and LineItemKey are never changed through this call.
    ''' </summary>
    Private Function UpdateShipmentItem(ByVal command As SqlCommand, ByVal item As GalaxyShipmentItem) As Boolean
        Dim success = False

        Try
            command.Parameters.Clear()
            command.CommandText = Resources.StringTable.GetString(103220)
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(88790), item.QtyPicked))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(88814), item.QtyPacked))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(67136), item.QtyShipped))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(103740), item.ShipItemkey))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter(Resources.StringTable.GetString(103030), item.PickedFromSlotLocation, 50, True))
            ' Success requires exactly one affected row: 0 (no item with this ShipItemkey, such as
            ' one whose key is still 0) or more than one both return False.
            success = command.ExecuteNonQuery = 1
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, Resources.StringTable.GetString(103768), item.ToString, ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Shared, so it uses no instance state; it opens its own connection from GlobalFunctions and
    ''' disposes it on leaving the Using block. Unlike the other methods here it has no Try, so
    ''' exceptions raised outside the called helpers propagate to the caller.
    ''' </summary>
    Private Shared Function LoadSageOrder(ByVal orderNumber As String, ByRef order As SageOrder) As Boolean
        Dim success = False


        order = Nothing

        Using connection As New SqlConnection(GlobalFunctions.GetSage500ConnectionString)
            ' OpenConnection decides whether any load runs; when it returns False, order stays
            ' Nothing and False is returned.
            If OpenConnection(connection, "") Then

                success = TryLoadSageOrder(connection, orderNumber, order)

                ' Codes are loaded only when the order was found; if TryLoadSageOrder succeeds but
                ' leaves order as Nothing, the codes step is skipped and True is returned.
                If success = True AndAlso order IsNot Nothing Then
                    ' This result replaces success, so a failure here returns False even though
                    ' the ByRef order has already been filled.
                    success = TryLoadCodes(connection, order.SalesOrder.SOKey, order.SalesOrder.ExtComments)
                End If

            Else
                success = False

            End If
        End Using

        Return success
    End Function
End Class
