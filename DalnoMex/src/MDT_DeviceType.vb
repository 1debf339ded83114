''' <summary>
''' Device kinds as byte codes, counted from zero in declared order: general status 0, analog sensor
''' 1, digital devices 2 through 19 and analog devices 20 through 25, with graph last at 26.
''' Inserting a member shifts every later value, so any stored or sent code would then name a
''' different device kind.
''' </summary>
Public Enum MDT_DeviceType As Byte
    ' General Status
    DT_GeneralStatus = 0

    ' Sensors
    DT_AnalogSensor

    ' Devices
    DT_DigitalDevice_Heaters
    DT_DigitalDevice_Radiant_Low
    DT_DigitalDevice_Radiant_High
    DT_DigitalDevice_Tunnel_Fans
    DT_DigitalDevice_Exh_Fans
    DT_DigitalDevice_Stir_Fans
    DT_DigitalDevice_Cooling
    DT_DigitalDevice_Cooling_Pad
    DT_DigitalDevice_Foggers
    DT_DigitalDevice_Water
    DT_DigitalDevice_Feeding
    DT_DigitalDevice_Extra_System
    DT_DigitalDevice_Auger ' List
    DT_DigitalDevice_Water_Main
    DT_DigitalDevice_Water_Bypass
    DT_DigitalDevice_Water_Line
    DT_DigitalDevice_Water_On_Demand
    DT_DigitalDevice_Light


    DT_AnalogDevice_Tunnel_Curtain_Position
    DT_AnalogDevice_Curtain_Position
    DT_AnalogDevice_Air_Vent_Position
    DT_AnalogDevice_Attic
    DT_AnalogDevice_ZoneInlet
    DT_AnalogDevice_LightDimmer


    ' History 
    DT_Graph

End Enum
