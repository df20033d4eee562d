' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.Threading,
' the worker-thread base class (ThreadManager) and BlockingQueue.
Imports System.Threading
Imports RenleTro.Logger

Namespace RenleTro.Threading

    ''' <summary>Runs <see cref="ThreadMain"/> on its own background thread until ShutdownEvent is set.</summary>
    Public MustInherit Class ThreadManager
        Public Enum States
            Init
        End Enum

        Private ReadOnly mShutdownEvent As New ManualResetEvent(False)
        Private mThread As Thread

        Public Overridable ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>Manual-reset; set when the thread is asked to stop.</summary>
        Protected ReadOnly Property ShutdownEvent As WaitHandle
            Get
                Return mShutdownEvent
            End Get
        End Property

        Protected MustOverride Sub ThreadMain()

        ''' <summary>Entering <paramref name="state"/>: True unless a shutdown is already asked for.</summary>
        Protected Function InitializeState(state As States) As Boolean
            Return Not mShutdownEvent.WaitOne(0)
        End Function

        ''' <summary>Starts ThreadMain on a new background thread (no-op while it still runs).</summary>
        Public Sub Start()
            If mThread IsNot Nothing AndAlso mThread.IsAlive Then Return
            mShutdownEvent.Reset()
            mThread = New Thread(AddressOf Run) With {.IsBackground = True, .Name = Name}
            mThread.Start()
        End Sub

        Private Sub Run()
            Try
                ThreadMain()
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "{0}: {1}", Name, ex)
            End Try
        End Sub

        ''' <summary>Signals every manager given (Nothing skipped), then waits up to timeoutMs for each to end.</summary>
        Public Shared Sub ShutdownThreads(timeoutMs As Integer, ParamArray managers() As ThreadManager)
            If managers Is Nothing Then Return
            For Each m In managers
                If m IsNot Nothing Then m.mShutdownEvent.Set()
            Next
            For Each m In managers
                Dim t = m?.mThread
                If t IsNot Nothing AndAlso t IsNot Thread.CurrentThread Then t.Join(timeoutMs)
            Next
        End Sub
    End Class

    ''' <summary>FIFO queue whose Take blocks until an item arrives.</summary>
    Public Class BlockingQueue(Of T)
        Inherits System.Collections.Concurrent.BlockingCollection(Of T)
    End Class

End Namespace
