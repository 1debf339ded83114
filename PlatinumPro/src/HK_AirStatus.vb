' Decodes one status record that a controller returns for table command 156 into a private
' structure, then lays it out as a 22-row, two-column grid. CopyDataForReceive picks one of two
' version-specific routines, and each reads the byte buffer field by field into the same
' m_structHK. ConvertDataFromStructureToDataTable then reads that structure, scales raw integers
' into display units and replaces marker values with dashes. The row indexes written there must
' stay within the row count set in SetRowsAndColsNum.
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class HK_AirStatus
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Values for one air setting. When a CycleOnTime or CycleOffTime is -1, the grid shows dashes
    ''' instead of a number.
    ''' </summary>
    Private Structure AirProperty
        Dim Level As UInt16
        Dim CycleOnTime As Int32
        Dim CycleOffTime As Int32
        Dim TotalAir As Int32
        Dim AirPerKg As Single
    End Structure

    ''' <summary>
    ''' Holds the decoded record. Offset is filled only by the version-2 read and is never placed in
    ''' the grid.
    ''' </summary>
    Private Structure HK_AirStatusStruct
        Dim AverageTemperature As Int16
        Dim OutsideTemperature As Int16
        Dim InsideHumidiy As Int16
        Dim Offset As Int16
        Dim Weight As Int32
        Dim MinimumAir As AirProperty
        Dim MaxsimumAir As AirProperty
        Dim CurrentAir As AirProperty
        Dim FanDefineInCurrentLevel As Byte
    End Structure

    ''' <summary>
    ''' State shared by the two halves of the class: the receive routines write into it and the grid
    ''' conversion reads from it. A conversion run before any receive shows the zeroed defaults from
    ''' the constructor.
    ''' </summary>
    Private m_structHK As HK_AirStatusStruct

    Public Sub New()
        m_intTableCommandID = 156

        m_structHK = New HK_AirStatusStruct
        ' Record size is measured from the structure as declared here, so adding or reordering
        ' fields in HK_AirStatusStruct changes it.
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size

        m_boolReadTableSizeFromController = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' Adds nothing to the base initialisation.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Only version-1 records lack the Offset field. Every other version value, unknown ones
        ' included, is changed to 2 and read with the Offset layout.
        If Table_Version = 1 Then   'old mpc
            CopyDataForReceiveVer1()
        Else
            Table_Version = 2
            CopyDataForReceiveVer2()
        End If
    End Sub

    Protected Sub CopyDataForReceiveVer1()
        ' Reading starts at index 1, so the first byte of conv_buf is not decoded. The same bIndex
        ' is passed to each call, which makes the call order below the field order in the buffer.
        Dim bIndex = 1

        Utilities.ElementConverterA(conv_buf, m_structHK.AverageTemperature, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutsideTemperature, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.InsideHumidiy, DataDirection.FromByteArrayToStructure, bIndex)
        ' No Offset read here: Weight follows humidity directly, and m_structHK.Offset keeps
        ' whatever value it already had.
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.FanDefineInCurrentLevel, DataDirection.FromByteArrayToStructure, bIndex)
    End Sub

    Protected Sub CopyDataForReceiveVer2()
        ' Same start index and field order as version 1, except that Offset sits between humidity
        ' and weight.
        Dim bIndex = 1

        Utilities.ElementConverterA(conv_buf, m_structHK.AverageTemperature, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutsideTemperature, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.InsideHumidiy, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.Offset, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)

        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.Level, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOnTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOffTime, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.TotalAir, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.AirPerKg, DataDirection.FromByteArrayToStructure, bIndex)
        Utilities.ElementConverterA(conv_buf, m_structHK.FanDefineInCurrentLevel, DataDirection.FromByteArrayToStructure, bIndex)
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        ' The two columns and 22 rows cover indexes 0 to 21 used in
        ' ConvertDataFromStructureToDataTable, which writes only column 1.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 22
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Temperatures arrive in hundredths, so a raw 2350 shows as 23.5. A raw 10000 divides to
        ' exactly 100 and is shown as dashes instead.
        dg_table(0, 1) = IIf(m_structHK.AverageTemperature / 100 = 100, "---", m_structHK.AverageTemperature / 100)
        dg_table(1, 1) = IIf(m_structHK.OutsideTemperature / 100 = 100, "---", m_structHK.OutsideTemperature / 100)
        ' A raw humidity of -100 scales to -1 and is shown as 0 rather than a dash.
        dg_table(2, 1) = IIf(m_structHK.InsideHumidiy / 100 = -1, 0, m_structHK.InsideHumidiy / 100)
        ' Weight arrives in thousandths, so a raw 2500 shows as 2.5.
        dg_table(3, 1) = m_structHK.Weight / 1000

        dg_table(4, 1) = m_structHK.CurrentAir.Level
        ' Rows 5, 11 and 17, one in each air block, are always dashes.
        dg_table(5, 1) = "- - -"
        ' Current cycle times appear only when FanDefineInCurrentLevel is exactly 1; any other
        ' byte value puts dashes in both rows. Inside that branch, -1 still means dashes.
        If (m_structHK.FanDefineInCurrentLevel = 1) Then
            If (m_structHK.CurrentAir.CycleOnTime = -1) Then
                dg_table(6, 1) = "- - -"
            Else
                dg_table(6, 1) = m_structHK.CurrentAir.CycleOnTime
            End If

            If (m_structHK.CurrentAir.CycleOffTime = -1) Then
                dg_table(7, 1) = "- - -"
            Else
                dg_table(7, 1) = m_structHK.CurrentAir.CycleOffTime
            End If
        Else
            dg_table(6, 1) = "- - -"
            dg_table(7, 1) = "- - -"
        End If
        ' TotalAir is shown through CapacityToView, while AirPerKg on the next row is shown as
        ' stored.
        dg_table(8, 1) = CapacityToView(m_structHK.CurrentAir.TotalAir)
        dg_table(9, 1) = m_structHK.CurrentAir.AirPerKg

        ' The minimum block repeats the current layout six rows later and the maximum block six
        ' rows after that. Both show their cycle times whatever the fan flag holds.
        dg_table(10, 1) = m_structHK.MinimumAir.Level
        dg_table(11, 1) = "- - -"
        If (m_structHK.MinimumAir.CycleOnTime = -1) Then
            dg_table(12, 1) = "- - -"
        Else
            dg_table(12, 1) = m_structHK.MinimumAir.CycleOnTime
        End If

        If (m_structHK.MinimumAir.CycleOffTime = -1) Then
            dg_table(13, 1) = "- - -"
        Else
            dg_table(13, 1) = m_structHK.MinimumAir.CycleOffTime
        End If
        dg_table(14, 1) = CapacityToView(m_structHK.MinimumAir.TotalAir)
        dg_table(15, 1) = m_structHK.MinimumAir.AirPerKg

        dg_table(16, 1) = m_structHK.MaxsimumAir.Level
        dg_table(17, 1) = "- - -"
        If (m_structHK.MaxsimumAir.CycleOnTime = -1) Then
            dg_table(18, 1) = "- - -"
        Else
            dg_table(18, 1) = m_structHK.MaxsimumAir.CycleOnTime
        End If

        If (m_structHK.MaxsimumAir.CycleOffTime = -1) Then
            dg_table(19, 1) = "- - -"
        Else
            dg_table(19, 1) = m_structHK.MaxsimumAir.CycleOffTime
        End If
        dg_table(20, 1) = CapacityToView(m_structHK.MaxsimumAir.TotalAir)
        dg_table(21, 1) = m_structHK.MaxsimumAir.AirPerKg

    End Sub

    ''' <summary>
    ''' This table builds no extra data set here, and the method reports success. The Catch branch
    ''' logs the class, method, controller and command IDs and then returns False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_AirStatus", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

End Class
