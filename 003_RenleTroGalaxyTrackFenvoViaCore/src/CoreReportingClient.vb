' Calls the reporting service through WCF. CoreReportingClient is a proxy whose operations forward
' to the channel and whose Dispose closes or aborts that channel. CoreReportingClientControl opens
' one such proxy per request, using an endpoint configuration name, and hands the reply back
' through a ByRef argument. It also returns True or False for success, and never leaves reply as
' Nothing when it returns normally.
Imports System.ServiceModel

Public Class CoreReportingClient
    Inherits ClientBase(Of ICoreReporting)
    Implements ICoreReporting
    Implements IDisposable

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' Each operation passes its arguments unchanged to the service channel and returns the reply
    ''' as it arrives, including Nothing.
    ''' </summary>
    Public Function GetUserActivityBySalesOrderNumber(ByVal SalesOrderNbr As String) As UserActivityListResponse Implements ICoreReporting.GetUserActivityBySalesOrderNumber
        Return MyBase.Channel.GetUserActivityBySalesOrderNumber(SalesOrderNbr)
    End Function

    Public Function GetUserActivityByCustomerNumber(ByVal CustNbr As String, ByVal BeginDate As Date, ByVal EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByCustomerNumber
        Return MyBase.Channel.GetUserActivityByCustomerNumber(CustNbr, BeginDate, EndDate)
    End Function

    Public Function GetUserActivityByDateRange(ByVal BeginDate As Date, ByVal EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByDateRange
        Return MyBase.Channel.GetUserActivityByDateRange(BeginDate, EndDate)
    End Function

    Public Function GetCurrentBackOrderItems() As BackOrderItemListResponse Implements ICoreReporting.GetCurrentBackOrderItems
        Return MyBase.Channel.GetCurrentBackOrderItems()
    End Function

    Public Function GetCartList() As CartListResponse Implements ICoreReporting.GetCartList
        Return MyBase.Channel.GetCartList()
    End Function


    Public Function GetUserActivityByDataField(DataField As String, BeginDate As Date, EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByDataField
        Return MyBase.Channel.GetUserActivityByDataField(DataField, BeginDate, EndDate)
    End Function


    ''' <summary>
    ''' The report operations return bare lists, which have no CoreMessage error fields, and
    ''' CoreReportingClientControl has no wrapper for them.
    ''' </summary>
    Public Function GetPickReport(ReportType As Integer, ReportDate As Date, ShippingPriority As Integer) As System.Collections.Generic.List(Of PickOrder) Implements ICoreReporting.GetPickReport
        Return MyBase.Channel.GetPickReport(ReportType, ReportDate, ShippingPriority)
    End Function

    Public Function GetDaysOnBackorderReport(ReportType As Integer, ReportDate As Date) As System.Collections.Generic.List(Of DaysOnBackorderReport) Implements ICoreReporting.GetDaysOnBackorderReport
        Return MyBase.Channel.GetDaysOnBackorderReport(ReportType, ReportDate)
    End Function

    Public Function GetBOReport(ReportType As Integer) As System.Collections.Generic.List(Of BOReport) Implements ICoreReporting.GetBOReport
        Return MyBase.Channel.GetBOReport(ReportType)
    End Function

    ''' <summary>
    ''' Runs at the end of each Using block in CoreReportingClientControl.
    ''' </summary>
    Private Sub DisposeChannel() Implements IDisposable.Dispose
        ' Close on a faulted channel throws, so a faulted channel is only aborted.
        If MyBase.State = CommunicationState.Faulted Then
            MyBase.Abort()
            Return
        End If
        ' Close can fail with CommunicationException or TimeoutException, and aborting still
        ' releases the channel in those cases; any other exception type propagates out of Dispose.
        Try
            MyBase.Close()
        Catch ex As CommunicationException
            MyBase.Abort()
        Catch ex As System.TimeoutException
            MyBase.Abort()
        End Try
    End Sub
End Class

Public Class CoreReportingClientControl

    ''' <summary>
    ''' The only constructor always replaces this initial value.
    ''' </summary>
    Private pEndPointName As String = "CoreWCFEndPoint"

    Public Sub New(ByVal EndPointName As String)
        pEndPointName = EndPointName
    End Sub

    ''' <summary>
    ''' No channel is kept between calls, so there is nothing to close here, and the new name takes
    ''' effect on the next request.
    ''' </summary>
    Public Sub Restart(EndPointName As String)
        pEndPointName = EndPointName
    End Sub

    Public Function GetCurrentBackOrderItems(ByRef reply As BackOrderItemListResponse) As Boolean
        ' Cleared first, so that if the service call throws, the caller's variable holds Nothing
        ' rather than an older reply; the exception is not caught and leaves after Using has
        ' disposed the client.
        reply = Nothing
        ' A new proxy is used for each request, and Dispose closes or aborts it before the reply
        ' is examined.
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetCurrentBackOrderItems()
        End Using
        ' A Nothing reply becomes a ServerFault response, so the caller always has an ErrCode and
        ' ErrMsg to read.
        If reply Is Nothing Then reply = New BackOrderItemListResponse(ErrorCode.ServerFault, "Null response from service")
        ' Returns True only when the reply's ErrCode is numerically zero; for example, the
        ' substituted ServerFault reply gives False, and reply still holds it for the caller.
        Return reply.IsError = False
    End Function


    Public Function GetUserActivityBySalesOrderNumber(ByVal SalesOrderNbr As String, ByRef reply As UserActivityListResponse) As Boolean
        reply = Nothing
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetUserActivityBySalesOrderNumber(SalesOrderNbr)
        End Using
        ' Uses the same reset, per-call proxy, null substitution and result rule as
        ' GetCurrentBackOrderItems, as do the wrappers below.
        If reply Is Nothing Then reply = New UserActivityListResponse(ErrorCode.ServerFault, "Null response from service")
        Return reply.IsError = False
    End Function

    Public Function GetUserActivityByCustomerNumber(ByVal CustNbr As String, ByVal BeginDate As Date, ByVal EndDate As Date, ByRef reply As UserActivityListResponse) As Boolean
        reply = Nothing
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetUserActivityByCustomerNumber(CustNbr, BeginDate, EndDate)
        End Using
        If reply Is Nothing Then reply = New UserActivityListResponse(ErrorCode.ServerFault, "Null response from service")
        Return reply.IsError = False
    End Function

    Public Function GetUserActivityByDateRange(ByVal BeginDate As Date, ByVal EndDate As Date, ByRef reply As UserActivityListResponse) As Boolean
        reply = Nothing
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetUserActivityByDateRange(BeginDate, EndDate)
        End Using
        If reply Is Nothing Then reply = New UserActivityListResponse(ErrorCode.ServerFault, "Null response from service")
        Return reply.IsError = False
    End Function

    Public Function GetUserActivityByDataField(ByVal DataField As String, ByVal BeginDate As Date, ByVal EndDate As Date, ByRef reply As UserActivityListResponse) As Boolean
        reply = Nothing
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetUserActivityByDataField(DataField, BeginDate, EndDate)
        End Using
        If reply Is Nothing Then reply = New UserActivityListResponse(ErrorCode.ServerFault, "Null response from service")
        Return reply.IsError = False
    End Function

    ''' <summary>
    ''' The service is called with no arguments; a Nothing reply becomes a ServerFault
    ''' CartListResponse.
    ''' </summary>
    Public Function GetCartList(ByRef reply As CartListResponse) As Boolean
        reply = Nothing
        Using client As CoreReportingClient = New CoreReportingClient(pEndPointName)
            reply = client.GetCartList()
        End Using
        If reply Is Nothing Then reply = New CartListResponse(ErrorCode.ServerFault, "Null response from service")
        Return reply.IsError = False
    End Function

End Class
