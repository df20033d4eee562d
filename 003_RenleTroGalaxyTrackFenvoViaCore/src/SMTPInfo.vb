Imports System.Runtime.Serialization

''' <summary>
''' A class representing an email SMTP Info
''' </summary>
<Serializable()>
<DataContract()>
Public Class SMTPSettingsResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Gets a SMTPInfo containing the connection settings
    ''' </summary>
    <DataMember()>
    Public Info As SMTPInfo

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SMTPSettingsResponse" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SMTPSettingsResponse" /> class.
    ''' </summary>
    ''' <param name="ErrCode">A RenleTro.GalaxyTrack.FenvoVia.Core.ErrorCode enumeration indicating the error code (Error or Success).</param>
    ''' <param name="ErrMsg">A String containing the Error Message.</param>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        ' Unlike the list responses, nothing is initialized here, so Info stays Nothing on an
        ' error response.
        MyBase.New()
        SetError(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SMTPSettingsResponse" /> class.
    ''' </summary>
    ''' <param name="info">A SMTPInfo containing the connection settings.</param>
    Public Sub New(ByVal info As SMTPInfo)
        MyBase.New()
        Me.Info = info
    End Sub
End Class

''' <summary>
''' A class representing an email SMTP Info
''' </summary>
<Serializable()>
<DataContract()>
Public Class SMTPInfo

    ''' <summary>
    ''' New Byte(31) gives 32 elements and New Byte(15) gives 16, because VB takes the upper bound,
    ''' not the length. These are Shared, so changing one affects every instance and makes passwords
    ''' encrypted before the change unreadable.
    ''' </summary>
    Friend Shared EmbeddedResource1 As Byte() = New Byte(31) {}
    Friend Shared EmbeddedResource2 As Byte() = New Byte(15) {}
    Friend Shared EmbeddedResource3 As Byte() = New Byte(15) {}
    Friend Shared EmbeddedResource4 As Byte() = New Byte(15) {}
    Friend Shared EmbeddedResource5 As Byte() = New Byte(31) {}
    Friend Shared EmbeddedResource6 As Byte() = New Byte(31) {}
    Friend Shared EmbeddedResource7 As Byte() = New Byte(31) {}

    ''' <summary>
    ''' The SMTP Server
    ''' </summary>
    <DataMember()>
    Public Property SMTPServer As String

    ''' <summary>
    ''' The SMTP Port
    ''' </summary>
    <DataMember()>
    Public Property SMTPPort As Integer

    ''' <summary>
    ''' The SMTP username
    ''' </summary>
    <DataMember()>
    Public Property SMTPUserName As String

    ''' <summary>
    ''' The SMTP password
    ''' </summary>
    <DataMember()>
    Public Property SMTPPassword As String
        Get
            ' Decrypts on every read and must use the same two arrays, in the same order, as the
            ' setter. Reading before any password is set throws, since Convert.FromBase64String
            ' rejects Nothing.
            Return Utility.Security.DecryptStringAES(Convert.FromBase64String(_SMTPPassword), EmbeddedResource5, EmbeddedResource4)
        End Get
        Set(ByVal value As String)
            ' Only Base64 ciphertext is kept in the field. DataContract serialization goes through
            ' this getter and setter, so the message carries the plain value and it is
            ' re-encrypted on receipt.
            _SMTPPassword = Convert.ToBase64String(Utility.Security.EncryptStringAES(value, EmbeddedResource5, EmbeddedResource4))
        End Set
    End Property
    Private _SMTPPassword As String

    ''' <summary>
    ''' The email subject line
    ''' </summary>
    <DataMember()>
    Public Property EmailSubject As String

    ''' <summary>
    ''' The email text body
    ''' </summary>
    <DataMember()>
    Public Property EmailTextBody As String

    ''' <summary>
    ''' The email reply to address
    ''' </summary>
    <DataMember()>
    Public Property EmailReplyToAddress As String

    ''' <summary>
    ''' The email from name
    ''' </summary>
    <DataMember()>
    Public Property EmailFromName As String

    ''' <summary>
    ''' Creates a new instance of an SMTPInfo object
    ''' </summary>
    Public Sub New(ByVal Server As String, ByVal Port As Integer, ByVal UserName As String, ByVal Password As String)
        SMTPServer = Server
        SMTPPort = Port
        SMTPUserName = UserName
        ' Assigning through the property rather than the field is what encrypts the password.
        SMTPPassword = Password
    End Sub
End Class
