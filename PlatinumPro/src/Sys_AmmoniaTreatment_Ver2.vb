' Reuses all ammonia treatment behaviour, changing only the table command id.
Imports System.Timers
Imports ControllerConfiguration
Imports DalnoMex
Public Class Sys_AmmoniaTreatment_Ver2
    Inherits Sys_AmmoniaTreatment
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 231
    End Sub
End Class
