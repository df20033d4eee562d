' Defines the WCF data contracts exchanged with the service: an abstract CoreMessage that carries
' a send time, an error code and an error text, and two responses that add a payload to it. A new
' message starts as a success, stamped with the current local time. SetError and ClearError change
' the outcome later, and IsError and IsTxError read it back from the numeric code. The derived
' ToString overrides feed DebuggerDisplay, so the debugger shows the error state plus either a
' count or the order text.
Imports RenleTro.GS1
Imports RenleTro.Logger
Imports System.Runtime.Serialization
Imports System.ServiceModel

''' <summary>
''' Base class for all messages passed between the client and the service.  Contains all 
''' data members that are common to all messages (time sent and error result)
''' </summary>
<DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/RenleTro.CabineTRACK.Evvero.Core")>
Public MustInherit Class CoreMessage

    ''' <summary>
    ''' IsRequired=True on all three base members means the DataContractSerializer rejects a message
    ''' that lacks any of them. Order 0 to 2 fixes their position, and the members of derived
    ''' contracts are serialized after them.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)>
    Public CurrentTime As Date
    <DataMember(IsRequired:=True, Order:=1)>
    Public ErrCode As ErrorCode
    <DataMember(IsRequired:=True, Order:=2)>
    Public ErrMsg As String

    Public Sub New()
        CurrentTime = Date.Now
        ErrCode = ErrorCode.Success
        ErrMsg = ""
    End Sub
    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        ' Runs the parameterless constructor first, so CurrentTime is stamped before the error
        ' fields are overwritten.
        Me.New
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub
    ''' <summary>
    ''' Copies the other message's fields, including its original time stamp, so this copy is not
    ''' restamped; Msg must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal Msg As CoreMessage)
        CurrentTime = Msg.CurrentTime
        ErrCode = Msg.ErrCode
        ErrMsg = Msg.ErrMsg
    End Sub
    Public Sub SetError(ByVal ErrCode As ErrorCode)
        ' The enum member's name becomes the text; for example, ErrorCode.ServerFault gives
        ' "ServerFault".
        SetError(ErrCode, ErrCode.ToString)
    End Sub
    Public Sub SetError(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub
    ''' <summary>
    ''' Unlike SetError, this also restamps CurrentTime.
    ''' </summary>
    Public Sub ClearError()
        CurrentTime = Date.Now
        ErrCode = ErrorCode.Success
        ErrMsg = ""
    End Sub
    Public ReadOnly Property IsError() As Boolean
        Get
            Return CInt(ErrCode) <> 0
        End Get
    End Property
    Public ReadOnly Property IsTxError() As Boolean
        Get
            ' Codes numbered 24 and above count here, and each of them also counts under IsError
            ' because it is nonzero.
            Return CInt(ErrCode) >= 24
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return String.Format("ErrorCode: {0} ErrorMessage: '{1}'", ErrCode.ToString, ErrMsg)
    End Function

End Class


<DataContract, CLSCompliant(False)>
<Serializable()>
<System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
Public Class SalesOrderListResponse
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public SalesOrders As List(Of GalaxySalesOrder)

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
    Public Sub New(ByVal SalesOrders As List(Of GalaxySalesOrder))
        ' Always builds a fresh list. A Nothing argument therefore gives an empty list rather than
        ' Nothing, and adding to or removing from the caller's list later is not seen here.
        Me.SalesOrders = New List(Of GalaxySalesOrder)
        If SalesOrders IsNot Nothing Then
            Me.SalesOrders.AddRange(SalesOrders)
        End If
    End Sub
    Public Overrides Function ToString() As String
        If SalesOrders IsNot Nothing Then
            Return String.Format(MyBase.ToString & ", Count: {0}", SalesOrders.Count.ToString)
        Else
            Return MyBase.ToString
        End If
    End Function
End Class


<DataContract, CLSCompliant(False)>
<Serializable()>
<System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
Public Class GalaxyOrderResponse
    Inherits CoreMessage


    ''' <summary>
    ''' Sales order
    ''' </summary>
    <DataMember(Order:=0)>
    Public Order As GalaxyOrder

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(Order As GalaxyOrder)
        Me.New()
        ' Order must not be Nothing, because Clone is called on it; the result of Clone is stored,
        ' not the argument.
        Me.Order = Order.Clone
    End Sub

    Public Overrides Function ToString() As String
        ' If Order.ToString throws, the exception is logged as a warning and the base error text
        ' is returned instead.
        Try
            If Order IsNot Nothing Then
                Return Order.ToString
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, "GetTxString Exception: {0}", ex.ToString)
        End Try
        Return MyBase.ToString()
    End Function


End Class
