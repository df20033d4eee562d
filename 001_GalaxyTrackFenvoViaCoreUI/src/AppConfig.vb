' Keeps the UI's persisted settings (window bounds and state, endpoint name, last user, shipping
' email text) on top of the Westwind AppConfiguration base. The constructor fills every property
' through SetDefaults, so any value the stored file lacks keeps its default. App holds one shared
' instance and calls Initialize on it, which in the Westwind library gets its provider from
' OnCreateDefaultProvider: a CoreConfig.config file in the CoreAppDataPath folder, created on
' demand.
Imports Westwind.Utilities.Configuration

Public Class AppConfig
    Inherits AppConfiguration

#Region "Contants"

    Private Const CONST_APPNAME As String = "CabineTRACK.FenvoVia.CoreUI"
    Private Const CONST_ENCRYPTION_KEY As String = ""
    ''' <summary>
    ''' ReadOnly rather than Const, because a Rectangle structure cannot be a constant; the default
    ''' is a zero-size rectangle at the origin.
    ''' </summary>
    Private ReadOnly CONST_DEFAULT_RECTANGLE As New System.Drawing.Rectangle(0, 0, 0, 0)
    Private Const CONST_DEFAULT_WINDOW_STATE As FormWindowState = FormWindowState.Normal
    Private Const CONST_DEFAULT_KEEP_WINDOW_ON_TOP As Boolean = False
    Private Const CONST_DEFAULT_MINIMIZE_TO_SYSTRAY As Boolean = False
    Private Const CONST_DEFAULT_COREENDPOINT_NAME As String = "netTcp_CoreUI"
    Private Const CONST_DEFAULT_LAST_USER_LOGGED_IN As String = ""
    Private Const CONST_DEFAULT_EMAIL_SUBJECT As String = "Your Order Just Shipped"
    Private Const CONST_DEFAULT_EMAIL_BODY As String = "Thank you for placing an order with FenvoVia. Attached is the pack slip for your order that shipped from Fort Wayne, Indiana." & vbCrLf & vbCrLf & "Have a great day."
    Private Const CONST_DEFAULT_EMAIL_REPLY_TO_EMAIL_ADDRESS As String = "sales@fenvovia.com"

#End Region

#Region " Properties "

    Public Property StationViewOrder As String
    Public Property Bounds As System.Drawing.Rectangle
    Public Property WindowState As System.Windows.Forms.FormWindowState
    Public Property KeepWindowOnTop As Boolean
    Public Property MinimizeToSysTray As Boolean
    Public Property CoreEndpointName As String
    Public Property LastUserLoggedIn As String
    Public Property EmailSubject As String
    Public Property EmailTextBody As String
    Public Property EmailReplyToEmailAddress As String


#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Public, so callers can reset the instance; the constructor also calls it before any load.
    ''' </summary>
    Public Sub SetDefaults()
        StationViewOrder = ""
        Bounds = CONST_DEFAULT_RECTANGLE
        WindowState = CONST_DEFAULT_WINDOW_STATE
        KeepWindowOnTop = CONST_DEFAULT_KEEP_WINDOW_ON_TOP
        MinimizeToSysTray = CONST_DEFAULT_MINIMIZE_TO_SYSTRAY
        CoreEndpointName = CONST_DEFAULT_COREENDPOINT_NAME
        LastUserLoggedIn = CONST_DEFAULT_LAST_USER_LOGGED_IN
        EmailSubject = CONST_DEFAULT_EMAIL_SUBJECT
        EmailTextBody = CONST_DEFAULT_EMAIL_BODY
        EmailReplyToEmailAddress = CONST_DEFAULT_EMAIL_REPLY_TO_EMAIL_ADDRESS
    End Sub

#End Region

#Region " Public Constructors "

    Sub New()
        SetDefaults()
    End Sub

#End Region

#Region " Protected Functions "

    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider

        Dim xmlProvider As XmlFileConfigurationProvider(Of AppConfig) = New XmlFileConfigurationProvider(Of AppConfig)

        ' The folder must exist before the provider reads or writes the config file in it.
        If IO.Directory.Exists(GalaxyTrack.FenvoVia.CoreUI.CoreAppDataPath) = False Then
            IO.Directory.CreateDirectory(GalaxyTrack.FenvoVia.CoreUI.CoreAppDataPath)
        End If
        ' The file's section name comes from the caller, so several sections could share one
        ' CoreConfig.config.
        Dim cfg As New ConfigurationFileConfigurationProvider(Of AppConfig)() With
            {
                .ConfigurationSection = sectionName,
                .ConfigurationFile = IO.Path.Combine(GalaxyTrack.FenvoVia.CoreUI.CoreAppDataPath, "CoreConfig.config"),
                .EncryptionKey = CONST_ENCRYPTION_KEY,
                .PropertiesToEncrypt = ""
            }


        Return cfg

    End Function

#End Region

End Class

Public Class App

    ''' <summary>
    ''' The Configuration field initializer runs before this body, so Initialize always acts on an
    ''' instance already holding defaults.
    ''' </summary>
    Shared Sub New()
        Configuration.Initialize
    End Sub

    Public Shared Configuration As New AppConfig()

End Class
