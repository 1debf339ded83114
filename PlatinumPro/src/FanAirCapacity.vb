' Holds one air capacity entry per fan output device and moves those entries between the
' controller buffer, the grid and the program setup. CopyDataForReceive fills
' m_listStructFanCapacity from conv_buf, with each row's row count coming from the controller.
' Capacities are stored in view units after a receive. After UpdateStruct they are stored in
' transmit units, and m_boolStructWasUpdated records which of the two the list currently holds.
' ConvertDataFromStructureToDataTable reads that flag to convert back for display, then clears it.
' CheckValidation keeps help_array in step with accepted edits, so a rejected edit can revert to
' the last good value.
Imports System.Linq
Imports System.Runtime.InteropServices
Imports DalnoMex
Imports SolnoLio

Public Class FanAirCapacity
    Inherits cPlatinumProTable


#Region "Private Structure"

    ''' <summary>
    ''' Pairs the controller record with the group name resolved at receive time, which is used
    ''' later to build the row label.
    ''' </summary>
    Private Structure FanAirCapacityBroilerStruct
        Dim AirCapacityData As ControllerFanAirCapacityData
        Dim GroupName As String
    End Structure

#End Region

#Region "Variable"

    Dim m_listStructFanCapacity As New List(Of FanAirCapacityBroilerStruct)
    ''' <summary>
    ''' Shared scratch entry used by every loop below. Because it is a structure, edits to it must
    ''' be written back into the list explicitly.
    ''' </summary>
    Private m_StructFanCapacity As FanAirCapacityBroilerStruct
    ''' <summary>
    ''' True between UpdateStruct and the next display, meaning the list capacities are in transmit
    ''' units.
    ''' </summary>
    Private m_boolStructWasUpdated As Boolean

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 66

        _ShowColumnsHeader = True
        enable_send_to = True
        ' The record size is taken from the size of one ControllerFanAirCapacityData. The row
        ' count is not fixed here because it is read from the controller.
        m_intRecordSize = Len(m_StructFanCapacity.AirCapacityData)

        m_boolReadTableSizeFromController = True
        m_boolStructWasUpdated = False
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' If no entry has this DeviceID, FirstOrDefault returns a default FanAirCapacityBroilerStruct,
    ''' so the value comes from its unset AirCapacityData rather than raising an error.
    ''' </summary>
    Default ReadOnly Property AirCap(DeviceID As Integer) As Integer
        Get
            Return m_listStructFanCapacity.FirstOrDefault(Function(x) x.AirCapacityData.DeviceID = DeviceID).AirCapacityData.AirCapacity
        End Get
    End Property

#End Region

    Public ReadOnly Property CapacityData As List(Of ControllerFanAirCapacityData)
        Get
            Return m_listStructFanCapacity.Select(Function(x) x.AirCapacityData).ToList()
        End Get
    End Property

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Returns Nothing as soon as any of the three fan groups has a connected output device.
        ' The message key is returned only when none of them does.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.TYPE_OUT) = True Then
            Return Nothing
        End If
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.TYPE_OUT) = True Then
            Return Nothing
        End If
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableSpeedFan", TypeOfIO.TYPE_OUT) = True Then
            Return Nothing
        End If
        Return ("PP_Message_FanAirCapacity_JoinString")
    End Function

    Protected Overrides Sub CopyDataForReceive()
        Dim general_del As Integer = 1

        m_listStructFanCapacity.Clear()
        ' Fields are read in the order DeviceID, then AirCapacity. CopyDataForTransmit writes them
        ' in the same order, so the two must change together. A row that throws is logged and left
        ' out of the list, and the loop continues with the next row.
        For count As Integer = 0 To m_intTableTotalRows - 1
            Try
                m_StructFanCapacity = New FanAirCapacityBroilerStruct
                ElementConverterA(conv_buf, m_StructFanCapacity.AirCapacityData.DeviceID, DataDirection.DIR_GET, general_del)
                ElementConverterA(conv_buf, m_StructFanCapacity.AirCapacityData.AirCapacity, DataDirection.DIR_GET, general_del)
                m_StructFanCapacity.GroupName = m_objDevicesGroupsManager.GroupNameForDisplay(m_StructFanCapacity.AirCapacityData.DeviceID)
                ' Stored in view units, which is why the display path uses it directly while
                ' m_boolStructWasUpdated is False.
                m_StructFanCapacity.AirCapacityData.AirCapacity = CapacityToView(m_StructFanCapacity.AirCapacityData.AirCapacity)
                m_listStructFanCapacity.Add(m_StructFanCapacity)
            Catch ex As Exception
                WriteErrorToFile(NameOf(FanAirCapacity), NameOf(CopyDataForReceive), m_intControllerID, 0, ex.ToString, 0)
            End Try

        Next
    End Sub
    Protected Overrides Sub CopyDataForTransmit()
        Dim general_del As Integer = 1

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Writes whatever units the list currently holds. After UpdateStruct these are
            ' transmit units.
            m_StructFanCapacity = m_listStructFanCapacity(i)

            ElementConverterA(conv_buf, m_StructFanCapacity.AirCapacityData.DeviceID, DataDirection.DIR_SET, general_del)
            ElementConverterA(conv_buf, m_StructFanCapacity.AirCapacityData.AirCapacity, DataDirection.DIR_SET, general_del)
        Next
    End Sub
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Dim row = Me.MetadataTable.[Select]($"{"FieldName"} = 'FanCapacity_AirCapacityData_AirCapacity'").FirstOrDefault()
            If (row IsNot Nothing) Then
                ' A CapacityUnit of 0 selects the M3H header key. Any other value selects CFM,
                ' matching the two maximums used in GetMinMaxValue and CheckValidation.
                If (Me.CapacityUnit = 0) Then
                    row.Item("HeaderText") = "LangKey_M3H"
                    row.Item("MobileHeaderText") = "LangKey_M3H"
                Else
                    row.Item("HeaderText") = "LangKey_CFM"
                    row.Item("MobileHeaderText") = "LangKey_CFM"
                End If
            End If

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Overrides Function GetCommandSize(ByRef Table As cTable) As Boolean
        Dim result As Boolean = True

        Try
            ' The size command is created and initialised once, then reused on later calls with
            ' the current table command and controller.
            If (m_objGetSizeCommand Is Nothing) Then
                m_objGetSizeCommand = New cCommandSize()
                m_objGetSizeCommand.InitializeTable(m_objTableInitSet)
            End If

            m_objGetSizeCommand.TableCmd = Table.TableCmd
            m_objGetSizeCommand.ControllerID = m_intControllerID

            If (m_objGetSizeCommand.ReadData(m_intControllerID, 0) = True) Then
                m_objGetSizeCommand.CopyData(DataDirection.DIR_GET)
                Table.TableSize = m_objGetSizeCommand.RequestedTableSize
                ' TableSize is assigned even when it is 0, but a zero size makes the call report
                ' failure. A failed read and an exception also return False.
                If (m_objGetSizeCommand.RequestedTableSize = 0) Then result = False
            Else
                WriteErrorToFile("cController", "GetCommandSize", CByte(m_intControllerID), CInt(m_objGetSizeCommand.TableCmd),
                                 "ReadData from controller Failed.", 0)
                result = False
            End If
        Catch e As Exception
            WriteErrorToFile("cController", "GetCommandSize", CByte(m_intControllerID), CInt(m_objGetSizeCommand.TableCmd), e.ToString(), 0)
            result = False
        End Try

        Return result
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        For i As Integer = 0 To m_intTableTotalRows - 1
            m_StructFanCapacity = m_listStructFanCapacity(i)
            Dim groupString As String = $"{"DeviceGroup_"}{m_StructFanCapacity.GroupName}"
            ' For example, with GroupName "TunnelFan" and DeviceNumber returning 3, this gives
            ' "LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||3".
            Dim nameString As String = $"LangKey_ParametersOnly_2{"||"}${groupString}{"||"}{m_objDevicesGroupsManager.DeviceNumber(m_StructFanCapacity.AirCapacityData.DeviceID)}"

            ' Only from memory version 11 onward, and only for MC23 cards, is the three-part key
            ' with a "~" field used instead.
            If (MemoryVersion >= 11) Then
                If (m_objDevicesGroupsManager.GetDeviceCardType(m_StructFanCapacity.AirCapacityData.DeviceID) = CARD_KIND.MC23) Then
                    nameString = $"LangKey_ParametersOnly_3{"||"}{"~"}{"||"}${groupString}{"||"}{m_objDevicesGroupsManager.DeviceNumber(m_StructFanCapacity.AirCapacityData.DeviceID)}"
                End If
            End If

            dg_table.AddData(nameString, i, 0)

            ' After an edit, the list holds transmit units, so the value is converted back for
            ' display. The flag is cleared after the loop so the next display shows the values as
            ' they are.
            If m_boolStructWasUpdated = True Then
                dg_table.AddData(CapacityToView(m_StructFanCapacity.AirCapacityData.AirCapacity), i, 1)
            Else
                dg_table.AddData(m_StructFanCapacity.AirCapacityData.AirCapacity, i, 1)
            End If
        Next
        m_boolStructWasUpdated = False
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_intTableTotalRows - 1
            m_StructFanCapacity = m_listStructFanCapacity(i)

            ' List items are structure copies, so the modified copy replaces the original by
            ' removal and insertion at the same index.
            m_listStructFanCapacity.RemoveAt(i)

            ' The grid value in column 1 is converted to transmit units before being stored.
            m_StructFanCapacity.AirCapacityData.AirCapacity = CapacityToTransmit(dg_table.Item(i, 1))
            m_listStructFanCapacity.Insert(i, m_StructFanCapacity)
            m_boolStructWasUpdated = True
        Next
    End Sub
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' For example, with CapacityUnit 0 the range is 0 to 999999. Any other unit gives 0 to
        ' 588580, and the minimum stays 0.
        If (Me.CapacityUnit = 0) Then
            m_objNumricMinMaxValue.MaxValue = 999999
        Else
            m_objNumricMinMaxValue.MaxValue = 588580
        End If

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim minValue As Object = 0
        Dim maxValue As Object = 0
        Dim msg As String = ""
        ' Changes are made on a copy, so the caller's table before the change is left untouched.
        Dim CheckValidationChanges As DataTable = TableDataBeforeChange.Copy

        m_objCheckValidationResult.CheckValidationChanges = CheckValidationChanges
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim defaultErrorCode = MyBase.CheckDefaultValidation(value)
        If defaultErrorCode <> CheckValidErrorCodes.NO_ERROR Then
            ' When the default check fails, the cell on the copy is restored from help_array and
            ' the result is returned.
            CheckValidationChanges.Rows(row_num).Item(col_num) = CType(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        If (Me.CapacityUnit = 0) Then
            maxValue = 999999
        Else
            maxValue = 588580
        End If

        minValue = 0

        If (CheckMinMaxValue(value, minValue, maxValue) = True) Then
            ' Recording the accepted value in help_array makes it the value a later rejected edit
            ' reverts to. For example, with CapacityUnit 0, "1000000" fails and the cell gets the
            ' stored value back.
            CType(help_array, Object(,))(row_num, col_num) = value
            CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MINMAX_ERROR
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            CheckValidationChanges.Rows(row_num).Item(col_num) = CType(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Return m_objCheckValidationResult
    End Function

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Publishes the controller records, without group names, to the program setup, which is
        ' then added to the caller's list.
        m_objProgramSetup.FansCapacity = m_listStructFanCapacity.Select(Function(x) x.AirCapacityData).ToList()

        VariablesList.Add(m_objProgramSetup)
    End Sub

End Class
