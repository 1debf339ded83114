' Program installation table under command 270 with one-byte records; everything else comes from
' ProgramConfig.
Imports DalnoMex

Public Class ProgramInstallConfig
    Inherits ProgramConfig

    Public Sub New()
        MyBase.New()
        m_intRecordSize = 1

        m_intTableCommandID = 270
    End Sub

End Class
