Option Strict Off
Option Explicit On

Imports DalnoMex
Imports DevicesGroupsManager

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Update the curtain values in the grid.
    ''' </summary>
    ''' <param name="dg_table">The data grid tables.</param>
    ''' <param name="row_num">The grid row number.</param>
    ''' <param name="combo_row_index">The combo Row Index.</param>
    ''' <param name="header_row_index">The header Row Index.</param>
    ''' <param name="Decimal_row_index">The Decimal Row Index.</param>
    Protected Overridable Sub UpdateCurtainSetInGridVer7(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Each setting fills one new row, with its label key in column 0 and its value in column
        ' 1. Only the value call passes row_num through increase, so the label call must come
        ' first.
        With dg_table
            ' Only the models listed below get three curtain day and level pairs. Every other
            ' model gets only the second day pair.
            Select Case m_enumPlatinumType

                Case ControllerType.Rangemate_2_rooms_sm, ControllerType.Layermate_4L_6Inputs, ControllerType.Layermate_4L, ControllerType.Layermate_5L_LTV_3Inputs, ControllerType.Layermate_5L_LTV, ControllerType.Layermate_5L_3Inputs, ControllerType.Layermate_5L
                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_SecDay")
                    ' Day values come from Inlet2Day and levels from the default indexer. Both use
                    ' the same index, 0 to 2, for the second to fourth day.
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0))  ' set the values of the curtain second day temp

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_SecLevel")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7(0))  ' set the values of the curtain second day level 

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_ThirdDay")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(1)) ' set the values of the curtain third day temp

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_ThirdLevel")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7(1))  ' set the values of the curtain third day level 

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_ForthDay")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(2)) ' set the values of the curtain fourth day temp

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_ForthLevel")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7(2))  ' set the values of the curtain fourth day level 

                Case Else

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_SecDay")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0))  ' set the values of the curtain second day temp

                    dg_table.AddRow()
                    .set_Item(row_num, 0, -1, "SysParVer7_Curts_SecLevel")
                    .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7(0))  ' set the values of the curtain second day level 
            End Select

            ' Calibration rows sit between the curtain rows and the attic rows, and row_num is
            ' handed on so the attic rows can follow them.
            UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

            dg_table.AddRow()
            .set_Item(row_num, 0, -1, "SysPar_Att_MinAtticTempOperate")
            ' Attic temperatures go through TempToView and attic times through FromNumToTime.
            ' AtticToLevel is shown as stored.
            .set_Item(increase(row_num), 1, -1, TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp))

            dg_table.AddRow()
            .set_Item(row_num, 0, -1, "SysPar_Att_OperateToLevel")
            .set_Item(increase(row_num), 1, -1, m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel)

            dg_table.AddRow()
            .set_Item(row_num, 0, -1, "SysPar_Att_OperateFromTime")
            .set_Item(increase(row_num), 1, -1, FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime))

            dg_table.AddRow()
            .set_Item(row_num, 0, -1, "SysPar_AttOperateToTime")
            .set_Item(increase(row_num), 1, -1, FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime))

            dg_table.AddRow()
            .set_Item(row_num, 0, -1, "SysPar_Att_MaxTempDisAttic")
            .set_Item(increase(row_num), 1, -1, TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp))

        End With

        ' Layermate_4L_6Inputs gets both the three curtain pairs and the zone inlet rows.
        ' Rangemate_AO_And_Pluse_sm gets only the second day pair plus the zone inlet rows, which
        ' come after the attic rows.
        If m_enumPlatinumType = ControllerType.Rangemate_AO_And_Pluse_sm Or m_enumPlatinumType = ControllerType.Layermate_4L_6Inputs Then
            UpdateZoneInletSetInGridVer7(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If
    End Sub

End Class
