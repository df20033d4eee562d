Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.ServiceModel

''' <summary>
''' Starts the SQL Server stand-in on a free loopback port with fresh databases made from the
''' service's schema, then the service itself through SvcMain.OnStart, once for all service tests.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = FindRepoRoot()
    Private ReadOnly mSql As Process
    Private ReadOnly mService As TestService
    Private ReadOnly mSettingsPort As Integer = GalaxyTrack.FenvoVia.Core.App.Configuration.SQLServerPort


    Public Sub New()
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Path.GetTempPath(), "gt-tests-eventlog"))
        Dim port = FreePort()
        Dim dataDir = Path.Combine(Path.GetTempPath(), "gt-tests-" & Guid.NewGuid().ToString("N"))
        mSql = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}""",
            Path.Combine(RepoRoot, "stubs/SqlServer/bin/Debug/net48/SqlServer.exe"), port, dataDir,
            Path.Combine(RepoRoot, "002_GalaxyTrackFenvoViaCore/src/Database"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        mSql.StandardOutput.ReadLine()
        GalaxyTrack.FenvoVia.Core.App.Configuration.SQLServerAddress = "127.0.0.1"
        GalaxyTrack.FenvoVia.Core.App.Configuration.SQLServerPort = port
        mService = New TestService()
        mService.Start()
    End Sub

    ''' <summary>
    ''' Runs one statement on a database of the stand-in; parameters are given as name, value pairs.
    ''' </summary>
    Public Function Exec(catalog As String, sql As String, ParamArray nameValues() As Object) As Object
        Dim cs = If(catalog = "Sage500", GalaxyTrack.FenvoVia.Core.GlobalFunctions.GetSage500ConnectionString(), GalaxyTrack.FenvoVia.Core.GlobalFunctions.GetGalaxyTrackConnectionString())
        ' Mono's ServiceHost.Open leaves an ambient transaction on the thread that opened it;
        ' the tests' own statements stay out of it.
        Using conn As New SqlConnection(cs & ";Enlist=false"), cmd As New SqlCommand(sql, conn)

            For i = 0 To nameValues.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), If(nameValues(i + 1), DBNull.Value))
            Next
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mService.StopService()
        If Not mSql.HasExited Then mSql.Kill()
        ' A test that saves the settings must not leave this run's port in the settings file.
        GalaxyTrack.FenvoVia.Core.App.Configuration.SQLServerPort = mSettingsPort
        GalaxyTrack.FenvoVia.Core.App.Configuration.Write()

    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function FindRepoRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "BackEnd.sln"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return dir
    End Function

    Private Class TestService
        Inherits GalaxyTrack.FenvoVia.Core.SvcMain

        Public Sub Start()
            OnStart(New String() {})
        End Sub

        Public Sub StopService()
            OnStop()
        End Sub
    End Class

End Class

<CollectionDefinition("service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
