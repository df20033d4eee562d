' Holds the core service's shared helpers: the Sage shipment payload built from a packed
' GalaxyOrder, reading and logging email alerts in the EmailAlert table, and opening SQL
' connections while tracking database connection state. LoadEmailAlerts and SaveEmailAlertLog both
' open their connections through OpenConnection. OpenConnection passes each open attempt to
' SetServiceState, which updates DefaultStatus or SecondaryStatus according to the connection's
' catalog. SetServiceState raises DBConnectionStateChangeEvent only when that state actually
' changes. GetClientAddress reads the caller's address from the current WCF operation context.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Discovery
Imports RenleTro.Logger
Imports RenleTro.Utils
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports MimeKit.Text
Imports Westwind.Utilities
Imports RenleTro.GalaxyTrack.FenvoVia.Core.ServiceStatus
''' <summary>
''' the core service which does everything
''' </summary>
Partial Public Class GalaxyTrackCoreService
    Implements ICoreService
#Region "Private class level variables"

  Public Delegate Sub ClientConnectionChangeDelegate(StnMaster As StationMaster, IsLoggedOn As Boolean)
  Public Delegate Sub ClientStatusUpdatedDelegate(StnMaster As StationMaster, StnStatus As StationStatus)
  Public Delegate Sub ClientTransactionReceivedDelegate(StnMaster As StationMaster, TransactionType As String)

  Private Enum GalaxyLineItemUpdateType
    QtyPicked
    QtyPacked
    QtyShipped
    QtyOrdered
  End Enum

  ''' <summary>
  ''' class used to send shipments to Sage500
  ''' </summary>
  ''' <remarks></remarks>
  Public Class SageShipment
    Public SessionKey As Integer
    Public PostShipments As Integer = 0
    Public InvoiceDate As Date
    Public PostDate As Date
    Public ShipDate As Date
    Public GLPostingComment As String
    ''' <summary>
    ''' Taken from the app configuration each time an instance is created, so a configuration change
    ''' affects only shipments built afterwards.
    ''' </summary>
    Public DistInsufQtyNonTrackNoBin As Integer = App.Configuration.DistInsufQtyNonTrackNoBin
    Public PickProcessType As Integer = 0
    Public RefShipmentNo As String
    Public ERPCompanyID As String = "GT" 'create a COMPANY named GT in sage
    Public Warehouse As String = "01" 'create a WAREHOUSE named 01 in sage
    Public FreightAllocMeth As Integer
    Public FreightAmount As Double
    Public ShipMethod As String
    Public SONumber As String
    Public ShipmentLines As New List(Of SageShipmentLine)
    Public RefPackageNo As String
    Public CartonID As String = "CTN"
    Public FreightClassID As String
    Public GrossWeight As Double
    Public ShipTrackNo As String

    ''' <summary>
    ''' Sets all three dates to the same local "now", so a new shipment invoices, posts and ships on
    ''' the day it is built unless a caller overrides them.
    ''' </summary>
    Public Sub New()

      ShipDate = Date.Now
      InvoiceDate = Date.Now
      PostDate = Date.Now
    End Sub

    ''' <summary>
    ''' The shipment of a packed order in the posting session given: one line per shipment item,
    ''' numbered from 1.
    ''' </summary>
    Public Sub New(SessionKey As Integer, Order As GalaxyOrder)
      ' Chains to the parameterless constructor first, so the dates are set before the order
      ' fields are copied.
      Me.New()
      Me.SessionKey = SessionKey
      ' The shipment key serves as both the shipment reference and the package reference, so each
      ' shipment is sent as a single package.
      RefShipmentNo = CStr(Order.Shipment.ShipKey)
      RefPackageNo = RefShipmentNo
      SONumber = Order.SalesOrder.TranNo
      ShipMethod = Order.SalesOrder.ShipMethodId
      For Each item In Order.Shipment.Items
        ' Count + 1 numbers the lines from 1 in item order; for example, the third item gets
        ' RefShipmentLine "3".
        ShipmentLines.Add(New SageShipmentLine(ShipmentLines.Count + 1, item))
      Next
    End Sub

  End Class


  ''' <summary>
  ''' class to store Sage Shipment lines in
  ''' </summary>
  ''' <remarks></remarks>
  Public Class SageShipmentLine

    Public RefShipmentLine As String
    Public SOLineNumber As Integer 'SOLine.LineNbr value used to connect Sage StockItems
    Public Item As String
    Public Kit As Integer = 0
    Public KitItem As String

    Public QtyShipped As Double

    Public Sub New(RefShipmentLine As Integer, GSI As GalaxyShipmentItem)


      Me.RefShipmentLine = CStr(RefShipmentLine)
      Me.SOLineNumber = GSI.SOLineNo
      Me.Item = GSI.ItemID
      ' No kit component is sent, and Kit keeps its default of 0, so every line goes as a plain
      ' stock item.
      Me.KitItem = Nothing
      ' The quantity sent as shipped is the packed quantity of the Galaxy item.
      Me.QtyShipped = GSI.QtyPacked

    End Sub

  End Class

#End Region

#Region "private shared functions"

  ''' <summary>
  ''' returns a list of email alert observations
  ''' </summary>
  ''' <param name="EmailAlertKey"></param>
  ''' <param name="ResultList"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Friend Shared Function LoadEmailAlerts(ByVal EmailAlertKey As Integer,
                                     ByRef ResultList As List(Of EmailAlertObservation)) As Boolean

    ' ResultList is replaced at the start, so on any failure the caller gets an empty list instead
    ' of its old contents.
    ResultList = New List(Of EmailAlertObservation)
    ' Keyed by alert key so results come back in ascending key order; a duplicate key throws,
    ' which the Catch below turns into a False result.
    Dim workList As New SortedList(Of Long, EmailAlertObservation)

    Try

      Using oConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

        Dim errMsg As String = ""
        If OpenConnection(oConn, errMsg) Then

          Using comm As New SqlCommand("

                SELECT EmailAlertKey
                      ,AlertTime
                      ,AlertType 
			          ,EmailSubject, EmailBody
                FROM EmailAlert
                WHERE EmailAlertKey = @EmailAlertKey", oConn)

            comm.Parameters.AddWithValue("@EmailAlertKey", EmailAlertKey)

            Using oReader = comm.ExecuteReader

              While oReader.Read

                Dim emailAlertObservation As New EmailAlertObservation

                ' Columns are matched by name, so their order in the SELECT doesn't matter; names
                ' the query doesn't select are never matched.
                For i As Integer = 0 To oReader.FieldCount - 1

                  ' errMsg is reused here to hold the current column name.
                  errMsg = oReader.GetName(i)

                  Select Case errMsg

                    Case "EmailAlertKey"
                      ' A null key stops the whole load and returns False, and rows already read
                      ' are dropped.
                      If Convert.IsDBNull(oReader(i)) Then
                        AppLogger.LogMsg(LogLevel.Fatal, "Cannot get EmailAlertKey")
                        Return False
                      Else
                        ' A key that can't be read becomes -1 before it is narrowed to Integer.
                        emailAlertObservation.alertKey = CInt(GetLongValue(oReader(i), -1))
                      End If

                    Case "AlertTime"
                      emailAlertObservation.AlertTime = GetDateValue(oReader(i), Nothing)

                    Case "AlertType"
                      emailAlertObservation.AlertType = GetIntegerValue(oReader(i), 0)

                    Case "EmailSubject"
                      emailAlertObservation.EmailSubject = GetStringValue(oReader(i), "", True)

                    Case "EmailBody"
                      emailAlertObservation.EmailBody = GetStringValue(oReader(i))

                    Case "EmailAttachment"
                      emailAlertObservation.EmailAttachment = GetStringValue(oReader(i))

                    Case "ProcessTime"
                      emailAlertObservation.ProcessTime = GetDateValue(oReader(i), Nothing)

                    Case "ErrorCode"
                      emailAlertObservation.ErrorCode = GetIntegerValue(oReader(i), -1)

                    Case "ErrorMsg"
                      emailAlertObservation.ErrorMsg = GetStringValue(oReader(i))

                  End Select
                Next

                workList.Add(CLng(emailAlertObservation.alertKey), emailAlertObservation)

              End While
            End Using
          End Using
        End If
      End Using

      ResultList.AddRange(workList.Values)
      ' True only when at least one row was read; a failed open or no matching row gives False
      ' with an empty list.
      Return (ResultList IsNot Nothing) And (ResultList.Count > 0)

    Catch ex As Exception

      AppLogger.LogMsg(LogLevel.Fatal, String.Format("Error getting email alerts for processing: {0}", ex))

    End Try

    ' Reached only after an exception has been logged.
    Return False

  End Function

  ''' <summary>
  ''' used to update station email alerts
  ''' </summary>
  ''' <param name="EmailAlertKey"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Friend Shared Function SaveEmailAlertLog(ByVal EmailAlertKey As Long, ByVal errCode As Integer, errMsg As String) As Boolean

    Dim RtnVal As Boolean = False
    Try

      Using oConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        Dim errMessage As String = ""
        If OpenConnection(oConn, errMessage) Then

          Using oComm As New SqlClient.SqlCommand("

            UPDATE EmailAlert SET 
				ProcessTime = @ProcessTime, 
				ErrorCode = @ErrorCode, 
				ErrorMsg = @ErrorMsg 
			WHERE EmailAlertKey = @EmailAlertKey", oConn)

            ' The process time is the server's local time at the moment of logging, not the time
            ' the alert was raised.
            oComm.Parameters.Add(AsSqlParameter("@ProcessTime", DateTime.Now, False))
            oComm.Parameters.AddWithValue("@ErrorCode", errCode)
            oComm.Parameters.Add(AsSqlParameter("@ErrorMsg", errMsg, 5000, True))
            oComm.Parameters.AddWithValue("@EmailAlertKey", EmailAlertKey)

            ' Counts as success only when exactly one row changed, so an unknown key returns False
            ' without an error.
            RtnVal = oComm.ExecuteNonQuery() = 1

          End Using
        End If
      End Using


    Catch ex As Exception

      AppLogger.LogMsg(LogLevel.Fatal, String.Format("Failure in update email alert: {0}", ex))

    End Try

    Return RtnVal

  End Function

  ''' <summary>
  ''' Opens and at once disposes a connection, and the open also updates the tracked state if the
  ''' catalog is a monitored one.
  ''' </summary>
  Friend Shared Function TestConnection(ConnStr As String)

    Dim RtnVal As Boolean = False
    Dim errMsg As String = ""

    Using oConn As New SqlConnection(ConnStr)
      RtnVal = OpenConnection(oConn, errMsg)
    End Using

    Return RtnVal

  End Function

  ''' <summary>
  ''' Never throws on an open failure: the message goes to errMsg and the log, and the result is
  ''' False.
  ''' </summary>
  Friend Shared Function OpenConnection(ByVal oConn As SqlConnection, Optional ByRef errMsg As String = "") As Boolean

    Dim RtnVal As Boolean = False
    Try

      oConn.Open()
      RtnVal = (oConn.State = ConnectionState.Open)

    Catch ex As Exception

      RtnVal = False
      errMsg = ex.Message
      AppLogger.LogMsg(LogLevel.Error, "SQL database error: {0}", ex.Message)

    End Try

    'track SQL status
    Select Case oConn.Database

      ' SqlConnection.Database gives the connection string's catalog even when the open failed, so
      ' failures are tracked too; other catalogs update no status.
      Case App.Configuration.SQLGalaxyTrackInitialCatalog
        SetServiceState(DefaultStatus, RtnVal, errMsg)

      Case App.Configuration.SQLSage500InitialCatalog
        SetServiceState(SecondaryStatus, RtnVal, errMsg)

    End Select

    Return RtnVal

  End Function

  ''' <summary>
  ''' ErrMsg is overwritten on every call, including successful ones, so a later success replaces an
  ''' earlier error text.
  ''' </summary>
  Private Shared Sub SetServiceState(svcStatus As ServiceStatus, bolStatus As Boolean, errMsg As String)

    Dim newState As ServiceStatus.ServiceState = 0

    svcStatus.ErrMsg = errMsg

    If bolStatus Then
      newState = ServiceState.Connected
    Else
      newState = ServiceState.NotConnected
    End If

    ' Notifies only on transitions; for example, ten failed opens in a row raise the event once,
    ' on the first.
    If svcStatus.State <> newState Then
      svcStatus.State = newState
      ' Checked because no handler may be attached.
      If DBConnectionStateChangeEvent IsNot Nothing Then
        DBConnectionStateChangeEvent.Invoke(svcStatus)
      End If
    End If

  End Sub

  Friend Shared Function GetClientAddress() As String

    ' Must run inside a WCF service operation, where OperationContext.Current is set; TryCast with
    ' ?. yields Nothing when the remote endpoint property isn't of that type.
    Return TryCast(OperationContext.Current.IncomingMessageProperties(RemoteEndpointMessageProperty.Name), RemoteEndpointMessageProperty)?.Address

  End Function

#End Region

End Class
