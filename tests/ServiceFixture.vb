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
    ''' <summary>The service's and the control panel's settings files as the tests found them (Nothing: none).</summary>
    Private ReadOnly mSettings As New Dictionary(Of String, Byte())
    Private ReadOnly mNewFolders As New List(Of String)

    Public Sub New()
        For Each asm In {GetType(GalaxyTrack.FenvoVia.Core.SvcMain).Assembly, GetType(GalaxyTrack.FenvoVia.CoreUI.frmMain).Assembly}
            ' Where each part's CoreAppDataPath keeps CoreConfig.config: CommonApplicationData/company/product.
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                asm.GetCustomAttribute(Of AssemblyCompanyAttribute)().Company, asm.GetCustomAttribute(Of AssemblyProductAttribute)().Product)
            Dim file = Path.Combine(folder, "CoreConfig.config")
            mSettings(file) = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
            For Each f In {folder, Path.GetDirectoryName(folder)}
                If Not Directory.Exists(f) Then mNewFolders.Add(f)
            Next
        Next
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
        ' Tests that save settings, or read them first (which writes the defaults), leave them as found.
        For Each s In mSettings
            If s.Value IsNot Nothing Then
                File.WriteAllBytes(s.Key, s.Value)
            ElseIf File.Exists(s.Key) Then
                File.Delete(s.Key)
            End If
        Next
        For Each f In mNewFolders.Distinct().OrderByDescending(Function(x) x.Length)
            If Directory.Exists(f) AndAlso Not Directory.EnumerateFileSystemEntries(f).Any() Then Directory.Delete(f)
        Next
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
