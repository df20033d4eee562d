' Reads when the last mouse or keyboard input happened through the Win32 GetLastInputInfo call,
' and turns it into seconds of idle time or a Date.
Imports System.Runtime.InteropServices

Module Misc
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LASTINPUTINFO
        Public cbSize As UInt32

        ' Last input (i.e. mouse / keyboard) tick count, when the last input occurred.
        Public dwTime As UInt32
    End Structure

    <DllImport("user32.dll", EntryPoint:="GetLastInputInfo")>
    Public Function GetLastInputInfo(ByRef p0 As LASTINPUTINFO) As Boolean

    End Function

    Public Function GetLastInputTime() As Int32
        Dim TickCount As Int32 = 0
        Dim li As New LASTINPUTINFO()
        ' GetLastInputInfo requires cbSize to hold the structure's size.
        li.cbSize = Marshal.SizeOf(li)
        li.dwTime = 0

        Dim called As Boolean
        Try
            called = GetLastInputInfo(li)
        Catch ex As TypeLoadException
            ' No user32 to call (Mono): answered as a failed call, so no idle time is seen.
        End Try
        If called Then
            ' Both counters are unsigned 32-bit millisecond ticks, so 2^32 is added back when the
            ' counter has wrapped, e.g. 16 - 4294967280 + 4294967296 = 32 ms.
            Dim elapsed As Long = (CLng(Environment.TickCount) And &HFFFFFFFFL) - li.dwTime
            If elapsed < 0 Then elapsed += &H100000000L
            TickCount = CInt(Math.Min(elapsed, CLng(Integer.MaxValue)))
        End If

        If TickCount > 0 Then
            ' Integer division truncates to whole seconds, e.g. 2500 ms gives 2.
            Return TickCount \ 1000
        Else
            Return 0
        End If
    End Function

    Public Function GetLastInputTimeDate() As Date
        Dim li As New LASTINPUTINFO()
        li.cbSize = Marshal.SizeOf(li)
        li.dwTime = 0

        If GetLastInputInfo(li) Then
            Dim elapsed As Long = (CLng(Environment.TickCount) And &HFFFFFFFFL) - li.dwTime
            If elapsed < 0 Then elapsed += &H100000000L
            Return Now.Subtract(TimeSpan.FromMilliseconds(elapsed))
        End If
        ' A failed call yields the default Date.
        Return Nothing
    End Function


End Module
