' Lays CardKind over bytes 0–1 and CardNumber over bytes 2–3, both read together as z.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Explicit)> _
Public Structure CardID
    <FieldOffset(0)> Public CardKind As Short
    <FieldOffset(2)> Public CardNumber As Short
    <FieldOffset(0)> Public z As Integer
End Structure
