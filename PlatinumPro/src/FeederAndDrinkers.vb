''' <summary>
''' Edits a ten-row, per-day schedule of feeder position and feeder and drinker line lifts, showing
''' only the columns whose relay groups are connected. SetRowsAndColsNum must run first, because it
''' resets and sets the feeder_position, feeder_line and drinker_line flags and the column count.
''' PrepareMDT, UpdateDataGridVer and UpdateStructVer all read those flags to decide which metadata
''' rows and grid columns exist. Records travel from the controller buffer into feeder_drinkers
''' through CopyData, then to the grid through ConvertDataFromStructureToDataTable, and back through
''' UpdateStruct. The two lift values are held in tenths in the records and shown divided by ten in
''' the grid.
''' </summary>
Public Class FeederAndDrinkers
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Sets the number of day records and grid rows. UpdateStructVer also multiplies the lift
    ''' values by this constant, so it is the factor that undoes the division by 10 in
    ''' UpdateDataGridVer, and changing it changes that scaling too.
    ''' </summary>
    Private Const ARRAY_SIZE As Integer = 10
    ''' <summary>
    ''' Holds one record per row, at indexes 0 to ARRAY_SIZE - 1, and CopyDataVer serializes every
    ''' one of them regardless of which columns are shown.
    ''' </summary>
    Private feeder_drinkers(ARRAY_SIZE - 1) As FeederAndDrinkers_Struct

    ''' <summary>
    ''' Each flag is True only when its column's relays were found connected by the last
    ''' SetRowsAndColsNum call, and each one adds a column after the day column.
    ''' </summary>
    Protected feeder_position As Boolean
    Protected feeder_line As Boolean
    Protected drinker_line As Boolean
    ''' <summary>
    ''' SetRowsAndColsNum sets this True when no relay column is available, and the table then
    ''' reports a single column.
    ''' </summary>
    Protected do_not_open As Boolean


    ''' <summary>
    ''' The flags start False, so until SetRowsAndColsNum runs every optional column counts as
    ''' absent.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 137
        _ShowColumnsHeader = True
        feeder_position = False
        feeder_line = False
        drinker_line = False
    End Sub

    ''' <summary>
    ''' Returns an empty string when the window open/close pair, FeedLineUp or DrinkLineUp has a
    ''' connected relay; otherwise it returns the message key. Only the Up groups are checked here,
    ''' which matches the memory version 24 rules in SetRowsAndColsNum.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If ((m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen", DalnoMex.TypeOfIO.iduDo) And _
            m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose", DalnoMex.TypeOfIO.iduDo)) OrElse _
            (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", DalnoMex.TypeOfIO.iduDo)) OrElse _
            (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp", DalnoMex.TypeOfIO.iduDo))) Then
            Return String.Empty
        Else
            Return "Feeder_Drinker_Relay_Define_Msg"
        End If
    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Dim ret_val As Boolean

        Dim i As Integer = 0


        Try
            ' The list is cleared first so that repeated calls do not pile up criteria from a
            ' previous unit setting.
            m_listObjMTDPropertiesUpdate.Clear()

            ' Each criterion sets FromLangKey or ToLangKey to the centimeter or inch label on the
            ' metadata row whose BoundTo column names the feeder or drinker lift field.
            If LengthUnit = DalnoMex.LengthUnits.Centimeter Then
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.FromLangKey, "LangKey_FeederLineLiftCm", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_FeederLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.FromLangKey, "LangKey_DrinkerLineLiftCm", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_DrinkLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ToLangKey, "LangKey_FeederLineLiftCm", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_FeederLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ToLangKey, "LangKey_DrinkerLineLiftCm", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_DrinkLineLift" & "'"))
            Else
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.FromLangKey, "LangKey_FeederLineLiftInch", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_FeederLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.FromLangKey, "LangKey_DrinkerLineLiftInch", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_DrinkLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ToLangKey, "LangKey_FeederLineLiftInch", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_FeederLineLift" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ToLangKey, "LangKey_DrinkerLineLiftInch", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.BoundTo).ColumnName & "='" & "FeedDrink_DrinkLineLift" & "'"))
            End If

            ' Applies the queued label criteria before the rows for absent columns are removed
            ' below.
            MyBase.UpdateMetadataTableProperty()

            Dim metadataRow As DataRow

            'check if feeder position is enabled
            metadataRow = Me.MetadataTable.Select(String.Format("FieldName = '{0}'", "FeedDrink_WinPos")).FirstOrDefault()
            ' The variable i counts the metadata rows removed so far, and each kept row's
            ' FromCol/ToCol is shifted left by it. The rows are visited in grid column order
            ' (position, feed line, drinker line), so that order must stay the same. If a flag is
            ' set but its row is missing, metadataRow is Nothing and the resulting exception goes
            ' to the Catch.
            If feeder_position Then
                metadataRow.Item("FromCol") = metadataRow.Item("FromCol") - i
                metadataRow.Item("ToCol") = metadataRow.Item("ToCol") - i
            Else
                If metadataRow IsNot Nothing Then
                    Me.MetadataTable.Rows.Remove(metadataRow)
                    i += 1
                End If
            End If

            'check if Feeder line is enabled
            metadataRow = Me.MetadataTable.Select(String.Format("FieldName = '{0}'", "FeedDrink_FeederLineLift")).FirstOrDefault()
            ' Example: with feeder_position False, the WinPos row was removed and i is 1, so a
            ' FeederLineLift row at columns 2..2 moves to 1..1, which is the index where
            ' UpdateDataGridVer writes the feed line.
            If feeder_line Then
                metadataRow.Item("FromCol") = metadataRow.Item("FromCol") - i
                metadataRow.Item("ToCol") = metadataRow.Item("ToCol") - i
            Else
                If metadataRow IsNot Nothing Then
                    Me.MetadataTable.Rows.Remove(metadataRow)
                    i += 1
                End If
            End If


            metadataRow = Me.MetadataTable.Select(String.Format("FieldName = '{0}'", "FeedDrink_DrinkLineLift")).FirstOrDefault()
            ' A drinker row is shifted by 0, 1 or 2, depending on how many earlier rows were
            ' removed.
            If drinker_line Then
                metadataRow.Item("FromCol") = metadataRow.Item("FromCol") - i
                metadataRow.Item("ToCol") = metadataRow.Item("ToCol") - i
            Else
                If metadataRow IsNot Nothing Then
                    Me.MetadataTable.Rows.Remove(metadataRow)
                    i += 1
                End If
            End If


            ret_val = True

        Catch ex As Exception
            ' Any failure, including a missing row for an enabled column, is logged and reported
            ' as False. Changes already made to the metadata are not undone.
            Call DalnoMex.Utilities.WriteErrorToFile("FeedersAndDrinkers", "PrepareMDT", 0, 0, ex.Message)
            ret_val = False
        End Try

        Return ret_val

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Call CopyDataVer(data_direction)
    End Sub

    ''' <summary>
    ''' Converts the ten records field by field, in the order day, feeder, dummy, drinker,
    ''' feed_line. The same sequence is used for both directions, so it fixes the buffer layout, and
    ''' reordering it would misalign every following field.
    ''' </summary>
    Private Sub CopyDataVer(ByVal data_direction As DalnoMex.DataDirection)
        Dim i, ver As Integer

        ver = 1
        For i = 0 To ARRAY_SIZE - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).day, data_direction, ver)
            DalnoMex.Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feeder, data_direction, ver)
            DalnoMex.Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).dummy, data_direction, ver)
            DalnoMex.Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).drinker, data_direction, ver)
            DalnoMex.Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feed_line, data_direction, ver)
        Next
    End Sub

    ''' <summary>
    ''' Rows are always ARRAY_SIZE. Columns count one per connected relay set, plus one for the day
    ''' column.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Dim enable As Boolean


        m_intTableTotalRows = ARRAY_SIZE
        m_intTableTotalColumns = 0
        ' Clearing the flags first means a relay group that has disconnected since the last call
        ' drops its column.
        feeder_position = False
        feeder_line = False
        drinker_line = False

        'PlatinumPro software creates for feeder    FeederWindowOpen(Do) & FeederWindowClose(Do) relay for feeder_position symbol and FeedLineUp(Do) & FeedLineDown(Do) for feeder_line symbol 
        'CipherLab creates for feeder    FeederWindowOpen(Do) & FeederWindowClose(Do) relay for feeder_position symbol and FeedLineUp(Do)  for feeder_line symbol 
        If m_intMemoryVersion >= 24 Then
            ' The window column needs both the open and close groups in either branch, and for
            ' version 24 and above each line column needs only its Up group.
            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen", DalnoMex.TypeOfIO.iduDo)
            enable = enable And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose", DalnoMex.TypeOfIO.iduDo)
            If enable Then
                ' The flags are cleared at the start of each recount and set True here only when
                ' the column's relays are connected.
                m_intTableTotalColumns += 1
                feeder_position = True
            End If

            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", DalnoMex.TypeOfIO.iduDo)
            If enable Then
                m_intTableTotalColumns += 1
                feeder_line = True
            End If

            ' The drinker result is left in enable and is counted by the shared check after the If
            ' block.
            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp", DalnoMex.TypeOfIO.iduDo)
        Else

            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen", DalnoMex.TypeOfIO.iduDo)
            enable = enable And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose", DalnoMex.TypeOfIO.iduDo)
            If enable Then
                m_intTableTotalColumns += 1
                feeder_position = True
            End If

            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", DalnoMex.TypeOfIO.iduDo)
            enable = enable And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown", DalnoMex.TypeOfIO.iduDo)
            If enable Then
                m_intTableTotalColumns += 1
                feeder_line = True
            End If

            enable = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp", DalnoMex.TypeOfIO.iduDo)
            enable = enable And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineDown", DalnoMex.TypeOfIO.iduDo)
        End If

        ' In the older branch, enable holds the Up-and-Down result for the drinker line.
        If enable Then
            m_intTableTotalColumns += 1
            drinker_line = True
        End If

        'Add Dummy column
        If m_intTableTotalColumns > 0 Then
            ' The extra column is column 0, which holds the day. Example: window pair and
            ' FeedLineUp connected, no drinker relays: 2 + 1 = 3 columns (day, feeder, feed line).
            m_intTableTotalColumns += 1
            do_not_open = False
        Else
            m_intTableTotalColumns = 1 'Do not open this table
            ' With no relay columns, the count is set to 1 instead of 0.
            do_not_open = True
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Call UpdateDataGridVer(dg_table)
    End Sub

    ''' <summary>
    ''' Packs the enabled columns left to right after the day, so a column's grid index depends on
    ''' which earlier flags are set.
    ''' </summary>
    Private Sub UpdateDataGridVer(ByRef dg_table As DalnoMex.datagridTable)

        Dim prg_index, index As Integer

        For prg_index = 0 To ARRAY_SIZE - 1
            ' The index restarts at 1 for each row because column 0 always holds the day.
            index = 1
            dg_table(prg_index, 0, DalnoMex.datagridTable.enDataTableType.dtDetails) = feeder_drinkers(prg_index).day
            If feeder_position Then
                dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails) = feeder_drinkers(prg_index).feeder
                index = index + 1
            End If

            If feeder_line Then
                ' Lifts are stored in tenths, so a feed_line of 125 is shown as 12.5.
                dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails) = (feeder_drinkers(prg_index).feed_line / 10)
                index = index + 1
            End If

            If drinker_line Then
                dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails) = (feeder_drinkers(prg_index).drinker / 10)
                index = index + 1
            End If
        Next

        ' Runs once, after all rows are filled.
        Call UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Call UpdateStructVer(dg_table)
    End Sub

    ''' <summary>
    ''' Mirrors UpdateDataGridVer's column packing. Fields whose flags are off are not touched, so
    ''' their stored values stay as last read and are sent back unchanged.
    ''' </summary>
    Private Sub UpdateStructVer(ByVal dg_table As DalnoMex.datagridTable)

        Dim prg_index, index As Integer
        For prg_index = 0 To m_intTableTotalRows - 1
            feeder_drinkers(prg_index).day = CShort(dg_table(prg_index, 0, DalnoMex.datagridTable.enDataTableType.dtDetails))
            index = 1
            If feeder_position Then
                feeder_drinkers(prg_index).feeder = CByte(dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails))
                index = index + 1
            End If
            If feeder_line Then
                ' Multiplying by ARRAY_SIZE (10) restores tenths, so 12.5 becomes 125. CShort
                ' rounds any remaining fraction and throws if the result falls outside the Short
                ' range.
                feeder_drinkers(prg_index).feed_line = CShort(dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails) * ARRAY_SIZE)
                index = index + 1
            End If
            If drinker_line Then
                feeder_drinkers(prg_index).drinker = CShort(dg_table(prg_index, index, DalnoMex.datagridTable.enDataTableType.dtDetails) * ARRAY_SIZE)
                index = index + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every value is returned with NoError. The value is written into help_array, when one exists,
    ''' and into a copy of the previous table data.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult

        ' Copying keeps the caller's TableDataBeforeChange unmodified.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.NoError 'Default
        m_objCheckValidationResult.ErrorMsg = "" 'Default


        If help_array Is Nothing = False Then
            help_array(row_num, col_num) = value
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        ' The same member object is reused and returned on every call, so its fields are
        ' overwritten each time.
        Return m_objCheckValidationResult
    End Function
End Class
