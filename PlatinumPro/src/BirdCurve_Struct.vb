' Pairs a day number with a fixed three-row, two-column grid of Single weights.
Imports DalnoMex
Imports DalnoMex.Utilities


Friend Structure BirdCurve_Struct
    Dim Day As Int16 ' 2
    <VBFixedArray(2, 1)> Dim Weight(,) As Single ' 2 Columns Do not change !!!
    Public Sub Initialize()
        ReDim Weight(2, 1)
    End Sub
End Structure
