''' <summary>
''' Keeps a 20-row feed scale schedule in step with an editable grid, where each row holds a time, a
''' feed type, eight silo percentages, a hopper auger value and one quantity per connected line
''' hopper valve. ConvertDataFromStructureToDataTable writes the rows into fixed grid columns, and
''' UpdateStruct reads them back in the same order. AddSiloRowsToMDT expands template metadata rows
''' into one column per silo, one hopper auger column and one column per valve. CheckValidation
''' keeps each row's silo percentages at a constant total by moving every change onto the row's
''' first available silo, and GetMinMaxValue bounds silo edits the same way. The valve count is read
''' in InitializeTable, so the column count and every valve loop depend on that call having run
''' first.
''' </summary>
Public Class FeedScaleProgramAdvBreeder
    Inherits cPlatinumProTable
#Region "Local members"
    ''' <summary>
    ''' Holds the schedule rows, keyed by row index 0 to 19. Every method indexes it directly by
    ''' row, so each of those keys must be present.
    ''' </summary>
    Private m_ListFeedScaleProgramAdvBreeder As Dictionary(Of Short, FeedScaleProgramAdvBreeder_Struct)
    ''' <summary>
    ''' Describes the silos and valves that exist: their numbers, feed or bird types and the valve
    ''' list. AddSiloRowsToMDT builds columns from it, and CheckValidation uses its valve count.
    ''' </summary>
    Private m_feedScaleProgramStructObj As FeedScaleProgramAdvBreeder_Struct
    Private m_Silo_Struct As Silo_Struct
    Private m_HopperAugerlValve As HopperAugerlValve

    Private Const Persent As Short = 100
    ''' <summary>
    ''' Sets the number of grid rows in SetRowsAndColsNum. GetReadOnlyIndex also scans rows 0 to 19
    ''' with a fixed bound.
    ''' </summary>
    Private Const NumberOfLines As Integer = 20
    ''' <summary>
    ''' Bounds the metadata silo loop. The grid and validation loops use a fixed 0 To 7, so the two
    ''' need to stay equal.
    ''' </summary>
    Private Const NumOfSilos As Integer = 8
    ''' <summary>
    ''' Used as the VisibleIndex of the first silo column, which matches grid column 3 after row
    ''' number, time and type.
    ''' </summary>
    Private Const indexFirstSiloField As Integer = 3 'field number in metadata like FeedScaleProgramAdvBreederSilo_1
    Private Const indexTypeField As Integer = 2 'field number in metadata like FeedScaleProgramAdvBreeder_Type

    ''' <summary>
    ''' Display codes returned by GetStringFromFeedType for each feed type value.
    ''' </summary>
    Private Const LangKey_FeedNoActive As String = "---"
    Private Const F As String = "1" 'Feed
    Private Const M As String = "2" 'Medication
    Private Const Both_FM As String = "1&2"

    ''' <summary>
    ''' Number of line hopper valves, which also sets the number of quantity columns from grid
    ''' column 12 on. It stays 0 until InitializeTable runs.
    ''' </summary>
    Private m_intTotalLineHopperValve As Byte
#End Region
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 295
        m_boolReadTableSizeFromController = True
    End Sub
#Region "InitializeTable"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Counts the devices in the "LineHopperValve" group on analog IO.
        m_intTotalLineHopperValve = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LineHopperValve", DalnoMex.TypeOfIO.analog_io)
    End Sub
#End Region

#Region "SetRowsAndColsNum"
    Public Overrides Sub SetRowsAndColsNum()
        ' For example, with NumberOfSilos at 8 and two valves, 8 + 2 + 4 = 14 columns: row number,
        ' time, type, eight silos, hopper auger and two valve quantities.
        m_intTableTotalColumns = NumberOfSilos + m_intTotalLineHopperValve + 4 '20150701 - Time + Priority + Type + 10x(Silo + Prec) + auger + 2x(valve+qty) = 4 +1+1+10(10+ +1v+1qty)
        'This is now TotalColumns and not ColumnsNum , it should be AdjustedColumnsNum.Columns that is needed to show.
        m_intTableTotalRows = NumberOfLines
    End Sub
#End Region

#Region "ConvertDataFromStructureToDataTable"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        'counter for total fields
        Dim fields_counter As Integer = 0

        ' Columns per row: 0 is the 1-based row number, 1 is time, 2 is type, 3 to 10 are silo
        ' percentages, 11 is the hopper auger, and 12 onward are valve quantities.
        For row As Integer = 0 To m_intTableTotalRows - 1
            fields_counter = 0
            dg_table.AddData(row + 1, row, fields_counter)
            fields_counter += 1
            ' Time is stored as a number and shown as time text.
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_ListFeedScaleProgramAdvBreeder(row).time), row, fields_counter)
            fields_counter += 1
            dg_table.AddData(CByte(m_ListFeedScaleProgramAdvBreeder(row).type), row, fields_counter)
            fields_counter += 1

            For siloCounter As Integer = 0 To 7 '8 Silo [1-32] 
                dg_table.AddData(m_ListFeedScaleProgramAdvBreeder(row).siloList(siloCounter).Precent, row, fields_counter)
                fields_counter += 1
            Next

            dg_table.AddData(m_ListFeedScaleProgramAdvBreeder(row).hopperAuger, row, fields_counter)
            fields_counter += 1

            For i As Integer = 0 To m_intTotalLineHopperValve - 1
                ' Valve quantities are stored in transmit units and converted for display.
                ' UpdateStruct converts them back with WeightToTransmit.
                dg_table.AddData(WeightToView(m_ListFeedScaleProgramAdvBreeder(row).hopperAugerValveList(i).Hopper_Qty, False), row, fields_counter)
                fields_counter += 1
            Next

        Next

        UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "UpdateStruct"
    ''' <summary>
    ''' Reads the grid back using the same column order that ConvertDataFromStructureToDataTable
    ''' writes, so any layout change must be made in both methods.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        DebugPrint("FeedScaleProgramAdvBreeder - UpdateStruct", "Teste")
        Dim field_counter As Integer = 0

        For row As Integer = 0 To m_intTableTotalRows - 1 'Silo
            ' Starts at 1 because column 0 only shows the row number and has no field in the
            ' structure.
            field_counter = 1 'not update row num
            m_ListFeedScaleProgramAdvBreeder(row).time = DalnoMex.Utilities.FromTimeToNum(dg_table.Item(row, field_counter))
            field_counter += 1

            m_ListFeedScaleProgramAdvBreeder(row).type = CByte(dg_table.Item(row, field_counter))
            field_counter += 1
            For siloCounter As Integer = 0 To 7 '8 Silos
                m_ListFeedScaleProgramAdvBreeder(row).siloList(siloCounter).Precent = dg_table.Item(row, field_counter)
                field_counter += 1
            Next

            m_ListFeedScaleProgramAdvBreeder(row).hopperAuger = dg_table.Item(row, field_counter)
            field_counter += 1
            For i As Integer = 0 To m_intTotalLineHopperValve - 1
                ' The cell is first converted to Single and then to transmit units before it is
                ' stored.
                m_ListFeedScaleProgramAdvBreeder(row).hopperAugerValveList(i).Hopper_Qty = WeightToTransmit(CSng(dg_table.Item(row, field_counter)))
                field_counter += 1
            Next

        Next
    End Sub
#End Region

#Region "PrepareMDT"
    ''' <summary>
    ''' Ignores both the language and isWeb, and returns whether the metadata expansion succeeded.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return AddSiloRowsToMDT()
    End Function

    ''' <summary>
    ''' Replaces three template rows in MetadataTable with generated rows: one per silo, one hopper
    ''' auger row and one per valve. All generated rows are inserted right after the silo template's
    ''' position, in order, using the running j offset. FromCol and ToCol are numbered onward from
    ''' the template's FromCol through DalnoMex.Utilities.increase. Returns False as soon as a silo
    ''' or valve row throws, which leaves the table partly expanded.
    ''' </summary>
    Private Function AddSiloRowsToMDT() As Boolean
        ' The template must exist; it is found by a substring match on FieldName.
        Dim siloTemplate As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "FeedScaleProgramAdvBreederSilo_Template")).FirstOrDefault
        Dim fucnum As Integer = siloTemplate.Item("FromCol")
        Dim indexOfSilo As Integer = MetadataTable.Rows.IndexOf(siloTemplate)
        Dim indexOfField As Integer = indexFirstSiloField 'FeedScaleProgramAdvBreederSilo_1

        ' Takes the text before the first underscore, so "FeedScaleProgramAdvBreederSilo_Template"
        ' gives "FeedScaleProgramAdvBreederSilo", and silo number 5 then becomes
        ' "FeedScaleProgramAdvBreederSilo_5".
        Dim fieldName As String = siloTemplate.Item("FieldName").ToString.Split("_")(0)
        Dim readOnlyCD As String = siloTemplate.Item("ReadOnlyCondition").ToString

        Dim siloRow As DataRow
        Dim j As Integer = 0
        Dim prev As Integer = GetReadOnlyIndex(DalnoMex.FeedType.FEED)
        Dim prevM As Integer = GetReadOnlyIndex(DalnoMex.FeedType.MEDICATION)

        For row As Integer = 0 To NumOfSilos - 1 'Silo index

            Try
                Dim siloNum As Short = m_feedScaleProgramStructObj.siloList(row).num
                Dim siloType As String = m_feedScaleProgramStructObj.siloList(row).feed_type.ToString
                ' For example, silo 5 of type FEED gives "LangKey_ParametersOnly_2||5||$FEED".
                Dim strHeader As String = String.Format("LangKey_ParametersOnly_2{0}{1}{2}${3}", "||", siloNum, "||", siloType)

                Dim n_fuc_num As Short = DalnoMex.Utilities.increase(fucnum)

                siloRow = MetadataTable.NewRow
                ' Copies all template values, so each new row starts identical to the template
                ' before its own fields are set.
                siloRow.ItemArray = siloTemplate.ItemArray.Clone

                siloRow.Item("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", siloNum)

                ' Silos the controller decides for are always read-only.
                If m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.Auto_Controller_Decision Then
                    siloRow.Item("IsReadOnly") = "TRUE"
                End If


                siloRow.Item("HeaderText") = strHeader
                siloRow.Item("MobileHeaderText") = strHeader
                siloRow.Item("FromCol") = n_fuc_num
                siloRow.Item("ToCol") = n_fuc_num
                siloRow.Item("VisibleIndex") = indexOfField

                ' Auto, no-feed and feed-and-medication silos keep the template condition.
                ' Medication silos append a clause on type value 1, and feed silos append one on
                ' type value 2.
                If (m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.Auto_Controller_Decision) Or (m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.NoFeed Or (m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.Feed_Medication)) Then
                    siloRow.Item("ReadOnlyCondition") = readOnlyCD

                ElseIf m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.MEDICATION Then
                    siloRow.Item("ReadOnlyCondition") = String.Concat(readOnlyCD, "#FeedScaleProgramAdvBreeder_Type:==:1")

                ElseIf m_feedScaleProgramStructObj.siloList(row).feed_type = DalnoMex.FeedType.FEED Then
                    siloRow.Item("ReadOnlyCondition") = String.Concat(readOnlyCD, "#FeedScaleProgramAdvBreeder_Type:==:2")

                End If

                indexOfField += 1
                ' The offset j grows with every insert, so the rows stay in silo order after the
                ' template.
                MetadataTable.Rows.InsertAt(siloRow, indexOfSilo + 1 + (DalnoMex.Utilities.increase(j)))
            Catch ex As Exception
                DalnoMex.Utilities.WriteErrorToFile("cPlatinumProTable", "AddSiloRowsToMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next
        ' The template is removed only after its copies are in place, so it does not appear as a
        ' column itself.
        MetadataTable.Rows.Remove(siloTemplate)

        '/// hopper auger
        Dim hopperAuger As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "FeedScaleProgramAdvBreeder_HopperAuger")).FirstOrDefault
        Dim hopperAugerFieldName As String = hopperAuger.Item("FieldName").ToString.Split("_")(0)
        siloRow = MetadataTable.NewRow
        siloRow.ItemArray = hopperAuger.ItemArray.Clone
        siloRow.Item("FromCol") = DalnoMex.Utilities.increase(fucnum)
        siloRow.Item("ToCol") = DalnoMex.Utilities.increase(fucnum)
        siloRow.Item("VisibleIndex") = indexOfField
        indexOfField += 1

        MetadataTable.Rows.InsertAt(siloRow, indexOfSilo + 1 + (DalnoMex.Utilities.increase(j)))
        MetadataTable.Rows.Remove(hopperAuger)
        '/end ///hopper auger

        '/// LineHopper Valves
        Dim templateValves As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "FeedScaleProgramAdvBreederLineHopperValves_Template")).FirstOrDefault
        fieldName = templateValves.Item("FieldName").ToString.Split("_")(0)
        readOnlyCD = templateValves.Item("ReadOnlyCondition").ToString
        ' One column per valve, in dictionary order.
        For Each vHopperAuger As KeyValuePair(Of Int32, HopperAugerlValve) In m_feedScaleProgramStructObj.hopperAugerValveList
            Try
                ' For example, NumView 2 with type Light gives "2_Light", so the field name
                ' becomes "FeedScaleProgramAdvBreederLineHopperValves_2_Light".
                Dim strFieldID As String = String.Format("{0}_{1}", vHopperAuger.Value.Hopper_NumView, vHopperAuger.Value.Hopper_Type.ToString)
                Dim strHopperType = vHopperAuger.Value.Hopper_Type.ToString
                Dim strHeader As String = String.Format("LangKey_ParametersOnly_2{0}{1}{2}${3}", "||", vHopperAuger.Value.Hopper_NumView, "||", strHopperType)

                siloRow = MetadataTable.NewRow
                siloRow.ItemArray = templateValves.ItemArray.Clone

                siloRow.Item("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", strFieldID)
                siloRow.Item("HeaderText") = strHeader
                siloRow.Item("MobileHeaderText") = strHeader
                siloRow.Item("FromCol") = DalnoMex.Utilities.increase(fucnum)
                siloRow.Item("ToCol") = DalnoMex.Utilities.increase(fucnum)
                siloRow.Item("VisibleIndex") = indexOfField

                ' Light valves get a clause on type 1 and Heavy valves on type 2. Any other bird
                ' type keeps the cloned template condition.
                If (vHopperAuger.Value.Hopper_Type = DalnoMex.BirdType.Light) Then
                    siloRow.Item("ReadOnlyCondition") = String.Concat(readOnlyCD, "#FeedScaleProgramAdvBreeder_Type:==:1")
                End If

                If (vHopperAuger.Value.Hopper_Type = DalnoMex.BirdType.Heavy) Then
                    siloRow.Item("ReadOnlyCondition") = String.Concat(readOnlyCD, "#FeedScaleProgramAdvBreeder_Type:==:2")
                End If

                indexOfField += 1
                MetadataTable.Rows.InsertAt(siloRow, indexOfSilo + 1 + (DalnoMex.Utilities.increase(j)))

            Catch ex As Exception
                DalnoMex.Utilities.WriteErrorToFile("cPlatinumProTable", "AddSiloRowsToMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next

        MetadataTable.Rows.Remove(templateValves)
        '///End Linehoppervalves

        Return True
    End Function

    ''' <summary>
    ''' Scans rows 0 to 19, then silos 0 to 7, and returns the silo index of the first flagged silo
    ''' in a row whose type matches. Returns -1 if there is none.
    ''' </summary>
    Private Function GetReadOnlyIndex(type As DalnoMex.FeedType) As Integer
        For row As Integer = 0 To 19
            For i As Integer = 0 To 7
                If m_ListFeedScaleProgramAdvBreeder(row).siloList(i).firstAvailable Then
                    If m_ListFeedScaleProgramAdvBreeder(row).type = type OrElse m_ListFeedScaleProgramAdvBreeder(row).type = type Then
                        Return i
                    End If
                End If
            Next
        Next
        Return -1
    End Function
#End Region

#Region "GetMinMaxValue"
    ''' <summary>
    ''' Only silo columns 3 to 10 get a bound; every other column returns 0 and 0 with an empty
    ''' message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' This shared result object is reset on every call.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Dim activeIndex As Integer = 0
        Dim qty As Integer = 0
        Dim dif As Integer = 0

        Select Case col_num

            Case 3 To 10 'Silos

                For i As Integer = 0 To 7 'Silo index
                    ' The first available silo is the row's reserve. If none is flagged,
                    ' activeIndex stays 0 and column 3 acts as the reserve.
                    If m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable Then
                        activeIndex = i
                        Exit For
                    End If
                Next
                qty = dt_table.Rows(row_num).Item(activeIndex + 3)
                If (activeIndex + 3) = col_num Then
                    ' The reserve's maximum is its own value. Any other silo can reach its current
                    ' value plus the reserve: with the reserve at 60 and the edited silo at 40,
                    ' the maximum is 100.
                    m_objNumricMinMaxValue.MaxValue = qty
                Else
                    dif = dt_table.Rows(row_num).Item(col_num)
                    m_objNumricMinMaxValue.MaxValue = qty + dif
                End If
        End Select

        Return m_objNumricMinMaxValue
    End Function

#End Region

#Region "CheckValidation"
    ''' <summary>
    ''' Works on a copy of the table as it was before the change, applies the edit and any side
    ''' effects to that copy, mirrors the edited cell into help_array, and returns the copy.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim activeIndex As Integer = 0
        Dim newDiff As Integer = 0
        Dim oldQty As Integer = 0
        Dim lastActiveQty As Integer = 0
        Dim FirstPriorityAvailable As Boolean = False ' Update if current row have silo with priority 1(Feed) and where is auto
        Dim TempSiloFeedType As DalnoMex.FeedType
        Dim siloColIndex As Integer = 12

        Select Case col_num
            Case 2 'type of feed
                ' Choosing no feed also resets the time cell to zero.
                If value = DalnoMex.FeedType.NoFeed Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = DalnoMex.Utilities.FromNumToTime(0)
                End If

                'Set Hopper Auger Qty To 0 (only if type from NoValue[4] To Else)
                For i As Integer = 0 To m_feedScaleProgramStructObj.hopperAugerValveList.Count - 1
                    ' Any type change clears every valve quantity column from column 12 on.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + siloColIndex) = 0
                Next


                For i As Integer = 0 To 7
                    ' All flags are cleared first, so at most one silo per row ends up flagged.
                    m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable = False

                    'Loop for all silos in current row, if the feed type is Feed or Medication and we stil dont know the first Available silo update it.
                    TempSiloFeedType = m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).feed_type

                    ' For no feed or auto, every silo percentage is set to 0 and no silo is
                    ' flagged.
                    If value = DalnoMex.FeedType.NoFeed OrElse value = DalnoMex.FeedType.Auto_Controller_Decision Then
                        'set silo qty to 0
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 3) = 0
                    Else
                        ' the time + hopper Auger is NOT 0 (no feed\auto)
                        If FirstPriorityAvailable = False Then
                            '//Update the first silo(with lowest column) for the current row
                            If value = DalnoMex.FeedType.Feed_Medication Then
                                ' A feed-and-medication row accepts a silo of any of the three
                                ' active types. The FEED and MEDICATION branches below accept only
                                ' their own type or feed-and-medication. Only the first match in
                                ' column order is flagged.
                                If TempSiloFeedType = DalnoMex.FeedType.Feed_Medication OrElse TempSiloFeedType = DalnoMex.FeedType.FEED OrElse TempSiloFeedType = DalnoMex.FeedType.MEDICATION Then 'feed\auto\medication 
                                    FirstPriorityAvailable = True
                                    m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable = True
                                End If
                            End If

                            If value = DalnoMex.FeedType.FEED Then
                                If TempSiloFeedType = DalnoMex.FeedType.Feed_Medication OrElse TempSiloFeedType = DalnoMex.FeedType.FEED Then 'feed\auto\medication 
                                    FirstPriorityAvailable = True
                                    m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable = True
                                End If
                            End If

                            If value = DalnoMex.FeedType.MEDICATION Then
                                If TempSiloFeedType = DalnoMex.FeedType.Feed_Medication OrElse TempSiloFeedType = DalnoMex.FeedType.MEDICATION Then 'feed\auto\medication 
                                    FirstPriorityAvailable = True
                                    m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable = True
                                End If
                            End If
                        End If

                        'Set QTY to 100 for silos(row) if it is the first available silo, if the current silo not first silo available set qty to 0
                        If m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable Then
                            ' The flagged silo gets 100 and the rest get 0. For example, in a FEED
                            ' row with silos typed MEDICATION then FEED, column 4 gets 100.
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 3) = 100
                        Else
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 3) = 0
                        End If
                    End If
                Next

                If value = DalnoMex.FeedType.NoFeed Then
                    ' Column 11 receives the type value, or "0" for no feed.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(11) = "0"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = "0"
                    help_array(row_num, col_num) = "0"
                Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(11) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    help_array(row_num, col_num) = value
                End If

            Case 3 To 10 'Silos

                For i As Integer = 0 To 7 'Silo index
                    If m_ListFeedScaleProgramAdvBreeder(row_num).siloList(i).firstAvailable Then
                        activeIndex = i
                        Exit For
                    End If
                Next
                ' Reads the reserve's value and the edited silo's old value from the copy.
                lastActiveQty = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(activeIndex + 3)
                oldQty = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                ' An edit to the reserve itself is discarded and its old value restored.
                If (activeIndex + 3) = col_num Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = oldQty
                    help_array(row_num, col_num) = oldQty

                    Return m_objCheckValidationResult
                End If

                ' If the reserve is empty and a silo is being raised, the first silo with a
                ' positive value takes over as reserve.
                If (lastActiveQty = 0) And (m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) < value) Then
                    For i As Integer = 0 To 7 'Silo index
                        lastActiveQty = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 3)
                        If lastActiveQty > 0 Then
                            activeIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' The difference moves to or from the reserve, so the total stays the same. For
                ' example, with the reserve at 100 and column 5 raised from 0 to 30, the reserve
                ' drops to 70.
                If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) > value Then
                    newDiff = oldQty - value
                    'update last activate
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(activeIndex + 3) = lastActiveQty + newDiff
                Else
                    newDiff = value - oldQty
                    'update last activate
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(activeIndex + 3) = lastActiveQty - newDiff
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value

            Case Else
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
        End Select

        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Maps a feed type value to a display code: "1" for feed, "2" for medication, "1&amp;2" for
    ''' both, and "---" otherwise.
    ''' </summary>
    Private Function GetStringFromFeedType(value As String) As String
        Select Case value
            Case DalnoMex.FeedType.NoFeed, DalnoMex.FeedType.Auto_Controller_Decision
                Return LangKey_FeedNoActive
            Case DalnoMex.FeedType.MEDICATION
                Return M
            Case DalnoMex.FeedType.FEED
                Return F
            Case DalnoMex.FeedType.Feed_Medication
                Return Both_FM
            Case Else
                Return LangKey_FeedNoActive '// for safe
        End Select

    End Function
#End Region

    '20151014 - Breeding - Feed Scale Program ADV
    Private Class HopperAugerlValve
        ''' <summary>
        ''' Stored in transmit units, set through WeightToTransmit.
        ''' </summary>
        Public Hopper_Qty As Single
        Public Hopper_Id As Int32
        ''' <summary>
        ''' NumView and Type build this valve's metadata field name and header.
        ''' </summary>
        Public Hopper_NumView As Int16
        Public Hopper_Type As DalnoMex.BirdType
    End Class

    Private Class FeedScaleProgramAdvBreeder_Struct
        Public time As Short
        Public type As DalnoMex.FeedType
        ''' <summary>
        ''' Keyed by silo position 0 to 7.
        ''' </summary>
        Public siloList As Dictionary(Of Int32, Silo_Struct)

        Public hopperAuger As Byte
        ''' <summary>
        ''' The grid loops index this from 0 to the valve count minus 1, so its keys need to run
        ''' consecutively from 0.
        ''' </summary>
        Public hopperAugerValveList As Dictionary(Of Int32, HopperAugerlValve)
    End Class

    Private Class Silo_Struct

        Public num As Int16 'FeedScale=1,Hopper=21..
        Public feed_type As DalnoMex.FeedType
        ''' <summary>
        ''' Percentage from 0 to 100, kept at a constant row total by CheckValidation.
        ''' </summary>
        Public Precent As Byte
        ''' <summary>
        ''' Marks the row's reserve silo. It is set only when CheckValidation handles a type change,
        ''' and it is read by GetMinMaxValue, CheckValidation and GetReadOnlyIndex.
        ''' </summary>
        Public firstAvailable As Boolean = False

    End Class


End Class
