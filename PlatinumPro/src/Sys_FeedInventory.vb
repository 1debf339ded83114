' Edits the feed inventory of each silo and, while no analog-output silo device is connected, an
' extra row choosing the active feed bin. Grid values flow through UpdateStruct into
' m_snlArrayFeedInventory and into the companion FeedQuantityUpdate table as converted weights.
' CopyData and TransmitData then pack and send this table first and the quantities second.
' InitializeTable must run before those calls because it creates the companion and sizes it by
' m_intNumberOfSilos.
Imports DalnoMex
Imports SolnoLio

Public Class Sys_FeedInventory : Inherits ActiveSilo


    ''' <summary>
    ''' Labels for the active-bin row, indexed by the ActiveFeedBin value: entry 0 covers every bin,
    ''' then one entry per bin.
    ''' </summary>
    Private m_strListActiveFeeder As New List(Of String)

    ''' <summary>
    ''' Quantities table packed and sent after this one; Nothing until InitializeTable runs.
    ''' </summary>
    Private m_objFeedQuantityUpdate As FeedQuantityUpdate

    ''' <summary>
    ''' The implicit ActiveSilo constructor still runs first, so the command id is &amp;H70.
    ''' </summary>
    Public Sub New()
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objFeedQuantityUpdate = DirectCast(CreateObjectReference("FeedQuantityUpdate", False, True), FeedQuantityUpdate)
        ' Sized from m_intNumberOfSilos after the base initialization, giving one quantity slot
        ' per silo row used in UpdateStruct.
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos

        ' With two silos the list is Both, bin 1, bin 2; with four, entry 0 becomes ALL and bins 3
        ' and 4 follow, five entries in all.
        m_strListActiveFeeder.AddRange({
        "LangKey_Both",
        SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)({"$PP_FeedBin", "1"})),
        SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)({"$PP_FeedBin", "2"}))
        })

        If m_intNumberOfSilos = 4 Then
            m_strListActiveFeeder(0) = "LangKey_ALL"
            m_strListActiveFeeder.AddRange({SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)({"$PP_FeedBin", "3"})),
            SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)({"$PP_FeedBin", "4"}))})
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        MyBase.CopyData(data_direction)
        ' The quantities are always packed outgoing, whichever direction this table uses.
        m_objFeedQuantityUpdate.CopyData(DataDirection.MemoryToBuffer)
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' This table is sent before the quantities, and a failure here stops before the second
        ' send.
        If Not MyBase.TransmitData(Primery, offset) Then
            Return False
        End If

        If Not m_objFeedQuantityUpdate.TransmitData(Primery, offset) Then
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_intNumberOfSilos

        ' The extra row is the active-bin selection, shown only while no analog-output device in
        ' the Silo group is connected; four silos then give five rows.
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.AO) Then m_intTableTotalRows = m_intNumberOfSilos + 1
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Dim i As Short = 1

        Try
            For i = 1 To m_intNumberOfSilos
            Next

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer

        For i = 0 To m_intNumberOfSilos - 1
            dg_table.Item(i, 1) = m_snlArrayFeedInventory(i)
        Next

        ' After the loop i equals m_intNumberOfSilos, so with two silos the label lands in row 2,
        ' just below the last silo.
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.AO) Then dg_table.Item(i, 1) = m_strListActiveFeeder(m_enumActiveSilo)

        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        Dim temp As Single

        For i = 0 To m_intNumberOfSilos - 1
            ' The queued quantity goes through WeightToTransmit, while the inventory array keeps
            ' the grid value as entered.
            temp = WeightToTransmit(CSng(dg_table.Item(i, 1)))
            m_objFeedQuantityUpdate.Quantity(i) = temp

            m_snlArrayFeedInventory(i) = dg_table.Item(i, 1)
        Next

        ' i again points at the row after the silos, which is read as the active bin byte.
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.AO) Then m_enumActiveSilo = CByte(dg_table.Item(i, 1))
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim min_value, max_value As Object
        min_value = 0
        max_value = 0

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case row_num
            ' Silo rows get 0 to 99999 in kilograms and 0 to 220258 otherwise; any other row, such
            ' as the active-bin row, reports 0 and 0.
            Case 0 To m_intNumberOfSilos - 1
                min_value = 0
                If weight_unit = WeightUnits.Kg Then
                    max_value = 99999
                Else
                    max_value = 220258
                End If

            Case Else
        End Select

        m_objNumricMinMaxValue.MaxValue = max_value
        m_objNumricMinMaxValue.MinValue = min_value

        Return m_objNumricMinMaxValue
    End Function


    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min_value, max_value As Object

        min_value = 0
        max_value = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' An empty cell is restored from help_array and flagged NumberEmpty before any row test.
        If value.ToString = "" Then
            m_objCheckValidationResult.ErrorMsg = "LangKey_ErrCheckValidEmptyCell"
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NumberEmpty
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) =
                CType(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case row_num
            Case 0 To m_intNumberOfSilos - 1

                If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) =
                    CType(help_array, Object(,))(row_num, col_num)
                    Return m_objCheckValidationResult
                End If

                min_value = 0

                If weight_unit = WeightUnits.Kg Then
                    max_value = 99999
                Else
                    max_value = 220258
                End If

            Case Else
                ' Rows past the silos return with no error, and the copy keeps their previous
                ' value.
                Return m_objCheckValidationResult
        End Select

        If CheckMinMaxValue(value, min_value, max_value) = True Then
            ' Accepted values also go into help_array, so a later rejection restores this value.
            CType(help_array, Object(,))(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NumberIsNotValid
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) =
CType(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Return m_objCheckValidationResult

    End Function

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))

        For i As Integer = 0 To CInt(m_intNumberOfSilos - 1)
            ' Only the silo inventories are added, in silo order; the active bin is not.
            VariablesList.Add(m_snlArrayFeedInventory(i))
        Next
    End Sub

End Class
