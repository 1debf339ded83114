Imports System.Runtime.CompilerServices

''' <summary>
''' Row counters in the table classes call counter.increase: each returns the old value and
''' increments the caller's variable, as Utilities.increase does.
''' </summary>
Public Module Extensions

    <Extension()>
    Public Function increase(ByRef value As Short) As Short
        increase = value
        value += 1S
    End Function

    <Extension()>
    Public Function increase(ByRef value As Integer) As Integer
        increase = value
        value += 1
    End Function

End Module
