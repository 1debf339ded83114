''' <summary>
''' Implicit Integer values from 0, in declaration order. The *_START members mark section
''' bounds and END_PARAMS closes the list. Adding or removing a key shifts every later value.
''' </summary>
Public Enum MainScreenParametersKeys As Integer

    ''' <summary>
    ''' STATUS_START is 0, so an unset key reads as STATUS_START, not as a status key; every status
    ''' key lies strictly between it and SENSORS_START.
    ''' </summary>
    STATUS_START


    ''' <summary>
    ''' Alarm is 1, the first status key, because the START marker takes 0.
    ''' </summary>
    Alarm
    Growth_Day
    ''' <summary>
    ''' ControllerDate (3) and Time (4) are separate keys, so a date and a time are stored under two
    ''' values.
    ''' </summary>
    ControllerDate
    Time
    Temperature_Curve
    ''' <summary>
    ''' House_Mode is 6 and is a different key from Mode at 27.
    ''' </summary>
    House_Mode
    Siren
    IsFeeding
    IsController_Locked
    Vent_Mode ' 10
    Vent_Level
    ''' <summary>
    ''' Min_Vent_Level is 12 and Max_Vent_Level is 13. They differ from the named VentMin (665) and
    ''' VentMax (664).
    ''' </summary>
    Min_Vent_Level
    Max_Vent_Level
    ''' <summary>
    ''' Set_Temperature is 14, one past Max_Vent_Level.
    ''' </summary>
    Set_Temperature
    TemperatureOffset
    Heating_Temperatue
    Cooling_Temperatue
    Target_Humidity
    Target_Pressure
    Humidity_Treatment ' 20
    ''' <summary>
    ''' CO2_Treatment is 21 and Cool_Pad_Flush is 22. The named CoolPad_Flush at 315 is a separate
    ''' key.
    ''' </summary>
    CO2_Treatment
    Cool_Pad_Flush
    Nipple_Flush
    ''' <summary>
    ''' Cycle, Cycle_On_Time and Cycle_Off_Time take 24, 25 and 26 in that order.
    ''' </summary>
    Cycle
    Cycle_On_Time
    Cycle_Off_Time
    Mode
    Stage
    Feed_Supplied
    Target_Feed ' 30
    Feed_Weight
    Male_Feed_Supplied
    Male_Target_Feed
    Current_Level_CFM
    CFM_Percentage
    ''' <summary>
    ''' Current_Birds_Count_In_House is 36, a different key from the named Current_Birds_Count at
    ''' 340.
    ''' </summary>
    Current_Birds_Count_In_House
    Birds_Livability
    Feed_Consumption
    Feed_Consumption_Rate ' 39
    ''' <summary>
    ''' House_Connection_Status is 40, the last status key before SENSORS_START.
    ''' </summary>
    House_Connection_Status

    ''' <summary>
    ''' Sensor keys run from 42 (Tunnel_Temperature) to 134 (Humidity_2), strictly between
    ''' SENSORS_START and RELAYS_START.
    ''' </summary>
    SENSORS_START ' 41
    ' Analog Sensors
    Tunnel_Temperature
    ''' <summary>
    ''' Average_Temperature is 43 and Outside_Temperature is 44. The named OutsideTemperature at 525
    ''' is a separate key.
    ''' </summary>
    Average_Temperature
    Outside_Temperature
    Wind_Chill_Temperature
    Egg_Room_Temperature
    Work_Room_Temperature
    Feed_Area_Temperature
    Inside_Humidity
    Outside_Humidity
    Egg_Room_Humidity
    Static_Pressure
    WOD_Pressue
    Attic_Temperature
    ''' <summary>
    ''' Temperature_Sensor_n is 54 + n. For example, sensor 20 is 74 and sensor 36 is 90.
    ''' </summary>
    Temperature_Sensor_1 ' 55
    Temperature_Sensor_2
    Temperature_Sensor_3
    Temperature_Sensor_4
    Temperature_Sensor_5
    Temperature_Sensor_6
    Temperature_Sensor_7
    Temperature_Sensor_8
    Temperature_Sensor_9
    Temperature_Sensor_10 '64
    Temperature_Sensor_11
    Temperature_Sensor_12
    Temperature_Sensor_13
    Temperature_Sensor_14
    Temperature_Sensor_15 '69
    Temperature_Sensor_16
    Temperature_Sensor_17
    Temperature_Sensor_18
    Temperature_Sensor_19
    Temperature_Sensor_20 '74
    Temperature_Sensor_21
    Temperature_Sensor_22
    Temperature_Sensor_23
    Temperature_Sensor_24
    Temperature_Sensor_25 '79
    Temperature_Sensor_26
    Temperature_Sensor_27
    Temperature_Sensor_28
    Temperature_Sensor_29
    Temperature_Sensor_30 '84
    Temperature_Sensor_31
    Temperature_Sensor_32
    Temperature_Sensor_33
    Temperature_Sensor_34
    Temperature_Sensor_35 '89
    Temperature_Sensor_36
    ''' <summary>
    ''' Ammonia is 91, right after Temperature_Sensor_36 at 90.
    ''' </summary>
    Ammonia
    ''' <summary>
    ''' HeatZonaA to HeatZonaF run 92 to 97, one value per zone letter in order.
    ''' </summary>
    HeatZonaA
    HeatZonaB
    HeatZonaC 'HeatZona94
    HeatZonaD
    HeatZonaE
    HeatZonaF
    ''' <summary>
    ''' Emergency_Temperature_1 is 98 and _2 is 99. The named Emergincy_Temperature_1 (374) and _2
    ''' (375) are different keys.
    ''' </summary>
    Emergency_Temperature_1
    Emergency_Temperature_2
    'Players
    Daily_Water
    ''' <summary>
    ''' Daily_Water is 100, so Daily_Feed is 101 and Daily_Feed2 is 102.
    ''' </summary>
    Daily_Feed
    Daily_Feed2
    ''' <summary>
    ''' Average_Weight is 103, a different key from the named Avrage_Weight at 273.
    ''' </summary>
    Average_Weight
    Scale_1_Weight
    Scale_2_Weight
    Female_Weight
    Male_Weight
    ''' <summary>
    ''' Number_Of_Weights is 108, the last of the weight keys before Feed_Bin_1 at 109.
    ''' </summary>
    Number_Of_Weights
    'Digital Sesnors
    Feed_Bin_1
    ''' <summary>
    ''' Feed_Bin_n is 108 + n, so Feed_Bin_2 is 110 and Feed_Bin_4 is 112.
    ''' </summary>
    Feed_Bin_2
    Feed_Bin_3
    Feed_Bin_4
    ''' <summary>
    ''' Silo_n is 112 + n. For example, Silo_1 is 113 and Silo_8 is 120.
    ''' </summary>
    Silo_1
    Silo_2
    Silo_3
    Silo_4
    Silo_5
    Silo_6
    Silo_7
    Silo_8
    ''' <summary>
    ''' Egg_Counter_n is 120 + n, so Egg_Counter_4 is 124.
    ''' </summary>
    Egg_Counter_1
    Egg_Counter_2
    Egg_Counter_3
    Egg_Counter_4
    Wind_Speed
    Wind_Direction
    Rain_Flow
    Rain
    ''' <summary>
    ''' CO2 is 129. The named CO2_ppm at 285 and CO2_PERCENT at 284 are separate keys.
    ''' </summary>
    CO2
    Hopper_Sensor
    Intermediate
    Circuit_Breaker_Temp
    Humidity_1
    ''' <summary>
    ''' Humidity_2 is 134, the last sensor key, so RELAYS_START is 135.
    ''' </summary>
    Humidity_2
    ' Climate Control Relays
    RELAYS_START
    ''' <summary>
    ''' Heaters is 136, the first relay key after RELAYS_START.
    ''' </summary>
    Heaters
    Heaters_High
    Radiant_Low
    Radiant_High
    Tunnel_Fans
    Exh_Fans
    Stir_Fans
    Cooling
    Cooling_Pad
    Foggers
    Attic1
    ''' <summary>
    ''' Air_Vent_1_Position is 147 and Air_Vent_2_Position is 148.
    ''' </summary>
    Air_Vent_1_Position
    Air_Vent_2_Position
    ''' <summary>
    ''' Tunnel_Curtain_n_Position is 148 + n, so the four keys take 149 to 152.
    ''' </summary>
    Tunnel_Curtain_1_Position
    Tunnel_Curtain_2_Position
    Tunnel_Curtain_3_Position
    Tunnel_Curtain_4_Position
    ''' <summary>
    ''' Curtain_1 to Curtain_12 take 153 to 164. ZoneInlet1 to ZoneInlet12 follow at 165 to 176.
    ''' </summary>
    Curtain_1_Position
    Curtain_2_Position
    Curtain_3_Position
    Curtain_4_Position
    Curtain_5_Position
    Curtain_6_Position
    Curtain_7_Position
    Curtain_8_Position
    Curtain_9_Position
    Curtain_10_Position
    Curtain_11_Position
    Curtain_12_Position
    ZoneInlet1
    ZoneInlet2
    ZoneInlet3
    ZoneInlet4
    ZoneInlet5
    ZoneInlet6
    ZoneInlet7
    ZoneInlet8
    ZoneInlet9
    ZoneInlet10
    ZoneInlet11
    ZoneInlet12
    ''' <summary>
    ''' Light (177) is a separate key from Light_1 to Light_10 (178 to 187). LightDimmer (188)
    ''' likewise comes before LightDimmer1 (189).
    ''' </summary>
    Light
    Light_1
    Light_2
    Light_3
    Light_4
    Light_5
    Light_6
    Light_7
    Light_8
    Light_9
    Light_10
    LightDimmer
    LightDimmer1
    LightDimmer2
    LightDimmer3
    LightDimmer4
    LightDimmer5
    LightDimmer6
    LightDimmer7
    LightDimmer8
    LightDimmer9
    LightDimmer10

    ''' <summary>
    ''' Water is 199, right after LightDimmer10 at 198.
    ''' </summary>
    Water
    ''' <summary>
    ''' Feeding is 200 and Auger is 201.
    ''' </summary>
    Feeding
    Auger
    Auger2
    Extra_System
    ''' <summary>
    ''' Extra_System is 203 and Extra_System_n is 203 + n, so Extra_System_4 is 207. The named
    ''' ExtraSystem1 to ExtraSystem4 (383 to 386) differ.
    ''' </summary>
    Extra_System_1
    Extra_System_2
    Extra_System_3
    Extra_System_4
    Nest
    ''' <summary>
    ''' Nest is 208 and Nest_n is 208 + n, so Nest_4 is 212.
    ''' </summary>
    Nest_1
    Nest_2
    Nest_3
    Nest_4
    ''' <summary>
    ''' Water_Main to Water_On_Demand take 213 to 216, and S_Valve follows at 217.
    ''' </summary>
    Water_Main
    Water_Bypass
    Water_Line
    Water_On_Demand
    S_Valve
    Feeder
    Variable_Heat
    ''' <summary>
    ''' Variable_Fan1 is 220 and Variable_Fan2 is 221, after Variable_Heat at 219.
    ''' </summary>
    Variable_Fan1
    Variable_Fan2
    Floor_Heater
    Room_Heater
    Minimum_Vent_Fan
    ON_OFF_Fan
    Inlet_Position
    Triac
    ''' <summary>
    ''' Curtain_Open (228) and Curtain_Close (229) are separate from the Curtain_n_Position keys
    ''' (153 to 164).
    ''' </summary>
    Curtain_Open
    Curtain_Close
    Timers
    Egg_Room_Heater
    Egg_Room_Fans
    Egg_Room_Cool
    Humidifier
    Male_Feeder
    ''' <summary>
    ''' CO2_Target is 236. Together with WOD_Pressure at 237, it ends the relay keys before
    ''' HISTORY_START at 238.
    ''' </summary>
    CO2_Target
    ''' <summary>
    ''' WOD_Pressure is 237, a different key from the WOD_Pressue sensor at 53.
    ''' </summary>
    WOD_Pressure
    ' Statistic / History Data
    HISTORY_START
    ''' <summary>
    ''' History keys run 239 (Last24HourTemperature) to 248, between HISTORY_START and END_PARAMS.
    ''' </summary>
    Last24HourTemperature
    Last10DayAvgBirdWeight
    Rsw2Silo1
    Rsw2Silo2
    Rsw2DailyFeed1
    Rsw2DailyFeed2
    ''' <summary>
    ''' IsOnDailyFeed1 is 245 and IsOnDailyFeed2 is 246.
    ''' </summary>
    IsOnDailyFeed1
    IsOnDailyFeed2
    Rsw2Auger1
    Rsw2Auger2

    ''' <summary>
    ''' END_PARAMS is 249, one past Rsw2Auger2 at 248.
    ''' </summary>
    END_PARAMS
    ' Names that callers in other parts use; no source numbers them. A name that means a member above goes, and its
    ' callers take that member: a key's name is its text in the main-screen file and tables, one name a value.
    Active_Order = 250
    ''' <summary>
    ''' Every named key from Active_Order (250) on lies above END_PARAMS (249). A key below 249 is
    ''' therefore always a positional one.
    ''' </summary>
    AirIn = 251
    AirOut = 252
    ALARM_ON_OFF = 253
    ''' <summary>
    ''' Ammonia_Treatment is 255 after ALARM_ON_OFF at 253, so no key has the value 254.
    ''' </summary>
    Ammonia_Treatment = 255
    Analog_Output_Channel_Set = 256
    ANALOG_VALUE_COOL = 257
    ANALOG_VALUE_COOLPAD = 258
    ANALOG_VALUE_EXHAUST_FAN = 259
    ANALOG_VALUE_FOGGER = 260
    ANALOG_VALUE_HEAT = 261
    ANALOG_VALUE_RADIANT_HIGH = 262
    ANALOG_VALUE_RADIANT_LOW = 263
    ANALOG_VALUE_STIR_FAN = 264
    ANALOG_VALUE_TUNNEL_FANS = 265
    ATTIC_INLET_OPEN = 266
    ATTIC_OPEN_ON_OFF = 267
    AtticOpenSwitch = 268
    AUGER_MOTOR = 269
    AugerSwitch = 270
    AutoCalibrationImpulse = 271
    ''' <summary>
    ''' Avrage_Weight is 273 after AutoCalibrationImpulse at 271, so 272 names no key.
    ''' </summary>
    Avrage_Weight = 273
    BinaryOverridState = 274
    BodyWeight = 276
    Booster_ = 277
    CAPACITY = 278
    Capacity_Unit = 279
    CFM_Percents = 280
    ChannelT_BL_MainValue = 281
    CHICKEN_NEST_AUTO_DOOR_OPEN = 282
    Circuit_Breaker = 283
    CO2_PERCENT = 284
    CO2_ppm = 285
    CONTROL_MODE = 287
    Control_States = 288
    ControlSystemControlWork = 292
    ''' <summary>
    ''' COOL_PAD_ON_OFF is 304 after ControlSystemControlWork at 292, so no key takes 293 to 303.
    ''' </summary>
    COOL_PAD_ON_OFF = 304
    CoolerSwitch = 307
    Cooling_ = 308
    Cooling_Fan_Step_Indication_A = 309
    Cooling_Fan_Step_Indication_B = 310
    Cooling_Fan_Step_Indication_C = 311
    Cooling_Fan_Step_Indication_D = 312
    Cooling_Status = 313
    Cooling_Temperature_Sensor_Input = 314
    CoolPad_Flush = 315
    CoolPadPumpSwitch = 316
    Count_SetString = 317
    ''' <summary>
    ''' The ctrl...Relay keys take the unbroken run 318 to 339, in text order.
    ''' </summary>
    ctrlAtticLowRelay = 318
    ctrlAugerLowRelay = 319
    ctrlCoolPadRelay = 320
    ctrlCoolRelay = 321
    ctrlDimmerRelay = 322
    ctrlExhaustFanRelay = 323
    ctrlExtraRelay = 324
    ctrlFeedLowRelay = 325
    ctrlFoggerRelay = 326
    ctrlHeatRelay = 327
    ctrlLightRelay = 328
    ctrlNestOpenRelay = 329
    ctrlRadiantHighRelay = 330
    ctrlRadiantLowRelay = 331
    ctrlStirFanRelay = 332
    ctrlTunnelFanRelay = 333
    ctrlWaterBypassRelay = 334
    ctrlWaterFeedRelay = 335
    ctrlWaterLineRelay = 336
    ctrlWaterMainRelay = 337
    ctrlWaterOODRelay = 338
    ctrlWaterSrelay = 339
    Current_Birds_Count = 340
    Current_CFM_level = 341
    CurrentBreedTempAdjusted = 349
    CurrentFanSpeed = 350
    CurrentFanWatt_WeightSensorB1 = 351
    CurrentPressureAdjusted = 352
    CurrentSystemHumidity_Test = 353
    CurrentVentMaxOutput = 354
    CurrentVentMinOutput = 355
    CURTAIN_OPEN_1_ON_OFF = 356
    CurtainOpenSwitch1 = 357
    Cycle_Act = 358
    Cycle_Prog = 359
    CycleStatus = 360
    Daily_DayFeedRate = 362
    Daily_WaterFeedRate = 363
    DailyWaterConsumption = 364
    DEAD_WEIGHT_DAILY = 366
    Dry_Cont = 367
    EC_ACT_ARRAY = 368
    EC_Actual = 369
    EC_Pre_Process = 370
    EC_PRG_ARRAY = 371
    EC_Target = 372
    Egg_RoomTemperature = 373
    ''' <summary>
    ''' Emergincy_Temperature_1 is 374 after Egg_RoomTemperature at 373, a run separate from the
    ''' keys at 98 and 99.
    ''' </summary>
    Emergincy_Temperature_1 = 374
    Emergincy_Temperature_2 = 375
    EstimatedBL = 377
    EXHAUST_FAN_ON_OFF = 378
    ExhaustFanSwitch = 379
    EXTRA_RELAY1_ON_OFF = 380
    EXTRA_SYSTEM_MAIN_SCREEN = 381
    ExtraSystem = 382
    ExtraSystem1 = 383
    ExtraSystem2 = 384
    ExtraSystem3 = 385
    ExtraSystem4 = 386
    FalseFlash = 387
    FEED_AUGER_USAGE_HEADER = 388
    Feed_Room_Temperature = 389
    FEEDER_MOTOR = 390
    Feeder_On_Off_Weight_SensorA_1 = 391
    FeederMotor = 392
    FeederTemp = 393
    FeedMotorSwitch = 394
    Fert_ = 396
    Fert_Actual = 397
    Fert_Prog = 398
    Fert_Target = 399
    Filter_Status0 = 400
    Filter_Status1 = 401
    Flow = 402
    Flow_ACT_ARRAY = 403
    Flow_nom = 404
    Flow_PRG_ARRAY = 405
    Flushing_Active = 406
    Flushing_Delta_Pressue = 407
    Flushing_Filter_Qty = 408
    Flushing_Status = 409
    FoggerSwitch = 411
    GrowthTime = 414
    HeatSwitch = 420
    HOPPER_PRESET_HEADER = 421
    HOUSE_UNITS_CURTIANS_STATUS = 422
    HOUSE_UNITS_INLETS_STATUS = 423
    HOUSE_UNITS_LIGHT_DIMMER_A_LEVEL = 424
    HOUSE_UNITS_TUNNEL_STATUS = 425
    HOUSE_UNITS_VARIABLE_HEAT = 426
    HOUSE_UNITS_ZONE_INLET_PARAMETERS = 427
    Humidity_Out = 430
    INLET_OPEN_1_ON_OFF = 433
    InletOpenSwitch1 = 434
    Irrigation_ = 435
    IS_CYCLE = 436
    IS_CYCLE_STATE = 437
    IS_CYCLE_TIME = 438
    IS_FEED = 439
    IS_LOCKED = 440
    IS_ON_CYCLE = 441
    Is_Rain = 442
    IS_SIREN = 443
    Is_THI = 444
    IsHouseInBrooding = 445
    ''' <summary>
    ''' Light1 to Light4 take 446 to 449. They differ from Light_1 to Light_4 at 178 to 181.
    ''' </summary>
    Light1 = 446
    Light2 = 447
    Light3 = 448
    Light4 = 449
    LIGHT_DIMMER = 450
    ''' <summary>
    ''' Values follow text order, not the digit, so Light_Dimmer_10 (452) comes before
    ''' Light_Dimmer_2 (453). Light_Dimmer_n is not a base plus n.
    ''' </summary>
    Light_Dimmer_1 = 451
    Light_Dimmer_10 = 452
    Light_Dimmer_2 = 453
    Light_Dimmer_3 = 454
    Light_Dimmer_4 = 455
    Light_Dimmer_5 = 456
    Light_Dimmer_6 = 457
    Light_Dimmer_7 = 458
    Light_Dimmer_8 = 459
    Light_Dimmer_9 = 460
    LIGHT_DIMMER_LEVEL = 461
    LIGHT_DIMMER_RELAY1_LEVEL = 462
    LIGHT_ON_OFF = 463
    LightDimmerLevel2 = 464
    LightDimmerValue1 = 465
    Lights_Controller_E_1 = 466
    LightSwitch = 467
    LightSwitch2 = 468
    LightTimeChannel = 469
    LightTimeHours = 470
    LightTimeMinutes = 471
    LightTimeSeconds = 472
    Livability_Percents = 473
    LIVE_WEIGHT_DAILY = 474
    Main_Valve1 = 476
    Main_Valve2 = 477
    Main_Valve3 = 478
    Main_Valve4 = 479
    Main_Valve5 = 480
    Main_Valve6 = 481
    MainValue = 482
    Manual_Prog = 484
    MasterKeyIsOn = 485
    Meat_Thermometer1_Sensor = 486
    Meat_Thermometer2_Sensor = 487
    Misting_ = 489
    Nebulizer_Timer_1_Indication = 491
    Nebulizer_Timer_2_Indication = 492
    Nebulizer_Timer_3_Indication = 493
    NEST_ON_OFF = 494
    NestSwitch = 495
    Next_Seq = 496
    Next_Seq_Time = 497
    NumAlarms = 498
    OFFSET_TEMPERATURE = 499
    ''' <summary>
    ''' Here too the values follow text order. OutputRelay10 is 502, between OutputRelay1 (501) and
    ''' OutputRelay16 (503), and some relay numbers have no key.
    ''' </summary>
    OutputRelay1 = 501
    OutputRelay10 = 502
    OutputRelay16 = 503
    OutputRelay17 = 504
    OutputRelay18 = 505
    OutputRelay19 = 506
    OutputRelay2 = 507
    OutputRelay20 = 508
    OutputRelay21 = 509
    OutputRelay22 = 510
    OutputRelay23 = 511
    OutputRelay25 = 512
    OutputRelay26 = 513
    OutputRelay27 = 514
    OutputRelay28 = 515
    OutputRelay29 = 516
    OutputRelay3 = 517
    OutputRelay30 = 518
    OutputRelay4 = 519
    OutputRelay5 = 520
    OutputRelay6 = 521
    OutputRelay7 = 522
    OutputRelay9 = 523
    OutsideHumidity = 524
    OutsideTemperature = 525
    Pause = 526
    PH_ACT_ARRAY = 527
    PH_Actual = 528
    PH_PRG_ARRAY = 529
    PH_Target = 530
    PID_FeedBack_Mode = 531
    PrecisionType = 532
    PreCooling_Motor = 533
    PreCooling_Pump = 534
    PressureOverridState = 536
    PrimeTempDisplay = 537
    ProbesGroup1 = 538
    Pump1 = 539
    Pump2 = 540
    Pump3 = 541
    Pump4 = 542
    Pump5 = 543
    Pump6 = 544
    Rad_Sum = 545
    RADIANT_HIGH_ON_OFF = 546
    RADIANT_LOW_ON_OFF = 547
    RadiantHighSwitch = 548
    RadiantLowSwitch = 549
    RELAY1 = 550
    Relay_Device_1 = 551
    Relay_Device_10 = 552
    ''' <summary>
    ''' The RelayMode_Total keys take the unbroken run 553 to 592.
    ''' </summary>
    RelayMode_Total_AtticInlet = 553
    RelayMode_Total_Auger = 554
    RelayMode_Total_Cool = 555
    RelayMode_Total_CoolPad = 556
    RelayMode_Total_CurtainOpen1 = 557
    RelayMode_Total_CurtainOpen2 = 558
    RelayMode_Total_CurtainOpen3 = 559
    RelayMode_Total_CurtainOpen4 = 560
    RelayMode_Total_ExhaustFan = 561
    RelayMode_Total_ExtraSystem = 562
    RelayMode_Total_Feed = 563
    RelayMode_Total_Fogger = 564
    RelayMode_Total_Heat = 565
    RelayMode_Total_Inlet1 = 566
    RelayMode_Total_Inlet2 = 567
    RelayMode_Total_Inlet3 = 568
    RelayMode_Total_Inlet4 = 569
    RelayMode_Total_Light = 570
    RelayMode_Total_Nest1 = 571
    RelayMode_Total_Nest2 = 572
    RelayMode_Total_Nest3 = 573
    RelayMode_Total_Nest4 = 574
    RelayMode_Total_NestOpen = 575
    RelayMode_Total_RadiantHigh = 576
    RelayMode_Total_RadiantLow = 577
    RelayMode_Total_S_Valve = 578
    RelayMode_Total_StirFan = 579
    RelayMode_Total_TunnelFan = 580
    RelayMode_Total_TunnelInlet1 = 581
    RelayMode_Total_TunnelInlet2 = 582
    RelayMode_Total_TunnelInlet3 = 583
    RelayMode_Total_TunnelInlet4 = 584
    RelayMode_Total_TunnelInlet5 = 585
    RelayMode_Total_TunnelInlet6 = 586
    RelayMode_Total_Water = 587
    RelayMode_Total_WaterBypass = 588
    RelayMode_Total_WaterLine = 589
    RelayMode_Total_WaterMain = 590
    RelayMode_Total_WaterOnDemand = 591
    RelayMode_Total_Zone1Inlet1 = 592
    Rem_Time = 593
    RoomLight10_MiCodeConnuction = 594
    RoomLight1_MiCodeConnuction = 595
    S_ValveSwitch = 596
    ScreenWeight_DAILY = 597
    Sequence = 598
    SpeedMode = 599
    Stage_Vent_ModeStep = 600
    ''' <summary>
    ''' StaticPressure is 601, a different key from Static_Pressure at 52.
    ''' </summary>
    StaticPressure = 601
    STIR_FAN_ON_OFF = 602
    StirFanSwitch = 603
    SVALVE = 604
    SVALVE_ON_OFF = 605
    TARGET_PRESSURE_UNIT = 608
    ''' <summary>
    ''' Temperature1Sensor is 618 after TARGET_PRESSURE_UNIT at 608, so no key takes 609 to 617.
    ''' </summary>
    Temperature1Sensor = 618
    Temperature_1 = 619
    Temperature_Data_for_Last_24_Hours = 620
    Temperature_Data_Last_24_Hours = 621
    ''' <summary>
    ''' TemperatureCurve is 622, a separate key from Temperature_Curve at 5.
    ''' </summary>
    TemperatureCurve = 622
    TemperatureHistory = 623
    TemperatureSensor1 = 625
    Total_Dayly_Female_Cult = 628
    Total_Dayly_Female_Mortality = 629
    Total_Dayly_Female_Moved = 630
    Total_Dayly_Male_Cult = 631
    Total_Dayly_Male_Mortality = 632
    Total_Dayly_Male_Moved = 633
    TOTAL_FEMALE_CULT_REMOVAL = 634
    TOTAL_FEMALE_MORTALITY = 635
    TOTAL_FEMALE_MOVED = 636
    TOTAL_MALE_CULT_REMOVAL = 637
    TOTAL_MALE_MORTALITY = 638
    TOTAL_MALE_MOVED = 639
    TotalDailyFeed = 640
    TUNNEL_FAN_ON_OFF = 641
    TUNNEL_OPEN_1_ON_OFF = 642
    TunnelFanSwitch = 643
    TunnelOpenSwitch1 = 644
    Uncomp_Prog = 645
    Valve1 = 646
    Valve2 = 647
    Valve3 = 648
    Valve4 = 649
    Valve_Prog = 650
    Valves_In_Irrigation = 651
    Variable_heat1 = 652
    Variable_heat2 = 653
    Variable_heat3 = 654
    Variable_heat4 = 655
    Variable_heat5 = 656
    Variable_heat6 = 657
    Variable_heat7 = 658
    Variable_heat8 = 659
    VariableHeater1Percent = 660
    VariableHeater8Percent = 661
    VariableHeaterValue1 = 662
    VariableHeatSwitch = 663
    ''' <summary>
    ''' VentMax is 664 and comes before VentMin at 665.
    ''' </summary>
    VentMax = 664
    VentMin = 665
    Water_Act_Qty = 666
    Water_Act_Time = 667
    Water_Heater_Pump = 669
    Water_Left = 670
    Water_Mode = 671
    WATER_MOTOR = 672
    Water_Prg_Qty = 673
    Water_Prg_Time = 674
    WATER_USAGE_HEADER = 675
    WaterByPassSwitch = 676
    WaterLineSwitch = 677
    WaterMainSwitch = 678
    WaterMotorSwitch = 679
    WaterONDemandSwitch = 680
    Weight_Data_for_Last_10_Days = 681
    WeightHistory = 682
    WeightSensor = 683
    WeightSensorID = 684
    ''' <summary>
    ''' WSC is 686 after WeightSensorID at 684, so 685 names no key.
    ''' </summary>
    WSC = 686
    ZONE_INLET_POS_1_ON_OFF = 687
    ZoneInletSwitch1 = 688
    ' The EC/pH dosing channels that the Irrigation main screen finds by name.
    Fert_Open1 = 689
    Fert_Open2 = 690
    Fert_Open3 = 691
    Fert_Open4 = 692
    Fert_Open5 = 693
    Fert_Open6 = 694
    Fert_Open7 = 695
    Fert_Open8 = 696
    ''' <summary>
    ''' Fert_Min1 is 697, exactly eight past Fert_Open1.
    ''' </summary>
    Fert_Min1 = 697
    Fert_Min2 = 698
    Fert_Min3 = 699
    Fert_Min4 = 700
    Fert_Min5 = 701
    Fert_Min6 = 702
    Fert_Min7 = 703
    Fert_Min8 = 704
    Fert_Act1 = 705
    Fert_Act2 = 706
    Fert_Act3 = 707
    Fert_Act4 = 708
    Fert_Act5 = 709
    Fert_Act6 = 710
    Fert_Act7 = 711
    Fert_Act8 = 712
    Fert_Max1 = 713
    Fert_Max2 = 714
    Fert_Max3 = 715
    Fert_Max4 = 716
    Fert_Max5 = 717
    Fert_Max6 = 718
    Fert_Max7 = 719
    Fert_Max8 = 720
    Fert_Flow1 = 721
    Fert_Flow2 = 722
    Fert_Flow3 = 723
    Fert_Flow4 = 724
    Fert_Flow5 = 725
    Fert_Flow6 = 726
    Fert_Flow7 = 727
    Fert_Flow8 = 728
    ''' <summary>
    ''' Dosing_Pump_Type1 is 729, so Dosing_Pump_Type8 at 736 is the highest value in the enum.
    ''' </summary>
    Dosing_Pump_Type1 = 729
    Dosing_Pump_Type2 = 730
    Dosing_Pump_Type3 = 731
    Dosing_Pump_Type4 = 732
    Dosing_Pump_Type5 = 733
    Dosing_Pump_Type6 = 734
    Dosing_Pump_Type7 = 735
    Dosing_Pump_Type8 = 736
End Enum
