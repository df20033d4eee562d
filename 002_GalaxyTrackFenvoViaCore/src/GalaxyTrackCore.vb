Imports RenleTro.GalaxyTrack.FenvoVia.Core

''' <summary>
''' Start-up that every service instance shares.
''' </summary>
Public Module GalaxyTrackCore

    ''' <summary>
    ''' Loads the service settings (once per process) before an instance uses them.
    ''' </summary>
    Public Sub InitBasicCore()
        System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(App).TypeHandle)
    End Sub

End Module

Partial Public Class GalaxyTrackCoreService

    ''' <summary>
    ''' False once the last attempt to open the GalaxyTrack database failed.
    ''' </summary>
    Friend Shared ReadOnly Property IsServerReady As Boolean
        Get
            Return DefaultStatus.State <> ServiceStatus.ServiceState.NotConnected
        End Get
    End Property

End Class
