' Maps the controller's curtain, tunnel, inlet and attic vent records onto a four-column grid of
' label, target, position and step, in two layouts: an 11-slot table under command 86 and a
' 15-slot table under command 307. Each class holds one structure of three parallel Short arrays.
' The constructor sizes those arrays and measures the record size from them. CopyData moves the
' arrays to or from conv_buf in a fixed order, and ConvertDataFromStructureToDataTable reads them
' into grid cells, showing "---" where the devices groups manager reports a device as not
' connected.
Imports DalnoMex
Imports devicesGroupsManager
Imports ControllerConfiguration

Public Class HK_Curtains
    Inherits cPlatinumProTable
    Protected m_structHK As HK_Curtain_Struct
    ''' <summary>
    ''' Three parallel arrays indexed by vent slot; the size measured from this structure becomes
    ''' the record size, so array lengths and field order matter.
    ''' </summary>
    Protected Structure HK_Curtain_Struct
        Public VentTarget() As Short
        Public VentPosition() As Short
        Public StepNo() As Short
        ''' <summary>
        ''' TotalVent is the highest index, not the count: ReDim(n) makes n + 1 elements, so passing
        ''' 10 gives 11 slots per array.
        ''' </summary>
        Public Sub New(ByVal TotalVent As Object)
            ReDim VentTarget(CInt(TotalVent))
            ReDim VentPosition(CInt(TotalVent))
            ReDim StepNo(CInt(TotalVent))
        End Sub
    End Structure
    ''' <summary>
    ''' Number of vent slots; it sets the grid row count and, minus one, the upper bound passed to
    ''' every ReDim.
    ''' </summary>
    Protected Const TOTAL_VENTS As Byte = 11

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 86

        ' The structure is built before sizeof runs because the record size is measured from this
        ' allocated instance.
        m_structHK = New HK_Curtain_Struct(TOTAL_VENTS - 1)
        struct_size = DalnoMex.Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


    End Sub


    ''' <summary>
    ''' Every element goes through ElementConverterA with the same index variable, starting at 1, so
    ''' conv_buf holds all 11 targets, then all 11 positions, then all 11 steps; reordering these
    ''' loops changes which part of the buffer each field reads or writes, in either direction.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1

        For ind = 0 To m_structHK.VentTarget.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.VentTarget(ind), data_direction, index)
        Next
        For ind = 0 To m_structHK.VentPosition.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.VentPosition(ind), data_direction, index)
        Next
        For ind = 0 To m_structHK.StepNo.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.StepNo(ind), data_direction, index)
        Next
 
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = TOTAL_VENTS
    End Sub

    ''' <summary>
    ''' Column 0 gets labels, column 1 targets, column 2 positions divided by 10, column 3 step
    ''' numbers; connection checks and the closing controller-type block decide which cells become
    ''' "---".
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer
        Dim device_val As CurtainsDevices
        Dim device_num_for_db As Short = 1
        'set Curtains Text
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen") - 1
            ' For i = 0 this yields "LangKey_ParametersOnly_2||$PP_Curtain||1"; the number in the
            ' label is 1-based.
            dg_table(i, 0, -1) = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "PP_Curtain", "||", (i + 1).ToString)
        Next




        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen") - 1
            ' Tunnel labels start at the row whose number is the Tunnel_Curtain_1 enum value.
            dg_table(i + CInt(CurtainsDevices.Tunnel_Curtain_1), 0, -1) = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "LangKey_Tunnel", "||", (i + 1).ToString)
        Next

        ' Rows 8 to 10 are fixed labels for the two inlet vents and the attic, read from array
        ' slots 8 to 10.
        dg_table(8, 0, -1) = "FirstVent"
        dg_table(9, 0, -1) = "SecondVent"
        dg_table(10, 0, -1) = "Sys_Param_Attic_Header"
        'set curtain values
        i = 0
        device_val = CurtainsDevices.Curtain_1
        ' The array slot is the enum value of device_val, while device_num_for_db numbers devices
        ' from 1 within the CurtainOpen group; row i advances with both.
        Do While CInt(device_val) <= 3
            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", device_num_for_db) = True Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(CInt(device_val))
                ' Positions are held in tenths and shown whole: a stored 237 becomes 23.7 and is
                ' formatted as "24".
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CInt(device_val)) / 10)
            Else
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
            End If
            ' The step is written whether or not the device is connected.
            dg_table(i, 3, -1) = m_structHK.StepNo(CInt(device_val))
            i += 1
            device_num_for_db += 1

            device_val += 1
        Loop

        'tunnal 
        device_num_for_db = 1
        device_val = CurtainsDevices.Tunnel_Curtain_1
        Do While CInt(device_val) <= 7
            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", device_num_for_db) = True Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(CInt(device_val))
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CInt(device_val)) / 10)
            Else
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
            End If
            dg_table(i, 3, -1) = m_structHK.StepNo(CInt(device_val))
            i += 1
            device_num_for_db += 1
            device_val += 1
        Loop

        ' Inlet and attic rows have no target, so column 1 is blanked for them.
        For i = 8 To 10
            dg_table(i, 1, -1) = ""
        Next
        'inlet
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1) = True Then

            dg_table(8, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(8) / 10)
        Else
            dg_table(8, 2, -1) = "---"
        End If
        dg_table(8, 3, -1) = m_structHK.StepNo(8)
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2) = True Then

            dg_table(9, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(9) / 10)
        Else
            dg_table(9, 2, -1) = "---"
        End If
        dg_table(9, 3, -1) = m_structHK.StepNo(9)

        'attic
        If m_objDevicesGroupsManager.IsDeviceConnected("AtticOpen", 1) = True Then

            dg_table(10, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(10) / 10)
        Else
            dg_table(10, 2, -1) = "---"
        End If
        ' The attic row shows a position only; its step cell stays empty.
        dg_table(10, 3, -1) = ""
        ' This runs last because it overwrites the whole target column with "---" for Dairy_Cow,
        ' Dairy_Rack, Heifer and Poultry controllers, and for any other type when natural
        ' ventilation is not Yes; placed earlier, the loops above would put targets back.
        Select Case m_enumPlatinumType
            Case ControllerType.Dairy_Cow, ControllerType.Dairy_Rack, ControllerType.Heifer, ControllerType.Poultry
                For i = 0 To m_intTableTotalRows - 1
                    dg_table(i, 1, -1) = "---"
                Next
            Case Else

                If Me.m_enumNaturalVentilation <> YES_NO.Yes Then
                    For i = 0 To m_intTableTotalRows - 1
                        dg_table(i, 1, -1) = "---"
                    Next
                End If
        End Select
    End Sub
End Class

''' <summary>
''' Same grid and buffer order as HK_Curtains, but with 15 slots under command 307 and with data
''' read by a running counter over connected devices instead of by fixed slot.
''' </summary>
Public Class HK_CurtainsNew
    Inherits cPlatinumProTable
    Protected m_structHK As HK_Curtain_Struct
    Protected Structure HK_Curtain_Struct
        Public VentTarget() As Short
        Public VentPosition() As Short
        Public StepNo() As Short
        Public Sub New(ByVal TotalVent As Object)
            ReDim VentTarget(CInt(TotalVent))
            ReDim VentPosition(CInt(TotalVent))
            ReDim StepNo(CInt(TotalVent))
        End Sub
    End Structure
    ''' <summary>
    ''' 15 slots: indices 0 to 14 in every array and 15 grid rows.
    ''' </summary>
    Protected Const TOTAL_VENTS As Byte = 15

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 307

        m_structHK = New HK_Curtain_Struct(TOTAL_VENTS - 1)
        struct_size = DalnoMex.Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' Same order as HK_Curtains: 15 targets, 15 positions, then 15 steps, all sharing one index
    ''' that starts at 1.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1

        For ind = 0 To m_structHK.VentTarget.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.VentTarget(ind), data_direction, index)
        Next
        For ind = 0 To m_structHK.VentPosition.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.VentPosition(ind), data_direction, index)
        Next
        For ind = 0 To m_structHK.StepNo.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.StepNo(ind), data_direction, index)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = TOTAL_VENTS
    End Sub
    ''' <summary>
    ''' Nothing needs preparing for this table, so success is returned.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Return True  'returns success
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_CurtainPosition", "PrepareMDT", 0, 0, ex.Message, 0, False, "")

            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer
        Dim device_val As CurtainsDevicesNew
        Dim device_num_for_db As Short = 1
        ' This is the next array slot for a connected device, and it advances only when a device
        ' is connected, so the arrays are read as packed in the order curtains, tunnels, inlets,
        ' attic. For example, if curtain 1 is disconnected and curtain 2 is connected, curtain 2's
        ' row reads slot 0.
        Dim vent_counter As Byte = 0
        'set Curtains Text
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen") - 1
            dg_table(i, 0, -1) = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "PP_Curtain", "||", (i + 1).ToString)
        Next




        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen") - 1
            ' Tunnel labels are offset by the CurtainOpen group size, not by an enum value.
            dg_table(i + m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen"), 0, -1) = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "LangKey_Tunnel", "||", (i + 1).ToString)
        Next

        ' Rows 10 to 13 are the four inlet vents and row 14 the attic.
        dg_table(10, 0, -1) = "FirstVent"
        dg_table(11, 0, -1) = "SecondVent"
        dg_table(12, 0, -1) = "ThirdVent"
        dg_table(13, 0, -1) = "ForthVent"
        dg_table(14, 0, -1) = "Sys_Param_Attic_Header"
        'set curtain values
        i = 0
        device_val = CurtainsDevicesNew.Curtain_1
        Do While CInt(device_val) <= 3
            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", device_num_for_db) = True Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(CInt(vent_counter))
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CInt(vent_counter)) / 10)
                dg_table(i, 3, -1) = m_structHK.StepNo(CInt(vent_counter))
                vent_counter += 1
            Else
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
                ' A disconnected row takes its step from the slot numbered by device_val, not from
                ' vent_counter.
                dg_table(i, 3, -1) = m_structHK.StepNo(CInt(device_val))
            End If
            i += 1
            device_num_for_db += 1

            device_val += 1
        Loop

        'tunnal 
        device_num_for_db = 1
        device_val = CurtainsDevicesNew.Tunnel_Curtain_1
        Do While CInt(device_val) <= 9
            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", device_num_for_db) = True Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(CInt(vent_counter))
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CInt(vent_counter)) / 10)
                dg_table(i, 3, -1) = m_structHK.StepNo(CInt(vent_counter))
                vent_counter += 1
            Else
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
                dg_table(i, 3, -1) = m_structHK.StepNo(CInt(device_val))
            End If

            i += 1
            device_num_for_db += 1
            device_val += 1
        Loop

        ' Inlet and attic rows carry no target, so column 1 is cleared.
        For i = 10 To 14
            dg_table(i, 1, -1) = ""
        Next
        'inlet
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1) = True Then

            ' A connected inlet reads the next packed slot; a disconnected inlet falls back to the
            ' step at its fixed slot, 10 to 13.
            dg_table(10, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(vent_counter) / 10)
            dg_table(10, 3, -1) = m_structHK.StepNo(vent_counter)
            vent_counter += 1
        Else
            dg_table(10, 2, -1) = "---"
            dg_table(10, 3, -1) = m_structHK.StepNo(10)
        End If
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2) = True Then

            dg_table(11, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(vent_counter) / 10)
            dg_table(11, 3, -1) = m_structHK.StepNo(vent_counter)
            vent_counter += 1
        Else
            dg_table(11, 2, -1) = "---"
            dg_table(11, 3, -1) = m_structHK.StepNo(11)
        End If
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 3) = True Then

            dg_table(12, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(vent_counter) / 10)
            dg_table(12, 3, -1) = m_structHK.StepNo(vent_counter)
            vent_counter += 1
        Else
            dg_table(12, 2, -1) = "---"
            dg_table(12, 3, -1) = m_structHK.StepNo(12)
        End If

        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 4) = True Then

            dg_table(13, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(vent_counter) / 10)
            dg_table(13, 3, -1) = m_structHK.StepNo(vent_counter)
            vent_counter += 1
        Else
            dg_table(13, 2, -1) = "---"
            dg_table(13, 3, -1) = m_structHK.StepNo(13)
        End If
        'attic
        If m_objDevicesGroupsManager.IsDeviceConnected("AtticOpen", 1) = True Then

            ' The attic position comes from whatever slot vent_counter has reached after all
            ' connected curtains, tunnels and inlets.
            dg_table(14, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(vent_counter) / 10)
        Else
            dg_table(14, 2, -1) = "---"
        End If
        dg_table(14, 3, -1) = ""
        ' As in HK_Curtains, this must stay last: it hides all targets for these controller types,
        ' or when natural ventilation is not Yes.
        Select Case m_enumPlatinumType
            Case ControllerType.Dairy_Cow, ControllerType.Dairy_Rack, ControllerType.Heifer, ControllerType.Poultry
                For i = 0 To m_intTableTotalRows - 1
                    dg_table(i, 1, -1) = "---"
                Next
            Case Else

                If Me.m_enumNaturalVentilation <> YES_NO.Yes Then
                    For i = 0 To m_intTableTotalRows - 1
                        dg_table(i, 1, -1) = "---"
                    Next
                End If
        End Select
    End Sub
End Class
