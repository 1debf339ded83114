' Reads the natural-ventilation status block from a controller buffer and turns it into grid rows.
' It uses one of two layouts, chosen by the IsAtNatural flag inside that block. InitializeTable
' sizes the expected data from the connected curtain-open and tunnel-open relays. CopyData then
' walks the buffer field by field into m_structHK and fills m_listObjCurtainSet with one entry per
' relay slot. PrepareMDT, SetRowsAndColsNum and ConvertDataFromStructureToDataTable all branch on
' m_IsNatural and read that dictionary, so they reflect whatever the last CopyData call left
' there. Outside natural mode the grid shows 16 sensor and condition rows; in natural mode it
' shows ten rows per curtain or tunnel slot.
Imports System.Runtime.InteropServices
Imports DalnoMex


Public Class HK_Natural
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Working copy of the controller record. Natural_Curtains is reused as scratch space for each
    ''' curtain entry CopyData reads, and each finished entry is copied out into
    ''' m_listObjCurtainSet.
    ''' </summary>
    Protected m_structHK As HK_Pro_Structure
    ''' <summary>
    ''' Copy of Natural_Sensors.IsAtNatural from the last CopyData. A value of 1 selects the
    ''' per-curtain layout and 0 selects the sensor-and-conditions layout.
    ''' </summary>
    Protected m_IsNatural As Byte
    ''' <summary>
    ''' Copy of Natural_Sensors.NaturalAsTunnel. When it and m_IsNatural are both 1, CopyData also
    ''' reads entries for the tunnel-open relays.
    ''' </summary>
    Protected m_NaturalAsTunnel As Byte
    Protected m_objDownGridProperties As GridProperties
    ''' <summary>
    ''' Keyed by 1-based slot number, with curtain slots first and then tunnel slots. A Nothing
    ''' value marks a slot whose relay is not connected and which has no bytes in the buffer.
    ''' </summary>
    Protected m_listObjCurtainSet As New Generic.Dictionary(Of Integer, HK_Natural_Curtains?)
    ''' <summary>
    ''' Set to True by InitializeTable; this class does not read it.
    ''' </summary>
    Protected Refresh_Grid As Boolean
    ''' <summary>
    ''' Sets the table number and turns off column headers. It also starts the down grid with an
    ''' empty DataTable and has the table size read from the controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 231
        _ShowColumnsHeader = False
        m_objDtForDownGrid = New DataTable
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Rebuilds the down-grid settings from m_objDtForDownGrid on every read, so the row and column
    ''' counts track the table's current contents. The grid is always read-only, with no headers and
    ''' no caption.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = True
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.ShowCaption = False
            Return m_objDownGridProperties
        End Get
    End Property

    ''' <summary>
    ''' Computes the byte size expected from the controller: one fixed conditions-plus-sensors
    ''' record, plus one curtain record per connected relay. Example: 3 connected curtain-open
    ''' relays and 2 connected tunnel-open relays give 5 × sizeof(Natural_Curtains) +
    ''' m_intRecordSize.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Refresh_Grid = True
        m_intRecordSize = Utilities.sizeof(m_structHK.Natural_Conditions) + Utilities.sizeof(m_structHK.Natural_Sensors)

        Dim m_bytNumberOfCurtainEntries As Byte = 0
        Dim intMaxDevicesInGroup As Byte
        ' Slots are numbered from 1 to the group's maximum. Only connected slots are counted,
        ' because CopyData reads no bytes for unconnected ones.
        intMaxDevicesInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Relay)
        For i As Byte = 1 To intMaxDevicesInGroup
            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", i, TypeOfIO.Relay) = True Then
                m_bytNumberOfCurtainEntries += 1
            End If
        Next
        ' Tunnel-open relays are counted unconditionally here, whereas CopyData reads their
        ' records only when NaturalAsTunnel is 1.
        intMaxDevicesInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay)
        For i As Byte = 1 To intMaxDevicesInGroup
            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", i, TypeOfIO.Relay) = True Then
                m_bytNumberOfCurtainEntries += 1
            End If
        Next
        m_intTotalTableDataSize = (m_bytNumberOfCurtainEntries * Utilities.sizeof(m_structHK.Natural_Curtains)) + m_intRecordSize
    End Sub

    ''' <summary>
    ''' Moves fields between conv_buf and m_structHK in the given direction, reusing one running
    ''' buffer position. The call order must therefore match the controller's byte layout exactly;
    ''' an extra, missing or reordered call shifts every later field. The dictionary is rebuilt from
    ''' scratch on each call.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The buffer position starts at 1, not 0. It is never advanced by hand here, so each
        ' ElementConverterA call moves it past the element it handled.
        Dim conv_buf_index As Integer = 1
        Dim listIndex As Integer = 0
        m_listObjCurtainSet.Clear()

        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Low_In_Temp_Target_Diff, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.High_In_Temp_Target_Diff, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Low_Out_Temp_Target_Diff, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.High_Out_Temp_Target_Diff, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Min_Wind_Speed_to_Enter, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Max_Wind_Speed_to_Exit, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.From_Day, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.To_Day, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.From_Time, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.To_Time, data_direction, conv_buf_index)

        ' The sensor block follows the ten condition fields. Its last two bytes decide, below,
        ' whether any curtain records follow.
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.WindDir, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.HumIn, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.HumOut, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.WindSpeed, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.OutTemp, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.AvgTemp, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.TargetTemp, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.IsRain, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.IsAtNatural, data_direction, conv_buf_index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.NaturalAsTunnel, data_direction, conv_buf_index)
        m_IsNatural = m_structHK.Natural_Sensors.IsAtNatural
        m_NaturalAsTunnel = m_structHK.Natural_Sensors.NaturalAsTunnel
        ' Curtain records exist in the buffer only in natural mode, so in any other mode reading
        ' stops after the sensor block.
        If m_IsNatural = 1 Then
            Dim i As Short
            Dim intMaxDevicesInGroup As Short
            intMaxDevicesInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Relay)
            For i = 1 To intMaxDevicesInGroup
                ' The key equals the slot number. After the loop it holds the last curtain slot
                ' number (or stays 0 if the group is empty), and the tunnel loop continues
                ' counting from there.
                listIndex = i
                ' An unconnected slot consumes no buffer bytes but still gets a Nothing entry, so
                ' the keys stay contiguous from 1.
                If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", i, TypeOfIO.Relay) Then
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.FunctionID, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.TimeToNextStage, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.AverageTemp, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.CurtainPos, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MaxPos, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenTemp, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenPos, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepCloseTemp, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepClosePos, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MinPos, data_direction, conv_buf_index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.IsWindInfluensed, data_direction, conv_buf_index)

                    ' Positions read above 100 are clamped to 100 before being stored.
                    If m_structHK.Natural_Curtains.CurtainPos > 100 Then
                        m_structHK.Natural_Curtains.CurtainPos = 100
                    End If
                    ' Adding stores a copy of the structure value, so later reads into
                    ' Natural_Curtains do not change entries already stored.
                    m_listObjCurtainSet.Add(listIndex, CType(m_structHK.Natural_Curtains, HK_Natural_Curtains?))
                Else
                    m_listObjCurtainSet.Add(listIndex, Nothing)
                End If
            Next
            ' Tunnel keys continue after the curtain keys. Example: a curtain group maximum of 4
            ' gives keys 1–4, and tunnel slots 1 and 2 then get keys 5 and 6.
            If m_NaturalAsTunnel = 1 Then
                Dim intMaxDevicesInGroup1 As Short
                intMaxDevicesInGroup1 = m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay)
                For s As Short = 1 To intMaxDevicesInGroup1
                    listIndex += 1
                    If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", s, TypeOfIO.Relay) Then
                        ' Tunnel records use the same eleven-field order and the same 100 clamp as
                        ' curtain records.
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.FunctionID, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.TimeToNextStage, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.AverageTemp, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.CurtainPos, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MaxPos, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenTemp, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenPos, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepCloseTemp, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepClosePos, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MinPos, data_direction, conv_buf_index)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.IsWindInfluensed, data_direction, conv_buf_index)
                        If m_structHK.Natural_Curtains.CurtainPos > 100 Then
                            m_structHK.Natural_Curtains.CurtainPos = 100
                        End If
                        m_listObjCurtainSet.Add(listIndex, m_structHK.Natural_Curtains)
                    Else
                        m_listObjCurtainSet.Add(listIndex, Nothing)
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Trims the metadata to the rows of the active layout. Natural mode drops the sensor and
    ''' condition rows and then replicates the remaining rows per curtain; the other mode drops the
    ''' per-curtain rows. Any exception is logged and reported as False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            If m_IsNatural = 1 Then
                Me.RemoveRowMDTByFieldName("HK_Natural_WindSpeed")
                Me.RemoveRowMDTByFieldName("HK_Natural_WindDirect")
                Me.RemoveRowMDTByFieldName("HK_Natural_OutsideTemp")
                Me.RemoveRowMDTByFieldName("HK_Natural_TargetTemp")
                Me.RemoveRowMDTByFieldName("HK_Natural_Rain")
                Me.RemoveRowMDTByFieldName("HK_Natural_HumidityIn")
                Me.RemoveRowMDTByFieldName("HK_Natural_HumidityOut")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenGrowthDays")
                Me.RemoveRowMDTByFieldName("HK_Natural_TimeFrame")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenOutsideTempTo")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenOutsideTempFrom")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenInsideTempTo")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenInsideTempFrom")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenWindSpeedFrom")
                Me.RemoveRowMDTByFieldName("HK_Natural_BetweenWindSpeedTo")
                Me.RemoveRowMDTByFieldName("HK_Natural_AvrTemp")

                ' Must run after the removals above, because it copies whatever rows remain as the
                ' template for each curtain.
                UpdateNaturalVentilationMetadata()
            Else
                Me.RemoveRowMDTByFieldName("HK_CurrentPosition")
                Me.RemoveRowMDTByFieldName("HK_NextStep")
                Me.RemoveRowMDTByFieldName("HK_StepOpenTemp")
                Me.RemoveRowMDTByFieldName("HK_StepOpenPos")
                Me.RemoveRowMDTByFieldName("HK_StepCloseTemp")
                Me.RemoveRowMDTByFieldName("HK_StepClosePos")
                Me.RemoveRowMDTByFieldName("HK_MinCurtPos")
                Me.RemoveRowMDTByFieldName("HK_MaxCurtPos")
                Me.RemoveRowMDTByFieldName("HK_WindInfluence")
                Me.RemoveRowMDTByFieldName("HK_Natural_AvgTemp")

            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_Natural", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Turns the current metadata rows into a template and stacks numbered copies of it. Copy 1 is
    ''' the existing rows; copies 2–4 are merged in, and copies 5–10 as well when m_intMemoryVersion
    ''' is 25 or more. Each copy's rows get the copy number added to the text in columns 12 and 44,
    ''' and copies from 2 on also get new values in columns 14 and 15.
    ''' </summary>
    Private Sub UpdateNaturalVentilationMetadata()

        ' Snapshot taken before the tagging below, so every later copy starts from the untagged
        ' rows.
        Dim metadataCopy = Me.MetadataTable.Copy()

        For index = 0 To Me.MetadataTable.Rows.Count - 1
            Dim value As String = Me.MetadataTable.Rows(index).Item(44) + "1"
            Me.MetadataTable.Rows(index).Item(44) = value
            Dim value2 = Me.MetadataTable.Rows(index).Item(12) + "1"
            Me.MetadataTable.Rows(index).Item(12) = value2
        Next

        ' Columns 14 and 15 receive a count that rises by one every two rows. Example: with 10
        ' template rows, l starts at 10/2 − 1 = 4, so meta2 rows 0–1 get 5, rows 2–3 get 6, and so
        ' on up to rows 8–9 getting 9. The / operator yields a Double, so an odd row count gives
        ' half values.
        Dim l As Double = (Me.MetadataTable.Rows.Count / 2) - 1
        Dim meta2 = metadataCopy.Copy()

        For index = 0 To meta2.Rows.Count - 1

            ' Incrementing only on even indexes gives each pair of rows the same value.
            If (index Mod 2 = 0) Then
                l = l + 1
            End If

            Dim value As String = meta2.Rows(index).Item(44) + "2"
            meta2.Rows(index).Item(44) = value
            Dim value2 = meta2.Rows(index).Item(12) + "2"
            meta2.Rows(index).Item(12) = value2
            meta2.Rows(index).Item(14) = l
            meta2.Rows(index).Item(15) = l
        Next

        Me.MetadataTable.Merge(meta2)

        ' Recomputed from the grown table so this copy continues where the previous one ended.
        ' With 10 template rows and 20 rows after the merge, l starts at 9 and meta3 receives 10
        ' to 14.
        l = (Me.MetadataTable.Rows.Count / 2) - 1
        Dim meta3 = metadataCopy.Copy()

        For index = 0 To meta3.Rows.Count - 1

            If (index Mod 2 = 0) Then
                l = l + 1
            End If

            Dim value As String = meta3.Rows(index).Item(44) + "3"
            meta3.Rows(index).Item(44) = value
            Dim value2 = meta3.Rows(index).Item(12) + "3"
            meta3.Rows(index).Item(12) = value2
            meta3.Rows(index).Item(14) = l
            meta3.Rows(index).Item(15) = l

        Next

        Me.MetadataTable.Merge(meta3)

        l = (Me.MetadataTable.Rows.Count / 2) - 1
        Dim meta4 = metadataCopy.Copy()

        For index = 0 To meta4.Rows.Count - 1

            If (index Mod 2 = 0) Then
                l = l + 1
            End If

            Dim value As String = meta4.Rows(index).Item(44) + "4"
            meta4.Rows(index).Item(44) = value
            Dim value2 = meta4.Rows(index).Item(12) + "4"
            meta4.Rows(index).Item(12) = value2
            meta4.Rows(index).Item(14) = l
            meta4.Rows(index).Item(15) = l

        Next

        Me.MetadataTable.Merge(meta4)

        ' Six more copies, making ten in total, are added only from memory version 25. Earlier
        ' versions stop at four copies, which matches the 40 rows set in SetRowsAndColsNum.
        If m_intMemoryVersion >= 25 Then
            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta5 = metadataCopy.Copy()

            For index = 0 To meta5.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta5.Rows(index).Item(44) + "5"
                meta5.Rows(index).Item(44) = value
                Dim value2 = meta5.Rows(index).Item(12) + "5"
                meta5.Rows(index).Item(12) = value2
                meta5.Rows(index).Item(14) = l
                meta5.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta5)

            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta6 = metadataCopy.Copy()

            For index = 0 To meta6.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta6.Rows(index).Item(44) + "6"
                meta6.Rows(index).Item(44) = value
                Dim value2 = meta6.Rows(index).Item(12) + "6"
                meta6.Rows(index).Item(12) = value2
                meta6.Rows(index).Item(14) = l
                meta6.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta6)

            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta7 = metadataCopy.Copy()

            For index = 0 To meta7.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta7.Rows(index).Item(44) + "7"
                meta7.Rows(index).Item(44) = value
                Dim value2 = meta7.Rows(index).Item(12) + "7"
                meta7.Rows(index).Item(12) = value2
                meta7.Rows(index).Item(14) = l
                meta7.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta7)

            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta8 = metadataCopy.Copy()

            For index = 0 To meta8.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta8.Rows(index).Item(44) + "8"
                meta8.Rows(index).Item(44) = value
                Dim value2 = meta8.Rows(index).Item(12) + "8"
                meta8.Rows(index).Item(12) = value2
                meta8.Rows(index).Item(14) = l
                meta8.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta8)

            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta9 = metadataCopy.Copy()

            For index = 0 To meta9.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta9.Rows(index).Item(44) + "9"
                meta9.Rows(index).Item(44) = value
                Dim value2 = meta9.Rows(index).Item(12) + "9"
                meta9.Rows(index).Item(12) = value2
                meta9.Rows(index).Item(14) = l
                meta9.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta9)

            l = (Me.MetadataTable.Rows.Count / 2) - 1
            Dim meta10 = metadataCopy.Copy()

            For index = 0 To meta10.Rows.Count - 1

                If (index Mod 2 = 0) Then
                    l = l + 1
                End If

                Dim value As String = meta10.Rows(index).Item(44) + "10"
                meta10.Rows(index).Item(44) = value
                Dim value2 = meta10.Rows(index).Item(12) + "10"
                meta10.Rows(index).Item(12) = value2
                meta10.Rows(index).Item(14) = l
                meta10.Rows(index).Item(15) = l

            Next

            Me.MetadataTable.Merge(meta10)

        End If

    End Sub
    ''' <summary>
    ''' Row counts mirror ConvertDataFromStructureToDataTable: 16 rows for sensors and conditions
    ''' outside natural mode. In natural mode it is ten rows per dictionary entry from memory
    ''' version 25 (for example, 4 curtain slots and 2 tunnel slots give 60), or a fixed 40 before
    ''' that. Values of m_IsNatural other than 0 and 1 leave the counts unchanged.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If m_IsNatural = 0 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 16
        ElseIf m_IsNatural = 1 Then
            If m_intMemoryVersion >= 25 Then
                m_intTableTotalRows = 10 * m_listObjCurtainSet.Count
            Else
                m_intTableTotalRows = 40
            End If
            m_intTableTotalColumns = 2

        End If
    End Sub
    ''' <summary>
    ''' Writes values into column 1 of dg_table. In natural mode, each dictionary entry, taken by
    ''' key from 1 to Count, fills ten consecutive rows, so entry k occupies rows 10(k−1) to
    ''' 10(k−1)+9. Otherwise, rows 0–7 show sensors and rows 8–15 show conditions.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If m_IsNatural = 1 Then
            Dim index As Integer = 0
            ' Relies on the keys being exactly 1 to Count, as CopyData builds them; a missing key
            ' would make Item throw.
            For i As Short = 1 To m_listObjCurtainSet.Count
                If m_listObjCurtainSet.Item(i) IsNot Nothing Then
                    dg_table.Item(index, 1, -1) = TempToViewNew(m_listObjCurtainSet.Item(i)?.AverageTemp, False)
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.CurtainPos
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.TimeToNextStage
                    index += 1
                    dg_table.Item(index, 1, -1) = TempToViewNew(m_listObjCurtainSet.Item(i)?.StepOpenTemp, False)
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.StepOpenPos
                    index += 1
                    dg_table.Item(index, 1, -1) = TempToViewNew(m_listObjCurtainSet.Item(i)?.StepCloseTemp, False)
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.StepClosePos
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.MinPos
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.MaxPos
                    index += 1
                    dg_table.Item(index, 1, -1) = m_listObjCurtainSet.Item(i)?.IsWindInfluensed
                    index += 1
                Else
                    ' Unconnected slots still fill all ten rows, using -9999, so the following
                    ' entries stay at their row offsets.
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                    dg_table.Item(index, 1, -1) = -9999
                    index += 1
                End If
            Next
            Exit Sub
        Else
            ' A wind speed of -1 is shown as dashes; any other value is converted and formatted
            ' with one decimal place.
            dg_table.Item(0, 1, -1) = IIf(m_structHK.Natural_Sensors.WindSpeed = -1, "- - -", String.Format("{0:0.0}", WindSpeedView(m_structHK.Natural_Sensors.WindSpeed)))
            dg_table.Item(1, 1, -1) = HumToView(CType(m_structHK.Natural_Sensors.WindDir, Single))
            dg_table.Item(2, 1, -1) = TempToViewNew(m_structHK.Natural_Sensors.OutTemp, False)
            dg_table.Item(3, 1, -1) = TempToViewNew(m_structHK.Natural_Sensors.AvgTemp, False)
            dg_table.Item(4, 1, -1) = TempToViewNew(m_structHK.Natural_Sensors.TargetTemp, False)
            dg_table.Item(5, 1, -1) = RainToView(CType(m_structHK.Natural_Sensors.IsRain, Single))
            dg_table.Item(6, 1, -1) = HumToView(CType(m_structHK.Natural_Sensors.HumIn, Single))
            dg_table.Item(7, 1, -1) = HumToView(CType(m_structHK.Natural_Sensors.HumOut, Single))

            ' Condition rows are filled only when m_IsNatural is exactly 0; any other value that
            ' is not 1 leaves rows 8–15 untouched.
            If m_IsNatural = 0 Then
                dg_table.Item(8, 1, -1) = CType(m_structHK.Natural_Conditions.From_Day, String) & " - " & CType(m_structHK.Natural_Conditions.To_Day, String)
                ' When both times are zero, the setting is treated as the whole day and shown
                ' through the PP_24_Hours key.
                If m_structHK.Natural_Conditions.From_Time = 0 And m_structHK.Natural_Conditions.To_Time = 0 Then
                    dg_table.Item(9, 1, -1) = "PP_24_Hours"
                Else
                    dg_table.Item(9, 1, -1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String)({Utilities.FromNumToTime(m_structHK.Natural_Conditions.From_Time), " - ", Utilities.FromNumToTime(m_structHK.Natural_Conditions.To_Time)}))
                End If
                ' The converted difference is truncated toward zero, so 2.7 becomes 2 and −2.7
                ' becomes −2.
                dg_table.Item(10, 1, -1) = Fix(CType(TempToView(CType(m_structHK.Natural_Conditions.Low_In_Temp_Target_Diff, Single), False), Single))
                dg_table.Item(11, 1, -1) = Fix(CType(TempToView(CType(m_structHK.Natural_Conditions.High_In_Temp_Target_Diff, Single), False), Single))
                dg_table.Item(12, 1, -1) = Fix(CType(TempToView(CType(m_structHK.Natural_Conditions.Low_Out_Temp_Target_Diff, Single), False), Single))
                dg_table.Item(13, 1, -1) = Fix(CType(TempToView(CType(m_structHK.Natural_Conditions.High_Out_Temp_Target_Diff, Single), False), Single))
                dg_table.Item(14, 1, -1) = WindSpeedView(m_structHK.Natural_Conditions.Min_Wind_Speed_to_Enter)
                dg_table.Item(15, 1, -1) = WindSpeedView(m_structHK.Natural_Conditions.Max_Wind_Speed_to_Exit)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Holds one of each record type; Natural_Curtains is the scratch slot for the entry currently
    ''' being read.
    ''' </summary>
    Protected Structure HK_Pro_Structure
        Public Natural_Conditions As HK_Natural_Conditions
        Public Natural_Sensors As HK_Natural_Sensors
        Public Natural_Curtains As HK_Natural_Curtains

    End Structure

    ''' <summary>
    ''' The field order matches the order in which CopyData reads the fields. Utilities.sizeof of
    ''' this structure plus that of Natural_Sensors gives m_intRecordSize.
    ''' </summary>
    Protected Structure HK_Natural_Conditions
        Public Low_In_Temp_Target_Diff As Single
        Public High_In_Temp_Target_Diff As Single
        Public Low_Out_Temp_Target_Diff As Single
        Public High_Out_Temp_Target_Diff As Single
        Public Min_Wind_Speed_to_Enter As Single
        Public Max_Wind_Speed_to_Exit As Single
        Public From_Day As Short
        Public To_Day As Short
        Public From_Time As Short
        Public To_Time As Short
    End Structure
    ''' <summary>
    ''' One record per connected curtain or tunnel relay. CopyData reads these eleven fields in
    ''' declaration order and clamps CurtainPos to 100.
    ''' </summary>
    Protected Structure HK_Natural_Curtains
        Public FunctionID As UInteger
        Public TimeToNextStage As Integer
        Public AverageTemp As Single
        Public CurtainPos As Single
        Public MaxPos As Single
        Public StepOpenTemp As Single
        Public StepOpenPos As Single
        Public StepCloseTemp As Single
        Public StepClosePos As Single
        Public MinPos As Byte
        Public IsWindInfluensed As Byte
    End Structure

    ''' <summary>
    ''' IsAtNatural and NaturalAsTunnel, the last two fields, decide whether curtain records follow
    ''' in the buffer and whether tunnel records are read after them.
    ''' </summary>
    Protected Structure HK_Natural_Sensors
        Public WindDir As Integer
        Public HumIn As Integer
        Public HumOut As Integer
        Public WindSpeed As Single
        Public OutTemp As Single
        Public AvgTemp As Single
        Public TargetTemp As Single
        Public IsRain As Byte
        Public IsAtNatural As Byte
        Public NaturalAsTunnel As Byte
    End Structure

End Class
