Public Enum RNBL_ERRORS_CODES As Integer
    ERROR_GENERAL_PROGRAM
    ErrProtocolStart     '  Protocol err is a development or data corruption error.
    ErrProtocolTimeout 'Communication WR/RD timeout
    ErrProtocolRange 'length out of range.
    ErrProtocolVersion 'versions conflict.
    ErrProtocolGeneral
    ErrProtocolEnd
    ' Com error
    ErrComStart     ' Com Err is Communication problom
    ErrCommGeneral
    ErrCommPortNameNotDefined 'port name is not defined
    ErrCommBaudRateNotDefined
    ErrCommPortNotFound 'port not fount.
    ErrCommPortClose
    ErrCommBaudrate
    ErrComEnd
    'Data Errors
    ErrDataStart 'Problom with the data
    ErrNoHousesDefineForSearch
    ErrHouseNotFound 'House by name/ID dosent found.
    ErrSearchFailed 'Model does not find Controller offline or online 
    ErrControllerMenuExport 'Controller replied unknown response 
    ErrDataBlockFailed
    ErrDataGeneral
    ErrSoftware
    ErrSaveDataToControllerFailed
    ErrDataEnd
    ''' <summary>
    ''' No End marker follows, so this group runs from 25 to ErrCurtainsDefineConditionNotMet at
    ''' 45.
    ''' </summary>
    ErrMenuDisplayConditionNotMetStart
    ErrStaticPressureUnitConditionNotMet
    ErrTunnelAndExhFunsRelayGroupConditionNotMet
    ErrTunnelAndExhAndVarFunsRelayGroupConditionNotMet
    ErrLightDeviceGroupConditionNotMet
    ErrVariableSpeedFansDeviceGroupConditionNotMet
    ErrWaterAndFeedDeviceGroupConditionNotMet
    ErrStirFansAndVarStirFansDeviceGroupConditionNotMet
    ErrFeedersAndDrinkersDeviceGroupConditionNotMet
    ErrEmergencyCardConditionNotMet
    ErrCurrentSensCardConditionNotMet
    ErrScaleCardConditionNotMet
    ErrAnalogOutCardConditionNotMet
    ErrAnalogInCardConditionNotMet
    ErrDigitalInCardConditionNotMet
    ErrRelayCardConditionNotMet
    ErrVentModeDefineConditionNotMet
    ErrCurtainDeviceDefineLayersConditionNotMet
    ErrInletDefineConditionNotMet
    ErrTunnelInletDefineConditionNotMet
    ErrCurtainsDefineConditionNotMet
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CONTROLLER_NOT_FOUND = 46
    GetData_TableFromCacheFailed = 47
    NO_ERROR = 48
    NoError = 49
    NONE = 50
    SiteFindFailure = 51
    TransmitTableFailed = 52
    UNKNOWN_ERROR_CODE = 53
    UpdateFastMainScreen = 54
End Enum
