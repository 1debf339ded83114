' Overlays fields on shared memory: aa and SWGroupID both start at byte zero, and IOType starts at
' SWGroupID's second byte.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Explicit)>
Public Structure GroupID
    <FieldOffset(0)>
    Dim aa As Byte
    <FieldOffset(0)>
    Dim SWGroupID As Short
    <FieldOffset(1)>
    Dim IOType As DeviceIOType

End Structure
