' Resets the shared config_set to factory values. DefaultCommSettings sets a 9600 baud serial link
' with an empty port name and per-device delay times. DefaultGlobalSettings sets English, no siren
' and no last farm, and DefaultAll runs both.
Imports DalnoMex

Public Class DefaultSettings

#Region "Default Settings"
    Public Shared Sub DefaultCommSettings()
        config_set.comm_set.baud_rate = 9600
        config_set.comm_set.port_name = ""
        config_set.comm_set.conn_type = Utilities.TransportDevices.Serial
        config_set.comm_set.block_size = 256
        config_set.comm_set.LocalDeviceDelayTime = 2500
        config_set.comm_set.ModemDeviceDelayTime = 3500
        config_set.comm_set.InternetDeviceDelayTime = 6500
        config_set.comm_set.SpecialTableDelayTime = 10000
    End Sub

    Public Shared Sub DefaultGlobalSettings()
        config_set.global_set.ActiveSiren = False
        config_set.global_set.languageIndex = Lang.English
        config_set.global_set.LastFarmConnected_ID = "None"
        config_set.global_set.SamePassword = False
        config_set.global_set.VisionSetup = False
    End Sub
    ''' <summary>
    ''' The two steps write separate members, so their order does not change the result.
    ''' </summary>
    Public Shared Sub DefaultAll()
        DefaultCommSettings()
        DefaultGlobalSettings()
    End Sub
#End Region

End Class
