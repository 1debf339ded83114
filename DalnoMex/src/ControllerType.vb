''' <summary>
''' Numbers are set explicitly and not in name order; changing one changes the meaning of any
''' stored or exchanged code. RSW2 uses 4 and RFS6 uses 5.
''' </summary>
Public Enum ControllerType
    ''' <summary>
    ''' NONE is 0, so a ControllerType field that was never assigned reads as NONE rather than as
    ''' any real controller.
    ''' </summary>
    NONE = 0
    ''' <summary>
    ''' The AC2000 codes run 1 pig, 2 broiler, 3 breeder. AC2000Type.BROILER is 0, but the broiler
    ''' code here is 2, so map between the two enums by name.
    ''' </summary>
    AC2000_PIG = 1
    AC2000_BROILER = 2
    AC2000_BREEDER = 3
    'RSW2 Defines
    AC2000_HP_BROILER = 8

    'Agri2000 controller types - AC2000 Plus!

    AC2000_PLUS_BREEDER = 30
    ''' <summary>
    ''' The Plus codes run breeder, broiler, pig, which is the reverse of the codes 1 to 3. Adding
    ''' 29 to an AC2000 code therefore does not give its Plus form: AC2000_PIG 1 plus 29 is 30,
    ''' which is AC2000_PLUS_BREEDER.
    ''' </summary>
    AC2000_PLUS_BROILER = 31
    AC2000_PLUS_PIG = 32

    ''' <summary>
    ''' These take 44, 45 and 47 and leave 46 for PLATINUM_PIGS further down, so a range test of 44
    ''' to 47 also takes in a Platinum controller.
    ''' </summary>
    PIGGUARD = 44
    SUPERGUARD = 45
    ELEMENT = 47

    '###########################  Platinum controllers
    'Controller Types
    PLATINUM_PRO = 20           'Cursolor
    ''' <summary>
    ''' The Platinum codes 20, 23, 28 and 46 are not contiguous and interleave with other families,
    ''' so each must be tested by its own value.
    ''' </summary>
    PLATINUM_PLUS = 23          'New e-Touch
    PLATINUM_2_82 = 28
    PLATINUM_PIGS = 46          ' Pigs platinum controller
    '###########################  Platinum controllers

    RSW2 = &H4
    ''' <summary>
    ''' These RSW2 curve codes sit below 1000, outside the virtual START to END range.
    ''' </summary>
    VIRTUAL_RSW2_GP = 401   'RSW2 Curve Program
    ''' <summary>
    ''' 401 to 403 are consecutive, so one range test covers the three RSW2 curve codes. The RSW2
    ''' controller itself is 4, outside that range.
    ''' </summary>
    VIRTUAL_RSW2_BRO = 402   'RSW2 Curve Program
    VIRTUAL_RSW2_BRE = 403   'RSW2 Curve Program

    ''' <summary>
    ''' SMART at 61 lies outside both the virtual band 1000 to 1126 and the pig band from 4000, so a
    ''' range test on either leaves it out.
    ''' </summary>
    SMART = 61
    ''' <summary>
    ''' RFS6 is 5; its line variants use the separate codes 1123 and 1124.
    ''' </summary>
    RFS6 = &H5

    'Communicator configuration type
    COMMUNICATOR_TYPE = &H7F

    'Design controller
    DESIGN_CONTROLLER = 666

    '###########################  Pigs controllers
    'Pigs controller
    PIGS_BASIC = 4000  'Millennium
    ''' <summary>
    ''' Each farrowing code is the plain pig code plus 300: PIGS_BASIC 4000 becomes
    ''' PIGS_FARROW_BASIC 4300, 4100 becomes 4400 and 4200 becomes 4500. All six lie above ALL
    ''' (1127), so a loop from NONE to ALL never reaches them.
    ''' </summary>
    PIGS_MULTI_HOUSE = 4100  'Millennium2
    PIGS_Avance = 4200  'Millennium3
    PIGS_FARROW_BASIC = 4300  'Millennium2
    PIGS_FARROW_MULTI_HOUSE = 4400  'Millennium2
    PIGS_FARROW_Avance = 4500  'Millennium3
    '###########################  Pigs controllers


    VIRTUAL_CONTROLS_TYPES_START = 1000
    '----------------------------------------------------------------------
    VIRTUAL_PLATINUM_CONTROLS_START = 1100
    '----------------------------------------------------------------------
    PLATINUM_PLUS_BROILER_PRECISION = 1101
    ''' <summary>
    ''' Every Platinum variant lies in 1101 to 1120, strictly between
    ''' VIRTUAL_PLATINUM_CONTROLS_START (1100) and END (1121), so a test for a value between those
    ''' bounds, both excluded, finds them all.
    ''' </summary>
    PLATINUM_PLUS_BREEDER_PRECISION = 1102
    PLATINUM_PLUS_AC2000_3G_PRECISION = 1103
    PLATINUM_PLUS_PRO_BROILER_PRECISION = 1104
    PLATINUM_PLUS_PRO_TOUCH_PRECISION = 1105
    PLATINUM_PLUS_PIGS_PRECISION = 1106
    PLATINUM_PLUS_LAYERS_PRECISION = 1107

    ''' <summary>
    ''' A STANDARD code equals its PRECISION code plus 7 only for the first five pairs: BROILER 1101
    ''' gives 1108 and PRO_TOUCH 1105 gives 1112. PIGS_PRECISION 1106 plus 7 is 1113, which is
    ''' PRO_BREEDER_STANDARD; PIGS_STANDARD is 1114.
    ''' </summary>
    PLATINUM_PLUS_BROILER_STANDARD = 1108
    PLATINUM_PLUS_BREEDER_STANDARD = 1109
    PLATINUM_PLUS_AC2000_3G_STANDARD = 1110
    PLATINUM_PLUS_PRO_BROILER_STANDARD = 1111
    PLATINUM_PLUS_PRO_TOUCH_STANDARD = 1112
    PLATINUM_PLUS_PRO_BREEDER_STANDARD = 1113
    PLATINUM_PLUS_PIGS_STANDARD = 1114
    ''' <summary>
    ''' From 1115 on, precision and standard entries alternate across families with no fixed step,
    ''' so whether a code is precision or standard can only be read from its name.
    ''' </summary>
    PLATINUM_PLUS_PRO_LAYER_PRECISION = 1115
    PLATINUM_PLUS_PRO_BREEDER_PRECISION = 1116
    PLATINUM_PLUS_PRO_PIGS_PRECISION = 1117
    PLATINUM_PLUS_LAYERS_STANDARD = 1118
    PLATINUM_PLUS_PRO_LAYERS_STANDARD = 1119
    PLATINUM_PLUS_PRO_PIGS_STANDARD = 1120
    ''' <summary>
    ''' END is one past the last Platinum variant. Adding a variant means raising END, which
    ''' would then collide with VIRTUAL_RFS6_CONTROLS_START at 1122.
    ''' </summary>
    VIRTUAL_PLATINUM_CONTROLS_END = 1121
    '----------------------------------------------------------------------
    VIRTUAL_RFS6_CONTROLS_START = 1122
    '----------------------------------------------------------------------
    RFS6_SINGLE_LINE = 1123
    ''' <summary>
    ''' Both line variants sit strictly between VIRTUAL_RFS6_CONTROLS_START (1122) and END (1125).
    ''' The whole RFS6 band ends before VIRTUAL_CONTROLS_TYPES_END at 1126.
    ''' </summary>
    RFS6_MULTI_LINE = 1124
    '----------------------------------------------------------------------
    VIRTUAL_RFS6_CONTROLS_END = 1125
    '----------------------------------------------------------------------
    VIRTUAL_CONTROLS_TYPES_END = 1126

    ''' <summary>
    ''' ALL is one past VIRTUAL_CONTROLS_TYPES_END; the pig codes 4000 to 4500 lie above both.
    ''' </summary>
    ALL = 1127

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    _2100V2 = 6009
    ''' <summary>
    ''' These alias codes start at 6009 and lie above the pig band and ALL, so no virtual or pig
    ''' range test includes them. Their numbers have gaps, for example 6019 and 6021 are unused, so
    ''' a name cannot be found by counting from 6009.
    ''' </summary>
    _2200V2 = 6010
    AC = 6011
    ''' <summary>
    ''' AC2000 here is 6012, while AC2000Type.AC2000 is 3. The two enums share the name but not the
    ''' value, so a cast between them gives a different member.
    ''' </summary>
    AC2000 = 6012
    AC2000_BREEDERFE = 6013
    AC2000_EMEA = 6014
    AC2000_ETAF = 6015
    AC2000_PLUS = 6016
    AC2000_PLUS_FE = 6017
    AC2000_PLUS_FEP = 6018
    AC2000BreederOne = 6020
    ADAC = 6022
    ADAC_Breeder = 6023
    ADAC_Layer = 6024
    AlarmIO = 6025
    All_PRO_3 = 6026
    All_PRO_5 = 6027
    AngleR48 = 6028
    Arad_Tornado = 6029
    ASTRA_W_SC2 = 6030
    Azure_X11 = 6031
    B_1 = 6032
    B_32 = 6033
    B_61 = 6034
    B_68 = 6035
    BC_3010 = 6036
    BC_6400 = 6037
    BC_8400 = 6038
    BinController = 6039
    Brd = 6040
    BREEDER = 6041
    Breeder3S_No_12S_3HatzExt = 6042
    Breeder3S_Pelvoza_Ph3_3HatzExt = 6043
    BREEDER_EGG_COMPUTER = 6044
    BreedersT4 = 6045
    BreedersT5 = 6046
    BreedersT5Upgrade = 6047
    Broiler2000 = 6048
    Broiler2000XL = 6049
    Broiler2000XLS = 6050
    BroilerOnePhase = 6051
    C_063 = 6052
    C_088 = 6053
    cBroiler2006 = 6054
    cBroiler2010 = 6055
    cBroiler207 = 6056
    cBroiler208 = 6057
    cBroiler209 = 6058
    CHICKEN_LAYERS_CONTROLLER = 6059
    Chn = 6060
    Ckn = 6061
    CknDC = 6062
    cLayer202V2 = 6063
    cLayer203 = 6064
    cLayer204 = 6065
    cLayer208 = 6066
    CLMT_AC2000_16_EX = 6067
    CLMT_AC2000S_8 = 6068
    CLMT_AC2000S_8_EX = 6069
    CO2 = 6070
    ControllerCC = 6071
    ControllerCCPlus = 6072
    ControllerDDC = 6073
    cPigHog = 6074
    Curtain = 6075
    Dairy_Cow = 6076
    Dairy_Rack = 6077
    DEMO_MULTI_STAGE = 6078
    DemoRTC = 6079
    DIFFCON_2000 = 6081
    EA10_ECI = 6083
    ePLATINUM_PRO = 6092
    ePLATINUM_PRO_E = 6093
    ePLATINUM_PRO_T = 6094
    ePlatinumPRO12 = 6095
    ePlatinumPRO4 = 6096
    ePlatinumPRO8 = 6097
    ePlatinumPROL12 = 6098
    ePlatinumPROL4 = 6099
    ePlatinumPROL8 = 6100
    ePlatinumPROLM2 = 6101
    ePlatinumPROLM6 = 6102
    Eva = 6103
    ExtremeX7 = 6104
    F5_2015 = 6105
    F5_COMP = 6106
    Fan_Coil = 6107
    FCSC = 6108
    FCSC_Plus = 6109
    FNP4000 = 6110
    Gate = 6111
    Harvest_N_Go = 6112
    Heifer = 6113
    HotCat = 6114
    IC = 6115
    iChick = 6116
    IntegratorA = 6117
    ''' <summary>
    ''' IRRIGATION is 91, far below its neighbours in this list, so it falls among the low codes
    ''' rather than in the 6000 block.
    ''' </summary>
    IRRIGATION = 91
    [IS] = 6119
    Layer = 6120
    Layermate_4L = 6121
    Layermate_4L_6Inputs = 6122
    Layermate_5L = 6123
    Layermate_5L_3Inputs = 6124
    Layermate_5L_LTV = 6125
    Layermate_5L_LTV_3Inputs = 6126
    MasterEA10_ECI = 6127
    MasterPortal_19Tunnel = 6128
    MasterPortal_20 = 6129
    MasterPortal_Max = 6130
    MultiStageCKN = 6131
    MultiStageCKN_Max = 6132
    NA0106 = 6133
    NA0216 = 6134
    Nest = 6135
    newAlizaPro = 6136
    newPlatinum = 6137
    NON_CONNECTED = 6138
    Nucleus = 6139
    NURSERY_BROODER_FARROWING = 6140
    NURSERY_BROODER_FARROWING_MONO = 6141
    P_008 = 6147
    P_022 = 6148
    Pacific = 6149
    PacificMax23 = 6150
    PacificPro = 6151
    ''' <summary>
    ''' The three PAR_ codes exceed 32767, so unlike the other codes they do not fit in a Short, and
    ''' a checked conversion of one to Short fails.
    ''' </summary>
    PAR_16842752 = 16842752
    PAR_16842754 = 16842754
    PAR_33619969 = 33619969
    PB_Momentum_200Gal = 6155
    PB_Momentum_Max = 6156
    Pearl_AC2000_16 = 6157
    Peripheral_Setting_Platinum128 = 6158
    Pig_VB = 6159
    Plat_Pro_Above_330_Simple_With_BreederCurves = 6163
    Plat_Pro_Above_330_With_BreederCurves = 6164
    Plat_Pro_Evap_Above_330_Simple_With_BreederCurves = 6165
    Plat_Pro_Evap_Above_330_With_BreederCurves = 6166
    Plat_Pro_Evap_Simple_With_BreederCurves = 6167
    Plat_Pro_Evap_With_BreederCurves = 6168
    Plat_Pro_Simple_With_BreederCurves = 6169
    Plat_Pro_With_BreederCurves = 6170
    Platinum10 = 6171
    Platinum10_Pelvoza_New_Cool = 6172
    Platinum92_No_12S_Hatz = 6173
    Platinum92_No_Hatz = 6174
    Platinum92_Pelvoza_Ph3 = 6175
    Platinum92_Pelvoza_Ph3_New_Cool = 6176
    Platinum_10_Europe = 6177
    Platinum_16_Europe = 6178
    Platinum_2 = 6179
    Platinum_20 = 6180
    Platinum_20_RS = 6181
    Platinum_25 = 6182
    Platinum_25_RS = 6183
    Platinum_5 = 6184
    PLATINUM_6_RELAYS_BOARD = 6185
    Platinum_8 = 6186
    PLATINUM_8_RELAYS_BOARD = 6187
    PLATINUM_COMPACT = 6188
    PLATINUM_COMPACT_1_USER_BOARDS = 6189
    PLATINUM_ECO_12_INPUT = 6190
    Platinum_IM = 6191
    Platinum_Lite_4 = 6192
    PLATINUM_MACHINES_4_RELAYS_BOARD = 6193
    PLATINUM_MINI = 6194
    PLATINUM_MINI_GT = 6195
    PLATINUM_MINI_VISION = 6196
    PLATINUM_MINI_VISION_E_VENTI_1 = 6197
    PLATINUM_MINI_VISION_E_VENTI_2 = 6198
    PLATINUM_MINI_VISION_E_VENTI_3 = 6199
    Platinum_Pro_4 = 6200
    Platinum_Pro_SE = 6201
    Platinum_Pro_V11 = 6202
    Platinum_Pro_V3 = 6203
    Platinum_Pro_V4 = 6204
    Platinum_Pro_V6 = 6205
    Platinum_Pro_Vip = 6206
    Platinum_Pro_Vip_SE = 6207
    Platinum_RV1 = 6208
    PLATINUM_VISION = 6209
    PLATINUM_VISION_E = 6210
    PLATINUM_VISION_E_HOTKEY_3_RELAYS_BOARD = 6211
    PLATINUM_VISION_E_VENTI_1 = 6212
    PLATINUM_VISION_ULTRA = 6213
    PlatinumCompact = 6214
    PlatinumITC = 6215
    PlatinumITC_10 = 6216
    PlatinumLayers = 6217
    PlatinumLayersSure = 6218
    PlatinumLite1000 = 6219
    PlatinumLite1021 = 6220
    PlatinumOldTwoScales = 6221
    PlatinumPacific = 6222
    PlatinumPlus = 6223
    PlatinumPlusAirForce = 6224
    PlatinumPlusMini = 6225
    PlatinumPlusSuperNova = 6226
    PlatinumPlusSuperStorm = 6227
    PlatinumPro_10_Layers = 6229
    PlatinumPro_12_8DR5 = 6230
    PlatinumPro_12Base = 6231
    PlatinumPro_24_20DR5 = 6232
    PlatinumPro_24Base = 6233
    PlatinumPro_24DR5 = 6234
    PlatinumPro_4 = 6235
    PlatinumPro_4_Layer = 6236
    PlatinumPro_5_IP = 6237
    PlatinumPro_5_IP_Layer = 6238
    PlatinumPro_5_Layers = 6239
    PlatinumPro_CO2 = 6240
    PlatinumPro_Drytek = 6241
    PlatinumPro_FB = 6242
    PlatinumPro_Limited = 6243
    PlatinumProCA = 6244
    PlatinumProCF = 6245
    PlatinumProCMA = 6246
    PlatinumProCOMI = 6247
    PlatinumProCOMO = 6248
    PlatinumProDA = 6249
    PlatinumProDF = 6250
    PlatinumProFA = 6251
    PlatinumProMD = 6252
    PlatinumProT5 = 6253
    PlatinumProT5Upgrade = 6254
    PlatinumProTE = 6255
    PM_022 = 6257
    PM_050 = 6258
    PM_052 = 6259
    PNL_CTRL = 6260
    Poultry = 6261
    Poultry5CBC = 6262
    POW = 6263
    PowerX7 = 6264
    PP04PLUS = 6265
    PremierSheluze_New = 6266
    Prestige = 6267
    Pro = 6268
    PRO2 = 6269
    PRO_PLATINUM = 6270
    PRO_PLATINUM_T4 = 6271
    ProBroilerDC = 6272
    ProBroilerLayers = 6273
    ProBroilerLayersMax = 6274
    ProLayers = 6275
    ProLayersMax = 6276
    ProLayersPlus = 6277
    ProMax = 6278
    ProPlus = 6279
    PS_032 = 6280
    PS_034 = 6281
    PS_050 = 6282
    PS_052 = 6283
    PS_054 = 6284
    PS_056 = 6285
    PWMA_066 = 6286
    R12 = 6287
    Rangemate_2_rooms_sm = 6288
    Rangemate_AO_And_Pluse_sm = 6289
    ROT_7 = 6290
    RSW2_ADS = 6291
    Rsw3 = 6292
    Sapphire_X5 = 6293
    ScaleCalibrationProMD = 6294
    Sinuc2000 = 6295
    SM_60 = 6296
    SM_60_42 = 6297
    SmartDairy = 6298
    SmartOne = 6299
    SMT_Platinum_5 = 6300
    TEH = 6301
    TNB_16 = 6302
    TNB_32 = 6303
    TNB_64 = 6304
    TNB_8 = 6305
    TNP2000SE = 6306
    TNP2000SETunnel = 6307
    TNP3000SE = 6308
    TNP3000SETunnel = 6309
    Tnz8 = 6310
    TomDC = 6311
    Tunnel = 6312
    Turkey_16 = 6313
    Turkey_8 = 6314
    UnityPro = 6315
    UnityProLayers = 6316
    UX300 = 6317
    Vector = 6318
    VELVONO_CONTROLLER_CONFIGURABLE = 6319
    Ver36 = 6320
    Ver40 = 6321
    Ver44 = 6322
    Ver48 = 6323
    VERSUS_W_SC2 = 6324
    WM_60 = 6325
    WM_60_42 = 6326
    WNC = 6327
    WSC = 6328
    WSC_Max = 6329
    X_088 = 6330
    Breedicor = 6331
    BreedicorEnviILC = 6332
    BreedicorEnviILCNMF = 6333
    ''' <summary>
    ''' 6334 is the highest alias in the 6000 block. Visual Basic accepts two names with the same
    ''' value without complaint, so a new member needs a number checked against every existing one.
    ''' </summary>
    BreedicorPelleraPacific = 6334
End Enum

''' <summary>
''' Numbers do not follow the names' sequence: VALIDATE_START is 3 and VALIDATE_DONE is 0, so
''' comparing states with &lt; or &gt; gives no order.
''' </summary>
Public Enum ControllersValidationStates
    ''' <summary>
    ''' VALIDATE_DONE is 0, so a newly declared state reads as done before any validation has
    ''' started.
    ''' </summary>
    VALIDATE_DONE = 0
    VALIDATE_SUCCEEDED = 1
    VALIDATE_FAILED = 2
    VALIDATE_START = 3
    VALIDATING = 4
    ''' <summary>
    ''' IDLE at 5 is the largest value, one above VALIDATING.
    ''' </summary>
    IDLE = 5       'When app start load the last loaded file if one existed
End Enum

''' <summary>
''' Implicit values 0 to 9; reordering the names renumbers them.
''' </summary>
Public Enum ControllerTypeFamily
    ''' <summary>
    ''' BREEDER is 0 and is the default of this type. Family numbers are not ControllerType codes:
    ''' RFS6 is 8 here but 5 there, so map between the two by name.
    ''' </summary>
    BREEDER
    BROILER
    PIGS
    AC3G
    SGPG
    ELEMENT
    AC2000
    RSW2
    RFS6
    PLATINUM
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    DEMO_MULTI_STAGE = 10
    ''' <summary>
    ''' These aliases share names with ControllerType members but not their values: FCSC is 11 here
    ''' and 6108 there, and POW is 13 here and 6263 there.
    ''' </summary>
    FCSC = 11
    PNL_CTRL = 12
    POW = 13
    PRO_BIN = 14
    PRO_Stages = 15
    RTC_Breeder = 16
    RTC_Broiler = 17
End Enum
