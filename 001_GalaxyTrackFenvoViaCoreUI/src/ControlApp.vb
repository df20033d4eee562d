Imports System.ServiceModel
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Application framework host: single instance, closes when the main form closes.
''' </summary>
Friend Class ControlApp
    Inherits WindowsFormsApplicationBase

    ''' <summary>
    ''' Set in Main; Instance and CloseSplashScreen see Nothing before Main runs.
    ''' </summary>
    Private Shared _me As ControlApp

    ''' <summary>
    ''' Silent mode, named in the start-up log line; nothing sets it, so the log says Normal.
    ''' </summary>
    Public Shared Property Silent As Boolean = False

    <STAThread>
    Public Shared Sub Main(args As String())
        _me = New ControlApp()
        _me.Run(args)
    End Sub

    Public Shared Shadows Function Instance() As ControlApp
        Return _me
    End Function

    Public Sub New()
        ' Windows mode makes My.User the current Windows identity.
        MyBase.New(AuthenticationMode.Windows)

        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True

        ' Set the shutdown style to after main form closes
        Me.ShutdownStyle = ShutdownMode.AfterMainFormCloses


    End Sub

    ''' <summary>
    ''' A form must be closed on the thread that created it; the Invoke call re-enters here on that
    ''' thread, where InvokeRequired is False.
    ''' </summary>
    Public Shared Sub CloseSplashScreen()

        If _me.SplashScreen IsNot Nothing Then
            If _me.SplashScreen.InvokeRequired Then
                _me.SplashScreen.Invoke(New MethodInvoker(AddressOf CloseSplashScreen))
            Else
                _me.SplashScreen.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' IntPtr.Size is 8 only in a 64-bit process; a 32-bit process returns False on any OS.
    ''' </summary>
    Public Shared Shadows Function Is64BitOperatingSystem() As Boolean
        ' Check if this process is natively an x64 process.
        ' If it is, it will only run on x64 environments, thus
        ' the environment must be x64.
        If (IntPtr.Size = (8)) Then
            Return True
        End If

        Return False
    End Function

    Protected Overrides Sub OnCreateMainForm()
        MainForm = New frmMain()
    End Sub

    ''' <summary>
    ''' No splash screen is created here, so SplashScreen stays Nothing by default.
    ''' </summary>
    Protected Overrides Sub OnCreateSplashScreen()
    End Sub

    Protected Overrides Function OnInitialize(commandLineArgs As ObjectModel.ReadOnlyCollection(Of String)) As Boolean
        ' Initialize any settings
        System.Threading.Thread.CurrentThread.Name = "Main"
        ' Affinity is a bit mask; 1 pins the process to processor 0 only, while 3 would allow
        ' processors 0 and 1.
        System.Diagnostics.Process.GetCurrentProcess().ProcessorAffinity = New IntPtr(1)

        Return MyBase.OnInitialize(commandLineArgs)
    End Function

    Protected Overrides Function OnStartup(eventArgs As StartupEventArgs) As Boolean
        Return MyBase.OnStartup(eventArgs)
    End Function

    Protected Overrides Function OnUnhandledException(eventArgs As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
        ' The message appears before the base call decides whether the application continues.
        MessageBox.Show("Unhandled Exception: " & eventArgs.Exception.Message, "Unhandled Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return MyBase.OnUnhandledException(eventArgs)
    End Function
End Class
