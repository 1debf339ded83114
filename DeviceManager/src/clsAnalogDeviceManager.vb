' Analog manager; all group and IO handling comes unchanged from clsIOTypeManager.
Imports DalnoMex

Public Class clsAnalogDeviceManager
    Inherits clsIOTypeManager

End Class
