' Copies edited system parameter values from a grid table into the controller's in-memory
' parameter objects, choosing which fields exist by memory version and unit type. It also exposes
' a few of those values through a variable list and provides a static key-to-value row lookup.
' UpdateStructStandard passes most groups to their own UpdateStructFromDataTable and reads single
' keys through Utilities.GetValueFromGridByName. Temperatures, differentials, pressures and times
' are converted to their transmit form before they are stored. A failure anywhere is logged and
' marks the readback as failed instead of propagating.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DalnoMex
Imports SolnoLio
Imports ControllerConfiguration

Partial Public Class SystemParameters
    Inherits cPlatinumProTable


    ' ******************************** system parameter variables **************************

    '*********************************************************************************
    Protected Overridable Sub UpdateStructStandard(ByVal dg_table As datagridTable)
        ' One handler covers every step, so an exception partway leaves earlier objects already
        ' updated and later ones untouched before the failure flag is set.
        Try
            '*************************  system parameters  ****************************
            m_objSys_Temp_Curve.UpdateStructFromDataTable(dg_table)
            ' Each group object reads its own keys from the same table, so the order of these
            ' calls does not feed values between them.
            m_objSys_Humidity_STD.UpdateStructFromDataTable(dg_table)

            m_objSys_AmmoniaTreatmentStandard.UpdateStructFromDataTable(dg_table)
            m_objSys_CO2TreatmentStandard.UpdateStructFromDataTable(dg_table)

            m_objSys_StaticPressure.UpdateStructFromDataTable(dg_table)

            ' Individual time and temperature settings are read by key with index 0; the
            ' differential passes through DiffToTransmit before it is stored.
            m_objSys_Temp_Curve.m_structSysTempCurve.Min_Tun_Fan_On = Utilities.GetValueFromGridByName(dg_table, "SysPar_TimeTemp_MinTunFanOn", 0)
            m_objSys_VentilationLevels.TunnelExitDelay = Utilities.GetValueFromGridByName(dg_table, "SysPar_TimeTemp_TunExitDelay", 0)
            m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TimeTemp_NonBroodDiff", 0))

            ' The stir fan fields are filled key by key rather than through a group update.
            m_objSys_StirFan.m_structSetStirFan.DelayTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_StirFan_DelayTime", 0)
            m_objSys_StirFan.m_structSetStirFan.Duration = Utilities.GetValueFromGridByName(dg_table, "SysPar_StirFan_OnTime", 0)
            m_objSys_StirFan.m_structSetStirFan.StopContFlag = Utilities.GetValueFromGridByName(dg_table, "SysPar_StirFan_OnTemp_Output", 0)
            m_objSys_StirFan.m_structSetStirFan.Output = Utilities.GetValueFromGridByName(dg_table, "SysPar_StirFan_VarStirOutput", 0)

            m_objSys_RadiantHeaters.UpdateStructFromDataTable(dg_table)
            m_objSys_CoolPad.UpdateStructFromDataTable(dg_table)

            ' Memory versions 0 through 10 keep inlet 2 and power-up calibration as two plain
            ' fields. Power-up calibration reads column 1 of the row found by name and casts it to
            ' Byte, so a value outside 0–255 throws into the handler. Later versions use the full
            ' calibration structure.
            Select Case m_intMemoryVersion
                Case 0 To 10
                    m_objSys_VentAndCurtainLevels.Inlet2Calib = Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Calib", 0)
                    m_objSys_VentAndCurtainLevels.PowerUpCalib = CByte(dg_table.Item(Utilities.GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib", 0), 1))

                Case Else
                    UpdateCurtainCalibrationStruct(dg_table)
            End Select

            ' Curtain minimum position, step delay and step size are stored only from memory
            ' version 17.
            If m_intMemoryVersion >= 17 Then
                m_objSys_STD_Curtain.MinPosition = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curtain_MinPosition", 0)
                m_objSys_STD_Curtain.StepsDelay = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curtain_StepsDelay", 0)
                m_objSys_STD_Curtain.StepSizePercent = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curtain_StepSizePercent", 0)
            End If

            ' From version 24, attic settings go into the Ver7 table object. From and to times
            ' become numbers via FromTimeToNum and then Short. The stop fan is the m_listFans
            ' element at the index held in the grid, so that value must be a valid list index.
            ' Older versions update the earlier vent-and-curtain object as a whole.
            If m_intMemoryVersion >= 24 Then
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_Att_MinAtticTempOperate", 0))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_Att_MaxTempDisAttic", 0))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime = CShort(Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "SysPar_Att_OperateFromTime", 0))))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime = CShort(Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "SysPar_AttOperateToTime", 0))))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticStopFanNew = m_listFans(CInt(Utilities.GetValueFromGridByName(dg_table, "SysPar_Att_StopFanNew", 0)))
                m_objSys_VentAndCurtainLevelsTableVer7.TempChoice = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_Att_Ventilation_By", 0))
            Else
                m_objSys_VentAndCurtainLevels.UpdateStructFromDataTable(dg_table)
            End If

            ' only for version different from 6
            If m_intMemoryVersion <> 6 Then
                m_objSys_Light.UpdateStructFromDataTable(dg_table)
            End If

            ''water and feed parameters
            If CType(m_enumPlatinumType, UnitsIDs) = UnitsIDs.Pltn04_Breeder Or _
            CType(m_enumPlatinumType, UnitsIDs) = UnitsIDs.Pltn01_Breeder Or _
            CType(m_enumPlatinumType, UnitsIDs) = UnitsIDs.Pltn02_Breeder Or _
            CType(m_enumPlatinumType, UnitsIDs) = UnitsIDs.Pltn01_Breeder Then
                ' Breeder unit types take water and feed from an object chosen by memory version
                ' 23; all other types use the common object.
                If m_intMemoryVersion >= 23 Then
                    m_objSys_WaterAndFeed_Bre_MemVer23.UpdateStructFromDataTable(dg_table)
                Else
                    m_objSys_WaterAndFeed_Bre.UpdateStructFromDataTable(dg_table)
                End If
            Else
                m_objSys_WaterAndFeed.UpdateStructFromDataTable(dg_table)
            End If
            ' Feed quantity and the active silo are updated for every unit type.
            m_objFeedQuantity.UpdateStructFromDataTable(dg_table)
            m_objActiveSilo.UpdateStructFromDataTable(dg_table)

            ' Emergency settings are skipped for Pltn07 controllers and whenever the configured
            ' controller major version is 6.
            If CType(m_enumPlatinumType, UnitsIDs) <> UnitsIDs.Pltn07_Controller And m_objConfigurator.m_objHouseInfo.ControllerVersionMajor <> 6 Then
                m_objSys_EmergencySet.UpdateStructFromDataTable(dg_table)
            End If

            m_objSys_Alarm_Setting.UpdateStructFromDataTable(dg_table)
            m_objSys_STDFoggers.m_floatBand = Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_HumBand", 0)

            m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_STDVar_Speed_MV_Off", 0))
            ' Table version 3 and later store the day value as UInt16 in MV_Day_New. Older tables
            ' use a Byte field, where a value above 255 throws into the handler.
            If m_objSys_STDVar_Speed.Table_Version >= 3 Then
                m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day_New = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_STDVar_Speed_MV_Day_New", 0), UInt16)
            Else
                m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_STDVar_Speed_MV_Day", 0), Byte)
            End If

            ' Water-on-demand settings apply only to non-Pltn07 units from memory version 11. The
            ' device id is the m_listWOD entry at the index found in column 1 of the named row.
            If Me.PlatinumType <> UnitsIDs.Pltn07_Controller Then
                If m_intMemoryVersion >= 11 Then
                    m_objSysWaterOnDemand.Flush_Pressure = PressureToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_WaterOnDemand_FlushPressure", 0))
                    m_objSysWaterOnDemand.Device_Id = CType(m_listWOD.Item(CInt(dg_table.Item(Utilities.GetRowNumFromGridByName(dg_table, "SysPar_WaterOnDemand_DeviceId", 0), 1))), UInteger)
                End If
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("SystemParameters", "UpdateStructStandard", CByte(m_intControllerID), m_intTableCommandID, ex.ToString())
            ' Callers can check this flag to learn that some fields may not have been updated.
            m_blnReadBackFailed = True
        End Try
    End Sub
    '**************************************************************************************
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' The list is appended to, not cleared. The version 24 switch selects the same inlet
        ' object that UpdateStructStandard fills.
        If m_intMemoryVersion >= 24 Then
            VariablesList.Add(m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.IsByPosition)
        Else
            VariablesList.Add(m_objSys_VentAndCurtainLevels.m_structZoneInletSet.IsByPosition)
        End If
        VariablesList.Add(m_objSys_StaticPressure.SideVent)
        ' Quantity is always taken from the common water and feed object, whatever the unit type.
        VariablesList.Add(m_objSys_WaterAndFeed.Quantity)
    End Sub
    '***********************************************************************
    Public Shared Function CheckValueFromGridByName(ByVal dg_table As DataTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0, Optional ByVal DefaultValue As Object = Nothing) As Object

        Dim res As Object = Nothing

        Dim rows() As DataRow
        ' Doubling single quotes keeps the name a single literal inside the Select filter, and a
        ' Nothing name becomes an empty string.
        Dim safeName As String = If(param_name, "").Replace("'", "''")
        ' Tables with a Column3 are matched on that column; all others are matched on a column
        ' named key.
        If dg_table.Columns.Contains("Column3") Then
            rows = dg_table.Select("Column3='" & safeName & "'")
        Else
            rows = dg_table.Select("key='" & safeName & "'")
        End If

        ' With no match, DefaultValue is returned and param_row_number keeps its incoming value.
        ' When the key is duplicated, param_index picks among the matches. For example, index 1
        ' returns column 1 of the second match and that row's table position. An index past the
        ' matches throws to the caller.
        If rows.Length = 0 Then
            res = DefaultValue
        Else
            res = rows(param_index).Item(1)
            ' The row number is the position of the matched row within the table.
            param_row_number = dg_table.Rows.IndexOf(rows(param_index))
        End If

        Return res
    End Function
    
End Class
