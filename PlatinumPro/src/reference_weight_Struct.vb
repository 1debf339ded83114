' Holds a Single array of reference weights and a size.
Option Infer Off


Friend Structure reference_weight_Struct
    Dim reference_weight() As Single
    Dim Reference_Size As Integer

    Public Sub init()
        ' Upper bound 1 gives two elements.
        ReDim reference_weight(1)
    End Sub
End Structure
