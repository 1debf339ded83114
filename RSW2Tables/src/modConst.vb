' Shared limits; MAX_DAY caps the growth day value during validation.
Imports DalnoMex.Utilities

Public Module modConst
    Public Const MAX_DAY As Integer = 400
End Module
