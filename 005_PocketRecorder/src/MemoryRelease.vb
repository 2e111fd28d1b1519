' Shrinks the running process's working set through two kernel32 imports: Release takes the
' current-process pseudo-handle and passes it on.
Imports System.Runtime.InteropServices

Module MemoryRelease
    '********************************
    'Metod Release
    'Win32 Api for free memory

    '**********************************
    <DllImport("KERNEL32.DLL", EntryPoint:="SetProcessWorkingSetSize", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function SetProcessWorkingSetSize(ByVal pProcess As IntPtr, _
   ByVal dwMinimumWorkingSetSize As IntPtr, _
   ByVal dwMaximumWorkingSetSize As IntPtr _
   ) As Boolean
    End Function

    <DllImport("KERNEL32.DLL", EntryPoint:="GetCurrentProcess", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function GetCurrentProcess() As IntPtr
    End Function

    Public Sub Release()

        'Очищаем память
        Dim hProcess As IntPtr
        hProcess = GetCurrentProcess()
        ' Passing -1 for both minimum and maximum asks Windows to drop as many pages as possible;
        ' they fault back in when used.
        SetProcessWorkingSetSize(hProcess, New IntPtr(-1), New IntPtr(-1))

    End Sub
End Module
