' Shows a one-row, six-column bird inventory grid (placed, mortality update and total, culled
' update and total, current count) and transmits edits to the controller. The table reads nothing
' itself. InitializeTable must run first to get the shared related objects, which it picks by
' controller version. ConvertDataFromStructureToDataTable then fills the grid from those objects.
' While cells are edited, CheckValidation keeps the count and totals consistent. UpdateStruct
' writes placed and the daily totals back into the objects, and TransmitData sends the mortality
' object and then the initial poultry object. For AC type 2, PrepareMDT swaps bird texts in the
' metadata for animal texts.
Imports DalnoMex
Imports SolnoLio


Public Class BirdsInventory
    Inherits cAC2000Table

#Region "Constants"

    ''' <summary>
    ''' Grid column indices used by CheckValidation, matching the six columns set in
    ''' SetRowsAndColsNum. ConvertDataFromStructureToDataTable and UpdateStruct find their columns
    ''' through the metadata FromCol instead, so both layouts must agree. These are Byte fields, not
    ''' constants, but they still work as Select Case labels because VB accepts any expression in a
    ''' Case.
    ''' </summary>
    Private COLMN_BIRDS_PLACED As Byte = 0
    Private COLMN_MORTALITY_UPDATE As Byte = 1
    Private COLMN_MORTALITY_TOTAL As Byte = 2
    Private COLMN_CULLED_UPDATE As Byte = 3
    Private COLMN_CULLED_TOTAL As Byte = 4
    Private COLMN_BIRDS_COUNT As Byte = 5
#End Region

#Region "Variables"
    ''' <summary>
    ''' Related objects assigned in InitializeTable. Which ones are set depends on the controller
    ''' version, and any not assigned stay Nothing.
    ''' </summary>
    Protected m_obj_PoultryCount As PoultryCount
    Protected m_obj_PoultryCountVer8_13 As PoultryCountVer8_13
    Protected m_obj_ManagmentUpdate As NewManagementMortalityVer8_13
    Protected m_obj_MortalityUpdate As NewMortalityUpdate
    Protected m_obj_MortalitySum As NewHistoryMortalityVer8_13
    Protected m_obj_InitiatePoultry As InitiatePoultry
#End Region

#Region "Properties"
    ''' <summary>
    ''' Uses the same version test as InitializeTable, with major and minor checked separately:
    ''' major at least 8 and minor at least 13. Otherwise the count is derived, e.g. 10000 placed
    ''' minus 120 dead minus 30 culled gives 9850.
    ''' </summary>
    Public ReadOnly Property BirdsCount As Integer
        Get
            If ControllerVersionMajor >= 8 And ControllerVersionMinor >= 13 Then
                Return m_obj_PoultryCountVer8_13.TotalBirdsCount
            Else
                Return m_obj_InitiatePoultry.InitPoultry - m_obj_MortalityUpdate.AddMortality - m_obj_MortalityUpdate.AddedCulled
            End If

        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub New()
        m_intTableCommandID = 12
        enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, _
            Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The mortality-update and initial-poultry objects are created for every version because
        ' the grid, UpdateStruct and TransmitData use them unconditionally.
        m_obj_MortalityUpdate = CreateObjectReference("NewMortalityUpdate", True, True)

        ' Newer controllers get PoultryCountVer8_13 for the total count, with m_obj_MortalitySum
        ' created alongside. Older ones get PoultryCount, although BirdsCount computes their count
        ' from the other two objects.
        If ControllerVersionMajor >= 8 And ControllerVersionMinor >= 13 Then
            m_obj_PoultryCountVer8_13 = CreateObjectReference("PoultryCountVer8_13", True, True)
            m_obj_MortalitySum = CreateObjectReference("NewHistoryMortalityVer8_13", True, True)
        Else
            m_obj_PoultryCount = CreateObjectReference("PoultryCount", True, True)

        End If

        m_obj_InitiatePoultry = CreateObjectReference("InitiatePoultry", True, True)

    End Sub
    ''' <summary>
    ''' Fills row 0 only. Each column position comes from the metadata row for its field name, so
    ''' the grid order follows the metadata. Both update columns are always written as 0, while the
    ''' daily columns show the accumulated totals that CheckValidation adds entered updates into.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim MDTRes As Integer
        dg_table.AddData(m_obj_InitiatePoultry.InitPoultry, 0, GetRowMDTByFieldName("bird_inventory_birds_placed").Item("FromCol"))
        dg_table.AddData(0, 0, GetRowMDTByFieldName("bird_inventory_deadbirds_update").Item("FromCol"))

        MDTRes = GetRowMDTByFieldName("bird_inventory_deadbirds_daily").Item("FromCol")


        dg_table.AddData(m_obj_MortalityUpdate.AddMortality, 0, MDTRes)

        dg_table.AddData(0, 0, GetRowMDTByFieldName("bird_inventory_culledbirds_update").Item("FromCol"))

        dg_table.AddData(m_obj_MortalityUpdate.AddedCulled, 0, GetRowMDTByFieldName("bird_inventory_culledbirds_daily").Item("FromCol"))

        dg_table.AddData(BirdsCount, 0, GetRowMDTByFieldName("bird_inventory_birdcount").Item("FromCol"))
        ' Hands the filled grid to UpdateHelpArray. CheckValidation later reads help_array(row,
        ' col) to put back a rejected cell.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Each criterion pairs a new property string with a filter of the form ColumnName='old
    ''' string'. Only metadata rows in columns 48 and 47 that hold exactly the bird text get the
    ''' animal text. An exception while building or applying returns False, and other AC types
    ''' return True with the metadata untouched.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        If MyBase.ACType = CType(2, AC2000Type) Then

            ' Cleared first so repeated calls do not stack duplicate criteria.
            m_listObjMTDPropertiesUpdate.Clear()
            Try
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_AnimalsPlaced;<CaptionText>;<GroupName>;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_BirdsPlaced;<CaptionText>;<GroupName>;<ListOfValue>;" & "'"))
                'Viability
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_DeadAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_DeadBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_DeadAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_DeadBirds;<ListOfValue>;" & "'"))
                'Culled Animals
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_CulledAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_CulledBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_CulledAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_CulledBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(48, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_AnimalsCount;<CaptionText>;<GroupName>;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(48).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_BirdsCount;<CaptionText>;<GroupName>;<ListOfValue>;" & "'"))

                'Analizer
                'Birds Placed
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_AnimalsPlaced;<CaptionText>;<GroupName>;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_BirdsPlaced;<CaptionText>;<GroupName>;<ListOfValue>;" & "'"))
                'Viability
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_DeadAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_DeadBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_DeadAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_DeadBirds;<ListOfValue>;" & "'"))
                'Culled Animals
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_CulledAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Update;<CaptionText>;<GroupName>AC_Inventory_CulledBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_CulledAnimals;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_Daily;<CaptionText>;<GroupName>AC_Inventory_CulledBirds;<ListOfValue>;" & "'"))
                m_listObjMTDPropertiesUpdate.Add(New clsMDTUpdatePropertyCriteria(CType(47, MDT_COLUMNS),
                                                                                  "<HeaderText>AC_Inventory_AnimalsCount;<CaptionText>;<GroupName>;<ListOfValue>;",
                                                                                  m_dtMDTTable.Columns(47).ColumnName & "=" & "'" & _
                                                                                "<HeaderText>AC_Inventory_BirdsCount;<CaptionText>;<GroupName>;<ListOfValue>;" & "'"))

                ' Applies all collected criteria to the metadata table, so it must follow every
                ' Add.
                UpdateMetadataTableProperty()
                Return True

            Catch ex As Exception

                Return False
            End Try
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Works on a copy of the pre-edit table and returns it with dependent cells adjusted. The
    ''' edited update cell itself is not written into the copy, so it keeps whatever
    ''' TableDataBeforeChange held.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        ' m_objCheckValidationResult is a shared field reset on every call, so each call
        ' overwrites the previous result.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        ' Check for the Default Validations- If not on POINT THEN RETURN
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.OK Then
            ' A value that fails CheckDefaultValidation puts back the help_array value and skips
            ' all arithmetic.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' CInt rounds to even, so "12.5" becomes 12.
        Dim num_value As Object = CInt(value)

        ' Set num_value according to the HEADING
        Select Case col_num
            ' Changing placed shifts the count by the difference. With placed 10000 and count
            ' 9500, a new placed of 10200 gives count 9700. Row 0 is the only row, so row_num and
            ' 0 name the same row.
            Case COLMN_BIRDS_PLACED
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_BIRDS_COUNT) = CType(m_objCheckValidationResult.CheckValidationChanges.Rows(0).Item(COLMN_BIRDS_COUNT), Integer) + (num_value - CType((m_objCheckValidationResult.CheckValidationChanges.Rows(0).Item(COLMN_BIRDS_PLACED)), Integer))
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_BIRDS_PLACED) = num_value

            ' An update adds to the running total and lowers the count by the same amount. Total
            ' 100 and count 9500 with an update of 20 give total 120 and count 9480, and a
            ' negative update raises the count.
            Case COLMN_MORTALITY_UPDATE
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_MORTALITY_TOTAL) += num_value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_BIRDS_COUNT) = CType(m_objCheckValidationResult.CheckValidationChanges.Rows(0).Item(COLMN_BIRDS_COUNT), Integer) - num_value

            ' Same arithmetic for culled birds. Edits to the total or count columns match no case
            ' and come back unchanged.
            Case COLMN_CULLED_UPDATE
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_CULLED_TOTAL) += num_value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_BIRDS_COUNT) = CType(m_objCheckValidationResult.CheckValidationChanges.Rows(0).Item(COLMN_BIRDS_COUNT), Integer) - num_value

        End Select


        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' Left empty because this table keeps no buffer of its own. TransmitData calls CopyData on the
    ''' related objects instead.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)


    End Sub

    ''' <summary>
    ''' One row, with six columns, one per COLMN constant.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 6
    End Sub

    ''' <summary>
    ''' Only placed and the two daily totals are stored, so the update columns and the count are not
    ''' written back. CType to UShort throws OverflowException for a value below 0 or above 65535.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_obj_InitiatePoultry.InitPoultry = CType(dg_table(0, GetRowMDTByFieldName("bird_inventory_birds_placed").Item("FromCol"), -1), Integer)
        m_obj_MortalityUpdate.AddMortality = CType(dg_table(0, GetRowMDTByFieldName("bird_inventory_deadbirds_daily").Item("FromCol"), -1), UShort)
        m_obj_MortalityUpdate.AddedCulled = CType(dg_table(0, GetRowMDTByFieldName("bird_inventory_culledbirds_daily").Item("FromCol"), -1), UShort)
    End Sub

    ''' <summary>
    ''' Each related object copies its fields into its buffer before being sent. Both sends are
    ''' attempted even if the first fails, because the second call runs before And combines the
    ''' results. Both use the same Primery and offset, and any exception returns False.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        Try
            m_obj_MortalityUpdate.CopyData(DataDirection.StructToData)
            Dim Res = m_obj_MortalityUpdate.TransmitData(Primery, offset)

            m_obj_InitiatePoultry.CopyData(DataDirection.StructToData)
            Res = m_obj_InitiatePoultry.TransmitData(Primery, offset) And Res
            If Not Res Then Return False
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reads nothing and reports success, since the grid is built from the related objects.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UInt16) As Boolean
        Return True
    End Function
#End Region

End Class
