' Declares shared P/Invoke bindings to kernel32 for opening, suspending, resuming, terminating and
' prioritising threads, for reading process times and for converting FILETIME values, together
' with the flag enums and fixed-layout structures those calls take. Callers use the class without
' an instance. A handle from OpenThread is what SuspendThread, ResumeThread, TerminateThread and
' the priority calls expect, and it must later go to CloseHandle. The pseudo-handles from
' GetCurrentThread and GetCurrentProcess serve the same calls for the calling thread or process.
' Times read with GetProcessTimes can then be passed through FileTimeToLocalFileTime.
Option Explicit
Option Strict
Imports System.Runtime.InteropServices

Namespace Win32.API

    Public Class Kernel

        ''' <summary>
        ''' Largest Integer value, 2^31 - 1. THREAD_PRIORITY.ERROR_RETURN reuses it as the value
        ''' GetThreadPriority returns when it fails.
        ''' </summary>
        Public Const MAXINT As Integer = 2147483647
        ''' <summary>
        ''' Combined with SYNCHRONIZE only to build THREAD_ALL_ACCESS.
        ''' </summary>
        Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
        Private Const SYNCHRONIZE As Integer = &H100000

        '' OpenThread
        <Flags()> _
        Public Enum THREADACCESS
            ''' <summary>
            ''' The enum is marked Flags, so rights are combined with Or. For example,
            ''' THREAD_SUSPEND_RESUME Or THREAD_QUERY_INFORMATION gives &amp;H42.
            ''' </summary>
            THREAD_TERMINATE = &H1
            THREAD_SUSPEND_RESUME = &H2
            THREAD_GET_CONTEXT = &H8
            THREAD_SET_CONTEXT = &H10
            THREAD_SET_INFORMATION = &H20
            THREAD_QUERY_INFORMATION = &H40
            THREAD_SET_THREAD_TOKEN = &H80
            THREAD_IMPERSONATE = &H100
            THREAD_DIRECT_IMPERSONATION = &H200
            ''' <summary>
            ''' &amp;HF0000 Or &amp;H100000 Or &amp;H3FF evaluates to &amp;H1F03FF. That is the
            ''' standard rights, the right to wait on the handle and all ten thread-specific bits.
            ''' </summary>
            THREAD_ALL_ACCESS = (STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or &H3FF)
        End Enum

        ''' <summary>
        ''' Returns IntPtr.Zero on failure. A nonzero bInheritHandle lets child processes inherit
        ''' the handle. Any nonzero result must be released with CloseHandle.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="OpenThread")> _
        Public Shared Function OpenThread(dwDesiredAccess As THREADACCESS, _
        bInheritHandle As Integer, ThreadID As Integer) As IntPtr
        End Function

        ''' <summary>
        ''' Returns the suspend count the thread had before the call, or -1 on failure. The handle
        ''' needs THREAD_SUSPEND_RESUME.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="SuspendThread")> _
        Public Shared Function SuspendThread(hThread As IntPtr) As Integer
        End Function


        ''' <summary>
        ''' Returns nonzero on success. dwExitCode becomes the thread's exit code. The handle needs
        ''' THREAD_TERMINATE.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="TerminateThread")> _
        Public Shared Function TerminateThread(hThread As IntPtr, _
        dwExitCode As Integer) As Integer
        End Function


        ''' <summary>
        ''' Decrements the suspend count and returns the previous count. A thread suspended twice
        ''' reports 2 on the first resume and runs again only after the second, which reports 1.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="ResumeThread")> _
        Public Shared Function ResumeThread(hThread As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Returns nonzero on success.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="CloseHandle")> _
        Public Shared Function CloseHandle(hPass As IntPtr) As Integer
        End Function

        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetLastError")> _
        Public Shared Function GetLastError() As Integer
        End Function

        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="SetLastError")> _
        Public Shared Function SetLastError(errcode As Integer) As Integer
        End Function

        '' GetCurThreadId
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetCurrentThread")> _
        Public Shared Function GetCurrentThread() As IntPtr
        End Function

        ''' <summary>
        ''' This id can be passed to OpenThread to get a real, closable handle to the calling
        ''' thread.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetCurrentThreadId")> _
        Public Shared Function GetCurrentThreadId() As Integer
        End Function

        ''' <summary>
        ''' Returns a pseudo-handle that always refers to the calling process. It needs no
        ''' CloseHandle and can be passed straight to GetProcessTimes.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetCurrentProcess")> _
        Public Shared Function GetCurrentProcess() As IntPtr
        End Function

        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetCurrentProcessId")> _
        Public Shared Function GetCurrentProcessId() As Integer
        End Function

        ' Get/Set Thread Priority
        Public Enum THREAD_PRIORITY
            IDLE = -15
            LOWEST = -2
            ''' <summary>
            ''' Has no explicit value, so it takes -1, one more than LOWEST. The values are offsets
            ''' from the process's base priority.
            ''' </summary>
            BELOW_NORMAL
            NORMAL = 0
            ABOVE_NORMAL = +1
            HIGHEST = +2
            TIME_CRITICAL = +15
            ''' <summary>
            ''' GetThreadPriority yields this when it fails. The failure cannot be confused with a
            ''' real priority, because real priorities lie between -15 and 15.
            ''' </summary>
            ERROR_RETURN = MAXINT
        End Enum

        ''' <summary>
        ''' MIN and MAX match LOWEST and HIGHEST. LOWRT matches TIME_CRITICAL.
        ''' </summary>
        Public Enum THREAD_BASE_PRIORITY
            IDLE = -15
            LOWRT = +15
            MAX = +2
            MIN = -2
        End Enum

        ''' <summary>
        ''' The enum is marshalled as its Integer value. The call returns nonzero on success and
        ''' needs a handle with THREAD_SET_INFORMATION.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="SetThreadPriority")> _
        Public Shared Function SetThreadPriority(hThread As IntPtr, _
        nPriority As THREAD_PRIORITY) As Integer
        End Function

        ''' <summary>
        ''' Returns THREAD_PRIORITY.ERROR_RETURN on failure, so test for that before treating the
        ''' result as a level.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetThreadPriority")> _
        Public Shared Function GetThreadPriority(hThread As IntPtr) As THREAD_PRIORITY
        End Function

        '' Get Timings
        <StructLayoutAttribute(LayoutKind.Explicit, CharSet:=Runtime.InteropServices.CharSet.Ansi, Size:=8)> _
        Structure FILETIME
            ''' <summary>
            ''' A 64-bit count of 100-nanosecond intervals, split into two 32-bit halves. The count
            ''' is HighDateTime * 2^32 plus LowDateTime read as unsigned. For example, High=1 and
            ''' Low=0 give 4294967296 intervals, about 429.5 seconds.
            ''' </summary>
            <FieldOffsetAttribute(0)> _
            Dim LowDateTime As Integer
            ' Low DateTime
            <FieldOffsetAttribute(4)> _
            Dim HighDateTime As Integer
            ' High DateTime

        End Structure

        ''' <summary>
        ''' Sixteen bytes: eight 16-bit fields at two-byte steps, in the order kernel32 expects.
        ''' </summary>
        <StructLayoutAttribute(Runtime.InteropServices.LayoutKind.Explicit, CharSet:=Runtime.InteropServices.CharSet.Ansi, Size:=16)> _
        Structure SYSTEMTIME
            <Runtime.InteropServices.FieldOffsetAttribute(0)> _
            Dim wYear As Short
            ' Year Part
            <Runtime.InteropServices.FieldOffsetAttribute(2)> _
            Dim wMonth As Short
            ' Month
            <Runtime.InteropServices.FieldOffsetAttribute(4)>
            Dim wDayOfWeek As Short
            ' Day of Week
            <Runtime.InteropServices.FieldOffsetAttribute(6)> _
            Dim wDay As Short
            ' Day of Month
            <Runtime.InteropServices.FieldOffsetAttribute(8)> _
            Dim wHour As Short
            ' Hour of Day
            <Runtime.InteropServices.FieldOffsetAttribute(10)> _
            Dim wMinute As Short
            ' Minute of Hour
            <Runtime.InteropServices.FieldOffsetAttribute(12)> _
            Dim wSecond As Short
            ' Second
            <Runtime.InteropServices.FieldOffsetAttribute(14)> _
            Dim wMilliseconds As Short
            ' Millisecond
        End Structure

        ''' <summary>
        ''' Fills all four FILETIMEs and returns nonzero on success. Kernel and user times are
        ''' amounts of CPU time, not moments. The exit time has no meaning while the process is
        ''' still running.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetProcessTimes")> _
        Public Shared Function GetProcessTimes(hProcess As IntPtr, ByRef lpCreationTime As FILETIME, ByRef lpExitTime As FILETIME, ByRef lpKernelTime As FILETIME, ByRef lpUserTime As FILETIME) As Integer
        End Function

        ''' <summary>
        ''' Overload that takes the same 8 bytes as Long. Because the low half sits first in
        ''' little-endian memory, each Long holds the 100-nanosecond count directly; for example,
        ''' 10000000 is one second.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="GetProcessTimes")> _
        Public Shared Function GetProcessTimes(hProcess As IntPtr, ByRef lpCreationTime As Long, ByRef lpExitTime As Long, ByRef lpKernelTime As Long, ByRef lpUserTime As Long) As Integer
        End Function

        '' FileTimes
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="FileTimeToSystemTime")> _
        Public Shared Function FileTimeToSystemTime(ByRef lpFileTime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer
        End Function

        ''' <summary>
        ''' Converts a UTC FILETIME to the local time zone. It is meant for points in time, not for
        ''' the durations GetProcessTimes reports as kernel or user time.
        ''' </summary>
        <DllImportAttribute("kernel32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi, EntryPoint:="FileTimeToLocalFileTime")> _
        Public Shared Function FileTimeToLocalFileTime(ByRef lpFileTime As FILETIME, ByRef lpLocalFileTime As FILETIME) As Integer
        End Function

    End Class


End Namespace
