Imports System.Runtime.InteropServices

Module Misc

    <StructLayout(LayoutKind.Sequential)> _
    Structure LASTINPUTINFO
        Public cbSize As UInteger
        Public dwTime As UInteger
    End Structure

    Declare Function GetLastInputInfo Lib "user32.dll" (ByRef p0 As LASTINPUTINFO) As Boolean

    ''' <summary>
    ''' Returns the user's idle time in seconds since their last interaction with the computer.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIdleSeconds() As Integer

        Dim lastInPut As LASTINPUTINFO = Nothing
        ' cbSize must hold the structure size, which is 8 bytes, or GetLastInputInfo fails.
        lastInPut.cbSize = Marshal.SizeOf(lastInPut)
        lastInPut.dwTime = 0

        Dim timeSinceLastInput As Integer = Nothing
        If GetLastInputInfo(lastInPut) Then
            ' TickCount is signed and wraps. Masking to 32 bits makes the difference an unsigned
            ' wrap-safe value. For example, -2147483000 minus 2147483000 gives -4294966000, and
            ' the mask turns that into 1296 ms.
            timeSinceLastInput = CInt(Math.Min((CLng(Environment.TickCount) - lastInPut.dwTime) And &HFFFFFFFFL, Integer.MaxValue))
        End If
        ' A failed call or zero idle time returns 0 seconds.
        If timeSinceLastInput > 0 Then
            GetIdleSeconds = timeSinceLastInput \ 1000
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the Date at which the user last had interacted with the computer.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLastTimeActivity() As DateTime

        Dim lastInPut As LASTINPUTINFO = Nothing
        lastInPut.cbSize = Marshal.SizeOf(lastInPut)
        lastInPut.dwTime = 0

        If GetLastInputInfo(lastInPut) Then
            ' Uses the same 32-bit masking as GetIdleSeconds so that tick wraparound still yields
            ' the correct elapsed time.
            GetLastTimeActivity = Now.Subtract(TimeSpan.FromMilliseconds((CLng(Environment.TickCount) - lastInPut.dwTime) And &HFFFFFFFFL))
        Else
            ' On failure this returns Nothing, which for a DateTime is DateTime.MinValue.
            GetLastTimeActivity = Nothing
        End If
    End Function
End Module
