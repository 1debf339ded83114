' Each Copy method passes fields of m_structSettings, one at a time and in a fixed order, to
' ElementConverterA, along with the shared conv_buf, the direction in m_enumDataDirection and the
' caller's index. Since index is passed ByRef through every call, any change ElementConverterA
' makes to it carries into the next field and back to the caller, so the methods can be chained on
' one index. SetRowsAndColsNum overrides the base table shape.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable

    ''' <summary>
    ''' Handles eleven NaturalSeeting fields; the line order is the order ElementConverterA sees
    ''' them, so moving a line changes that sequence.
    ''' </summary>
    Public Sub CopyNaturalData(ByRef index As Integer)

        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.TemperatureBand, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.LoTemperatureDiff, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.HiTemperatureDiff, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.LoOutTemperatureDiff, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.HiOutTemperatureDiff, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.MaxWindSpeedEnter, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ExitWindSpeed, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.FromDay, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ToDay, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.FromTime, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ToTime, m_enumDataDirection, index)
    End Sub

    ''' <summary>
    ''' Handles five InletSetting fields, in the order listed.
    ''' </summary>
    Public Sub CopyInletData(ByRef index As Integer)

        ElementConverterA(conv_buf, m_structSettings.InletSetting.Volt_Min, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.InletSetting.Volt_Max, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.InletSetting.Min_Open, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.InletSetting.Max_Open, m_enumDataDirection, index)
        ElementConverterA(conv_buf, m_structSettings.InletSetting.Fan2_Pos, m_enumDataDirection, index)

    End Sub

    Public Sub CopyTimerData(ByRef index As Integer)

        Dim i As Integer

        ' Covers three timer entries, 0 to 2, with four fields each, so twelve calls in all;
        ' TimerSetting needs at least three elements.
        For i = 0 To 2

            ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).FromTime, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).ToTime, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).TimeOn, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).TimeOff, m_enumDataDirection, index)


        Next

    End Sub

    Public Sub CopyLightData(ByRef index As Integer)

        Dim i As Integer

        ' Covers five light entries, 0 to 4, with four fields each, so twenty calls; LightSetting
        ' needs at least five elements.
        For i = 0 To 4

            ElementConverterA(conv_buf, m_structSettings.LightSetting(i).FromTime, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.LightSetting(i).ToTime, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.LightSetting(i).LightOn, m_enumDataDirection, index)
            ElementConverterA(conv_buf, m_structSettings.LightSetting(i).LightOff, m_enumDataDirection, index)


        Next

    End Sub


    Public Overrides Sub SetRowsAndColsNum()

        ' Only the column count is set here; the row count is not touched.
        m_intTableTotalColumns = 2

    End Sub


End Class
