' Wraps a station's master record and its status, tracking logon, logoff and the latest
' transaction with its time. StationLoggedOn and StationLoggedOff stamp the current time, record
' the transaction name and set StnStatus.IsOnLine, while LogTransaction only updates the last
' transaction. Name, Description and IPAddress read through StnMaster, so they need it set.
Imports System.Runtime.Serialization

<DataContract>
Public Class StationInfo

    <DataMember>
    Public StnMaster As StationMaster

    <DataMember>
    Public StnStatus As StationStatus

    <DataMember>
    Public LastTxTime As DateTime

    <DataMember>
    Public LastTransaction As String

    <DataMember>
    Public LoggedOn As DateTime

    <DataMember>
    Public LoggedOff As DateTime

    Public Sub New(StnMaster As StationMaster, StnStatus As StationStatus)
        Me.StnMaster = StnMaster
        Me.StnStatus = StnStatus
    End Sub

    Public Sub StationLoggedOn()
        LoggedOn = DateTime.Now
        LastTransaction = "LogIn"
        LastTxTime = LoggedOn
        ' Needs StnStatus to be set, unlike the IsOnLine property, which checks for Nothing.
        StnStatus.IsOnLine = True
    End Sub

    Public Sub StationLoggedOff()
        LoggedOff = DateTime.Now
        LastTransaction = "LogOff"
        LastTxTime = LoggedOff
        StnStatus.IsOnLine = False
    End Sub

    Public Sub LogTransaction(TransactionType As String)
        LastTxTime = DateTime.Now
        LastTransaction = TransactionType
    End Sub

    ''' <summary>
    ''' Same value as Name, so two stations with one name share an ID.
    ''' </summary>
    Public ReadOnly Property UniqueID As String
        Get
            Return Me.Name
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return StnMaster.Name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return StnMaster.Description
        End Get
    End Property

    Public ReadOnly Property IPAddress As String
        Get
            Return StnMaster.IPAddress
        End Get
    End Property

    Public ReadOnly Property IsOnLine As Boolean
        Get
            Return Me.StnStatus IsNot Nothing AndAlso Me.StnStatus.IsOnLine
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Reads Name and IPAddress through StnMaster, so calling ToString needs StnMaster set.
        Dim s As String = String.Format("Name:{0}, IPAddress:{1}, IsOnLine:{2}, LastTxTime:{3}, LastTransaction:{4}, LoggedOn:{5}, LoggedOff:{6}", Name, IPAddress, IsOnLine.ToString, LastTxTime.ToString, LastTransaction, LoggedOn.ToString, LoggedOff.ToString)
        Return s
    End Function

End Class
