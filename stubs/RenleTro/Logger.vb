' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.Logger,
' the application log (AppLogger) with its file and Windows event log targets.
Imports System.Reflection

Namespace RenleTro.Logger

    ''' <summary>Message levels, most severe first: a logger writes messages at or above its level.</summary>
    Public Enum LogLevel
        Fatal
        Critical
        CriticalError
        ApplicationCritical
        [Error]
        Errors
        ERR
        ERR_GEN
        ERR_DB
        ErrorException
        Exception
        ApplicationError
        Warning
        WARN
        Info
        Normal
        Performance
        SQL
        WEBSERVICE
        ApiCallComplete
        DEV
        Debug
        Trace
        Verbose
        Diagnostic
    End Enum

    ''' <summary>A log target with a level threshold.</summary>
    Public MustInherit Class LoggerBase
        Public Property Level As LogLevel

        Protected Sub New(level As LogLevel)
            Me.Level = level
        End Sub

        Protected Friend MustOverride Sub Write(level As LogLevel, message As String)
    End Class

    ''' <summary>The process-wide log: thread-safe, never throws.</summary>
    Public NotInheritable Class AppLogger
        Private Shared ReadOnly mLoggers As New List(Of LoggerBase)

        Private Sub New()
        End Sub

        Public Shared Sub Clear()
            SyncLock mLoggers
                mLoggers.Clear()
            End SyncLock
        End Sub

        Public Shared Sub Add(logger As LoggerBase)
            SyncLock mLoggers
                mLoggers.Add(logger)
            End SyncLock
        End Sub

        ''' <summary>Written by each logger whose level admits <paramref name="level"/>.</summary>
        Public Shared Sub LogMsg(level As LogLevel, format As String, ParamArray args() As Object)
            Write(level, False, format, args)
        End Sub

        ''' <summary>Written by every logger, whatever its level.</summary>
        Public Shared Sub LogMsgUncond(level As LogLevel, format As String, ParamArray args() As Object)
            Write(level, True, format, args)
        End Sub

        Private Shared Sub Write(level As LogLevel, always As Boolean, format As String, args() As Object)
            Try
                ' Without arguments the text is taken as it is, braces and all.
                Dim msg As String = If(format, "")
                If args IsNot Nothing AndAlso args.Length > 0 Then
                    Try
                        msg = String.Format(msg, args)
                    Catch ex As FormatException
                        msg &= " " & String.Join(", ", args)
                    End Try
                End If
                SyncLock mLoggers
                    For Each l In mLoggers
                        If always OrElse level <= l.Level Then
                            Try
                                l.Write(level, msg)
                            Catch
                            End Try
                        End If
                    Next
                End SyncLock
            Catch
            End Try
        End Sub
    End Class

    ''' <summary>Appends lines to a daily file in LocalApplicationData\company\product\Logs.</summary>
    Public Class FileLogger
        Inherits LoggerBase
        Private ReadOnly mFolder As String
        Private ReadOnly mName As String

        Public Sub New(level As LogLevel)
            MyBase.New(level)
            Dim asm = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            mName = asm.GetName().Name
            Dim company = asm.GetCustomAttribute(Of AssemblyCompanyAttribute)()?.Company
            Dim product = asm.GetCustomAttribute(Of AssemblyProductAttribute)()?.Product
            mFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                   If(company, "").Trim(), If(String.IsNullOrWhiteSpace(product), mName, product.Trim()), "Logs")
        End Sub

        Protected Friend Overrides Sub Write(level As LogLevel, message As String)
            Directory.CreateDirectory(mFolder)
            File.AppendAllText(Path.Combine(mFolder, $"{mName}_{Date.Now:yyyyMMdd}.log"),
                               $"{Date.Now:yyyy-MM-dd HH:mm:ss.fff} [{level}] {message}{Environment.NewLine}")
        End Sub
    End Class

    ''' <summary>Writes entries to a Windows event log under the given source.</summary>
    Public Class WindowsEventLogLogger
        Inherits LoggerBase
        Private ReadOnly mLog As EventLog

        Public Sub New(level As LogLevel, source As String, logName As String)
            MyBase.New(level)
            mLog = New EventLog(logName, ".", source)
        End Sub

        Protected Friend Overrides Sub Write(level As LogLevel, message As String)
            Dim type = If(level <= LogLevel.ApplicationError, EventLogEntryType.Error,
                          If(level <= LogLevel.WARN, EventLogEntryType.Warning, EventLogEntryType.Information))
            ' An entry holds at most 31839 characters.
            If message.Length > 31000 Then message = message.Substring(0, 31000)
            mLog.WriteEntry(message, type)
        End Sub
    End Class

End Namespace
