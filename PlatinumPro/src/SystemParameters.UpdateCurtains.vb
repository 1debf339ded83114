' Copies curtain, attic and zone-inlet settings from a datagridTable into this class's in-memory
' structures, choosing both the target structure and the grid row names by m_intMemoryVersion.
' Versions 0 to 23 fill m_objSys_VentAndCurtainLevels from rows named
' "Sys_CurtainsSetup_Struct.*", and any other version fills m_objSys_VentAndCurtainLevelsTableVer7
' from "SysPar_*" rows. UpdateCurtainsStruct calls UpdateZoneInletStruct for two controller types,
' and that method branches on the same version ranges, so both write into the same structure.
' UpdateCurtainCalibrationStruct fills m_objSysCurtainCalibration whatever the version.
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Logging
Imports DalnoMex
Imports System.Xml.Serialization

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Fills the curtain and attic fields of whichever structure matches the memory version.
    ''' Temperatures pass through TempToTransmit and times through FromTimeToNum before they are
    ''' stored.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainsStruct(ByVal dg_table As datagridTable)
        Select Case m_intMemoryVersion
            ' Only versions 0 to 10 carry CurtainStep, Inlet2Calib and PowerUpCalib, so these
            ' fields are written only in this branch.
            Case 0 To 10
                m_objSys_VentAndCurtainLevels.CurtainStep = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.TunnelCurtain_Step", 0)
                m_objSys_VentAndCurtainLevels.TRCurtStopFan = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan", 0)
                m_objSys_VentAndCurtainLevels.Inlet2Day = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Day", 0)
                m_objSys_VentAndCurtainLevels.Inlet2Level = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Level", 0)
                m_objSys_VentAndCurtainLevels.Inlet2Calib = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Calib", 0)
                ' Finds the row by name and reads column 1 of that row directly, instead of using
                ' GetValueFromGridByName like the other fields.
                m_objSys_VentAndCurtainLevels.PowerUpCalib = dg_table(dg_table.GetRowNumFromGridByName("Sys_CurtainsSetup_Struct.Power_Up_Calib", 0), 1)
                m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.AtticMinTemp", 0))

                ' CShort raises an exception if the cell holds a value that is not numeric or
                ' falls outside the Int16 range.
                m_objSys_VentAndCurtainLevels.AtticToLevel = CShort(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_To_Level", 0))
                m_objSys_VentAndCurtainLevels.AtticFromTime = FromTimeToNum(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_From_Time", 0))
                m_objSys_VentAndCurtainLevels.AtticToTime = FromTimeToNum(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_To_Time", 0))
                m_objSys_VentAndCurtainLevels.MaxTempForAttic = TempToTransmit(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.MaxTempForAttic", 0))

            ' Versions 11 to 23 use the same rows as versions 0 to 10 but skip CurtainStep,
            ' Inlet2Calib and PowerUpCalib.
            Case 11 To 23
                m_objSys_VentAndCurtainLevels.TRCurtStopFan = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan", 0)
                m_objSys_VentAndCurtainLevels.Inlet2Day = dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Day", 0)
                m_objSys_VentAndCurtainLevels.Inlet2Level = CShort(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Level", 0))

                m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.AtticMinTemp", 0))

                m_objSys_VentAndCurtainLevels.AtticToLevel = CShort(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_To_Level", 0))
                m_objSys_VentAndCurtainLevels.AtticFromTime = FromTimeToNum(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_From_Time", 0))
                m_objSys_VentAndCurtainLevels.AtticToTime = FromTimeToNum(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_To_Time", 0))
                ' The MaxTempForAttic row is stored in AtticMaxTemp here, while the 0 to 10 branch
                ' stores it in MaxTempForAttic.
                m_objSys_VentAndCurtainLevels.AtticMaxTemp = TempToTransmit(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.MaxTempForAttic", 0))
            ' Any version outside 0 to 23, such as 24, writes to the Ver7 structure, using the
            ' "SysPar_" row names.
            Case Else
                Select Case m_enumPlatinumType
                    ' These controller types get three second-inlet day and level pairs plus the
                    ' attic settings. Indexes 0, 1 and 2 take the "Sec", "Third" and "Forth" rows,
                    ' in that order.
                    Case ControllerType.MasterPortal_Max, ControllerType.Pacific, ControllerType.PlatinumPacific, ControllerType.PremierSheluze_New, ControllerType.PacificMax23, ControllerType.PacificPro, ControllerType.MasterPortal_20

                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0) = dg_table.GetValueFromGridByName("SysPar_Curts_SecDay", 0)
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(0) = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_SecLevel", 0))

                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(1) = dg_table.GetValueFromGridByName("SysPar_Curts_ThirdDay", 0)
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(1) = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_ThirdLevel", 0))

                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(2) = dg_table.GetValueFromGridByName("SysPar_Curts_ForthDay", 0)
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(2) = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_ForthLevel", 0))

                        m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0))
                        m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel = CShort(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                        m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime = FromTimeToNum(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0))
                        m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime = FromTimeToNum(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0))
                        m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0))
                    ' Every other controller type writes only the first day and level pair. The
                    ' remaining pairs and the attic fields of the Ver7 structure keep their
                    ' earlier values.
                    Case Else
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0) = dg_table.GetValueFromGridByName("SysPar_Curts_SecDay", 0)
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(0) = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_SecLevel", 0))

                End Select
        End Select
        ' Zone-inlet settings are copied only for these two controller types. The call runs after
        ' the version branch above, and the callee's own version check sends the values to the
        ' same structure.
        If m_enumPlatinumType = ControllerType.PremierSheluze_New Or m_enumPlatinumType = ControllerType.MasterPortal_19Tunnel Then
            UpdateZoneInletStruct(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Fills the curtain calibration structure from "SysPar_Curts_*" rows. It does not check the
    ''' memory version or the controller type.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainCalibrationStruct(ByVal dg_table As datagridTable)
        ' Both the start and the end of the calibration window go through FromTimeToNum.
        m_objSysCurtainCalibration.From_Time = FromTimeToNum(dg_table.GetValueFromGridByName("SysPar_Curts_FromTime", 0))
        m_objSysCurtainCalibration.To_Time = FromTimeToNum(dg_table.GetValueFromGridByName("SysPar_Curts_ToTime", 0))

        m_objSysCurtainCalibration.Curtain_Step = dg_table.GetValueFromGridByName("SysPar_Curts_NumStepsVentCalibration", 0)
        ' Power-up calibration is read from column 1 of the named row, the same way PowerUpCalib
        ' is read above.
        m_objSysCurtainCalibration.Power_Up_Calib = dg_table(dg_table.GetRowNumFromGridByName("SysPar_Curts_VentCalobratePowerUp", 0), 1)
        m_objSysCurtainCalibration.Prox2_Edge = dg_table.GetValueFromGridByName("SysPar_Curts_Prox2_Edge", 0)
        ' The outside-temperature threshold goes through TempToTransmit, like the other absolute
        ' temperatures.
        m_objSysCurtainCalibration.Close_Below_Out_Temp = TempToTransmit(dg_table.GetValueFromGridByName("SysPar_Curts_Close_Below_Out_Temp", 0))
    End Sub

    ''' <summary>
    ''' Copies the zone-inlet compensation settings. The version ranges decide which structure's
    ''' m_structZoneInletSet is written.
    ''' </summary>
    Protected Overridable Sub UpdateZoneInletStruct(ByVal dg_table As datagridTable)
        Select Case m_intMemoryVersion
            ' Versions 0 to 23 store five zone-inlet fields in the older structure.
            Case 0 To 23
                With m_objSys_VentAndCurtainLevels
                    .m_structZoneInletSet.Compensation = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Compensation", 0)
                    .m_structZoneInletSet.CompensationDelay = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Delay", 0)
                    ' Hysteresis is a temperature difference, so it is converted with
                    ' DiffToTransmit and not TempToTransmit.
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Temperature", 0))
                    .m_structZoneInletSet.MaxCompnsationOpening = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Max", 0)
                    ' The operation mode comes from column 1 of the named row and is stored in
                    ' IsByPosition.
                    .m_structZoneInletSet.IsByPosition = dg_table(dg_table.GetRowNumFromGridByName("SysPar_ZoneInlet_Operation", 0), 1)
                End With

            ' Later versions write the same five fields plus AbsMinPosition and MotorDelay.
            Case Else
                With m_objSys_VentAndCurtainLevelsTableVer7
                    .m_structZoneInletSet.Compensation = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Compensation", 0)
                    .m_structZoneInletSet.CompensationDelay = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Delay", 0)
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Temperature", 0))
                    .m_structZoneInletSet.MaxCompnsationOpening = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Max", 0)
                    .m_structZoneInletSet.IsByPosition = dg_table(dg_table.GetRowNumFromGridByName("SysPar_ZoneInlet_Operation", 0), 1)
                    .m_structZoneInletSet.AbsMinPosition = dg_table.GetValueFromGridByName("SysPar_ZoneInlet_AbsMinPosition", 0)
                    ' This row name starts with "SysParNew_" rather than "SysPar_", so a lookup
                    ' under the shorter prefix would not find it.
                    .m_structZoneInletSet.MotorDelay = dg_table.GetValueFromGridByName("SysParNew_ZoneInlet_MotorDelay", 0)
                End With

        End Select

    End Sub

End Class
