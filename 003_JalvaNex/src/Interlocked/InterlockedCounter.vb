' Hands out increasing counts from one counter shared by all instances, incremented atomically,
' with an optional pause in milliseconds before the value is read.
Namespace Interlocked
Public Structure InterlockedCounter
    Public Shared Counter As Long = 0

    Dim dmy As Int16
    Public Function GetCounter(Optional ByVal pStopミリ秒 As Integer = 0)
        Threading.Interlocked.Increment(Counter)
        If pStopミリ秒 <> 0 Then Threading.Thread.Sleep(pStopミリ秒)
        Return Counter
    End Function

End Structure
End Namespace
