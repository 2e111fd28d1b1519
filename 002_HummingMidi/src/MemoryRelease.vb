''' <summary>
''' Asks Windows to trim the current process's working set: passing -1 as both minimum and maximum
''' to SetProcessWorkingSetSize removes as many pages as possible.
''' </summary>
Module MemoryRelease
    Public Declare Function SetProcessWorkingSetSize Lib "KERNEL32.DLL" (ByVal pProcess As System.IntPtr, ByVal dwMinimumWorkingSetSize As System.IntPtr, ByVal dwMaximumWorkingSetSize As System.IntPtr) As Boolean
    Public Declare Function GetCurrentProcess Lib "KERNEL32.DLL" () As System.IntPtr
    Public Sub Release()
        Dim pc As IntPtr = GetCurrentProcess()
        SetProcessWorkingSetSize(pc, New IntPtr(-1), New IntPtr(-1))
    End Sub
End Module
