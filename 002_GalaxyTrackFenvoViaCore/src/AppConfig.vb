Imports Westwind.Utilities.Configuration

''' <summary>
''' The service's settings, kept in CoreConfig.config in the service's data folder. The defaults
''' point at this machine.
''' </summary>
Public Class AppConfig
    Inherits AppConfiguration

    Public Property SQLServerAddress As String = "127.0.0.1"
    Public Property SQLServerPort As Integer = 14330
    Public Property SQLUserName As String = "sa"
    Public Property SQLPassword As String = ""
    Public Property SQLGalaxyTrackInitialCatalog As String = "GalaxyTrack"
    Public Property SQLSage500InitialCatalog As String = "Sage500"
    Public Property SMTPServer As String = "127.0.0.1"
    Public Property SMTPPort As Integer = 25
    Public Property SMTPUserName As String = ""
    Public Property SMTPPassword As String = ""
    Public Property UseSageShipping As Boolean = True
    Public Property SageWarehouse As String = "01"
    Public Property DistInsufQtyNonTrackNoBin As Integer = 0
    Public Property EmailReplyToEmailAddress As String = ""
    Public Property EmailSubject As String = "Your Order Just Shipped"
    Public Property EmailTextBody As String = "Attached is the pack slip for your order."

    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider
        IO.Directory.CreateDirectory(CoreAppDataPath())
        Return New ConfigurationFileConfigurationProvider(Of AppConfig)() With {
            .ConfigurationSection = sectionName,
            .ConfigurationFile = IO.Path.Combine(CoreAppDataPath(), "CoreConfig.config")
        }
    End Function

End Class

Public Class App

    Shared Sub New()
        Configuration.Initialize()
    End Sub

    Public Shared Configuration As New AppConfig()

End Class
