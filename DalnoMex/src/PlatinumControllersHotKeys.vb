''' <summary>
''' Scales equals ScalesAndFeed at 3 and ZoneInlet equals EggRoom at 10, so each pair compares
''' equal.
''' </summary>
Public Enum PlatinumControllersHotKeys As Integer

    TemperatrueAndHumidity
    CurveStatus
    CurtainsPosition
    ScalesAndFeed
    Scales = 3
    LightStatus
    AnalogOutputStatus

    WaterAndFeedStatus
    AirStatus
    FeedBin
    StirFan
    EggRoom
    ZoneInlet = 10
    FeedScale
    Natural
End Enum
