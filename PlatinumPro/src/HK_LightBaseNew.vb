' Keeps one lighting status record for a controller table in one of four layouts picked by table
' version. It moves the record field by field between the shared conversion buffer and the
' matching struct, then shows it in a grid. InitializeTable must run first: it builds the struct
' that matches Table_Version, sets the record size from it and fills the row label list. After
' that, CopyData, ConvertDataFromStructureToDataTable and InsertDataToTableRows each pick their
' routine by Table_Version again, so all of them use the struct InitializeTable built. The label
' list sets how many light rows the grid conversion writes.
Imports DalnoMex
Imports SolnoLio
Imports DevicesGroupsManager
Imports ControllerConfiguration

Public Class HK_LightBaseNew
    Inherits cPlatinumProTable

#Region "Data Members"

    ''' <summary>
    ''' Layout for table versions 0 to 2. ReDim(TotalLights) gives TotalLights + 1 cells, so 6
    ''' lights give indices 0 to 6. The copy routines use indices 1 to TotalLights only, so cell 0
    ''' never reaches the buffer.
    ''' </summary>
    Protected Structure HK_Light_Struct
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte


        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte

        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub
    End Structure


    ''' <summary>
    ''' Has the same fields as the first layout, plus LightTable. CopyData3 transfers LightTable
    ''' right after NaturalLight, ahead of the relay bytes.
    ''' </summary>
    Protected Structure HK_Light_StructVer3
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightTable As Byte


        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte

        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub
    End Structure


    ''' <summary>
    ''' Used for table versions 4 to 6. InitializeTable sizes its arrays from the memory version and
    ''' may then re-dimension LightRelay on its own, so the three arrays need not have the same
    ''' length.
    ''' </summary>
    Protected Structure HK_Light_StructVer5
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightTable As Byte

        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte

        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub
    End Structure


    ''' <summary>
    ''' Used for table version 7 and later. The two lux bytes come after the current levels in the
    ''' buffer order CopyData7 uses, and ConvertDataFromStructureToDataTable7 shows them as an extra
    ''' grid row.
    ''' </summary>
    Protected Structure HK_Light_StructVer7
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightTable As Byte

        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte

        Public LightLuxIntensity As Byte
        Public LightLuxTarget As Byte
        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub
    End Structure


    ''' <summary>
    ''' InitializeTable builds only the struct for the current Table_Version. The others keep
    ''' Nothing arrays, so a routine that reads a different version's struct would fail on its first
    ''' array access.
    ''' </summary>
    Protected m_structHK As HK_Light_Struct

    Protected m_structHKVer3 As HK_Light_StructVer3
    Protected m_structHKVer5 As HK_Light_StructVer5
    Protected m_structHKVer7 As HK_Light_StructVer7


    Public m_intTableVersion As Integer
    ''' <summary>
    ''' Holds one label per light row, and its Count bounds every row loop in the grid conversion.
    ''' InitializeTable appends to it without clearing it first.
    ''' </summary>
    Protected m_strListLightMultiLang As New List(Of String)
    ''' <summary>
    ''' Fixed slot count for target and current levels. It is used for version 7, and for versions 4
    ''' to 6 when the memory version is outside 1 to 16.
    ''' </summary>
    Private TOTAL_LIGHT_COMM As Byte = 10


#End Region

#Region "Ctor"
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 256

        m_objDtForDownGrid = New DataTable()

    End Sub


#End Region


#Region "Public Methods"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Base initialization runs first. Every branch below reads Table_Version,
        ' m_intMemoryVersion and the device group manager.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        Select Case Table_Version
            Case 0, 1, 2
                ' Versions 0 to 2 size all three arrays by the Light group count, which is the
                ' same count CopyData1 loops over.
                Me.m_structHK = New HK_Light_Struct(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual))

                Me.struct_size = Utilities.sizeof(m_structHK)


            Case 3
                Me.m_structHKVer3 = New HK_Light_StructVer3(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual))
                Me.struct_size = Utilities.sizeof(m_structHKVer3)

            Case Else

                ' Table version 7 and later builds the version 7 struct with the fixed
                ' TOTAL_LIGHT_COMM count. For versions 4 to 6 the memory version decides the
                ' array size: versions 1 to 16 use the LightDimmer group count for target and
                ' current, with relays sized for the larger of the Light group (which CopyData5
                ' reads) and the LightDimmer group (one relay cell per row), and any other value
                ' uses the fixed TOTAL_LIGHT_COMM count.
                ' CopyData picks its routine by Table_Version alone, so the struct built here
                ' must be the one that routine fills.
                If Table_Version >= 7 Then
                    Me.m_structHKVer7 = New HK_Light_StructVer7(TOTAL_LIGHT_COMM)
                    Me.struct_size = Utilities.sizeof(m_structHKVer7)
                Else
                    Select Case m_intMemoryVersion
                        Case 1 To 16
                            Me.m_structHKVer5 = New HK_Light_StructVer5(m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Virtual))
                            ' For example, with 6 Light devices and 4 LightDimmer devices, targets
                            ' and currents get cells 0 to 4 and relays get 0 to 6. CopyData5 then
                            ' reads relay cells 1 to 6 and target and current cells 1 to 4.
                            ReDim Me.m_structHKVer5.LightRelay(Math.Max(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual), m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Virtual)))
                            Me.struct_size = Utilities.sizeof(m_structHKVer5)
                        Case 17 To 26
                            Me.m_structHKVer5 = New HK_Light_StructVer5(TOTAL_LIGHT_COMM)
                            Me.struct_size = Utilities.sizeof(m_structHKVer5)
                        Case Else
                            Me.m_structHKVer5 = New HK_Light_StructVer5(TOTAL_LIGHT_COMM)
                            Me.struct_size = Utilities.sizeof(m_structHKVer5)

                    End Select
                End If


        End Select
        ' The record size is taken straight from the struct just built, so it tracks the chosen
        ' layout and array sizes.
        Me.m_intRecordSize = Me.struct_size

        ' Row labels are numbered from 1, giving for example "RelayCode_LIGHT||1" to
        ' "RelayCode_LIGHT||6" for six devices. Their count is the number of light rows the grid
        ' conversion fills.
        Select Case Table_Version
            Case 0 To 3
                For i As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) ' INTOTAL_LIGHT_MODULES
                    m_strListLightMultiLang.Add("RelayCode_LIGHT||" & i)
                Next

            Case Else

                Dim strLight As String
                ' From version 4 on, a PLATINUM_PRO controller counts rows by the Light group and
                ' any other controller by the LightDimmer group. SetRowsAndColsNum and the version
                ' 5 and 7 grid routines use the same rule.
                If m_enumPlatinumType = ControllerType.PLATINUM_PRO Then
                    strLight = "Light"
                Else
                    strLight = "LightDimmer"
                End If

                For i As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup(strLight, TypeOfIO.Virtual) ' INTOTAL_LIGHT_MODULES
                    m_strListLightMultiLang.Add("RelayCode_LIGHT||" & i)
                Next
        End Select
        m_intTableVersion = m_enumTableVersion

    End Sub

    ''' <summary>
    ''' Selects the copy routine by the same version ranges InitializeTable used to build the
    ''' struct, so each routine reads or writes only its own layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 0 To 2
                Me.CopyData1(data_direction)

            Case 3
                Me.CopyData3(data_direction)

            Case 4 To 6
                Me.CopyData5(data_direction)

            Case Else

                Me.CopyData7(data_direction) ' light lux intensity and target - from version 7

        End Select

    End Sub


    ''' <summary>
    ''' Each call moves one byte-sized field in the direction data_direction gives, and the call
    ''' order is the record layout. With 6 lights that is 3 flag bytes, 6 relays, 6 targets and 6
    ''' currents, 21 bytes in all.
    ''' </summary>
    Public Sub CopyData1(ByVal data_direction As DalnoMex.DataDirection)
        Dim data_element_size As Integer = 1

        Dim i, TotalLights As Integer

        ElementConverterA(conv_buf, m_structHK.SignalLight, data_direction, data_element_size)
        ElementConverterA(conv_buf, m_structHK.LightSpike, data_direction, data_element_size)

        ElementConverterA(conv_buf, m_structHK.NaturalLight, data_direction, data_element_size)


        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHK.LightRelay(i), data_direction, data_element_size)

        Next

        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHK.LightTarget(i), data_direction, data_element_size)
        Next


        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHK.LightCurrent(i), data_direction, data_element_size)
        Next
    End Sub


    '1102 - V3
    Public Sub CopyData3(ByVal data_direction As DalnoMex.DataDirection)
        Dim data_element_size As Integer = 1

        Dim i, TotalLights As Integer

        ElementConverterA(conv_buf, m_structHKVer3.SignalLight, data_direction, data_element_size)
        ElementConverterA(conv_buf, m_structHKVer3.LightSpike, data_direction, data_element_size)

        ElementConverterA(conv_buf, m_structHKVer3.NaturalLight, data_direction, data_element_size)

        ' When reached through CopyData, the table version here is 3, so LightTable is always
        ' transferred and the record has four leading bytes.
        If Me.Table_Version >= 3 Then
            ElementConverterA(conv_buf, m_structHKVer3.LightTable, data_direction, data_element_size)
        End If


        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer3.LightRelay(i), data_direction, data_element_size)

        Next

        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer3.LightTarget(i), data_direction, data_element_size)
        Next


        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer3.LightCurrent(i), data_direction, data_element_size)
        Next
    End Sub


    '1104 /1103  --ver 4  -6
    Public Sub CopyData5(ByVal data_direction As DalnoMex.DataDirection)
        ' Layout: four flag bytes, one relay byte per Light device, then targets and currents.
        ' With memory version 1 to 16, 6 Light and 4 LightDimmer devices give 4 + 6 + 4 + 4 = 18
        ' bytes.
        Dim data_element_size As Integer = 1

        Dim i As Integer

        ElementConverterA(conv_buf, m_structHKVer5.SignalLight, data_direction, data_element_size)
        ElementConverterA(conv_buf, m_structHKVer5.LightSpike, data_direction, data_element_size)

        ElementConverterA(conv_buf, m_structHKVer5.NaturalLight, data_direction, data_element_size)


        ElementConverterA(conv_buf, m_structHKVer5.LightTable, data_direction, data_element_size)

        Dim TotalLights As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer5.LightRelay(i), data_direction, data_element_size)

        Next

        ' The target and current counts here must match the array sizes InitializeTable chose for
        ' the same memory version: the LightDimmer count for 1 to 16, and TOTAL_LIGHT_COMM for any
        ' other value.
        Select Case Me.m_intMemoryVersion

            Case 1 To 16
                TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Virtual) 'INTOTAL_LIGHTDIMMER_MODULES
                For i = 1 To TotalLights
                    ElementConverterA(conv_buf, m_structHKVer5.LightTarget(i), data_direction, data_element_size)
                Next


                TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Virtual) 'INTOTAL_LIGHTDIMMER_MODULES
                For i = 1 To TotalLights
                    ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(i), data_direction, data_element_size)
                Next

            Case Else
                TotalLights = TOTAL_LIGHT_COMM
                For i = 1 To TotalLights
                    ElementConverterA(conv_buf, m_structHKVer5.LightTarget(i), data_direction, data_element_size)
                Next

                TotalLights = TOTAL_LIGHT_COMM
                For i = 1 To TotalLights
                    ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(i), data_direction, data_element_size)
                Next
        End Select
    End Sub


    '1104 Plus/1103 Plus  --ver 7
    Public Sub CopyData7(ByVal data_direction As DalnoMex.DataDirection)
        ' Layout: four flag bytes, one relay per Light device, ten targets, ten currents and two
        ' lux bytes. With 6 Light devices that is 4 + 6 + 10 + 10 + 2 = 32 bytes.
        Dim data_element_size As Integer = 1

        Dim i, TotalLights As Integer

        ElementConverterA(conv_buf, m_structHKVer7.SignalLight, data_direction, data_element_size)
        ElementConverterA(conv_buf, m_structHKVer7.LightSpike, data_direction, data_element_size)

        ElementConverterA(conv_buf, m_structHKVer7.NaturalLight, data_direction, data_element_size)

        ElementConverterA(conv_buf, m_structHKVer7.LightTable, data_direction, data_element_size)

        TotalLights = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer7.LightRelay(i), data_direction, data_element_size)
        Next

        TotalLights = TOTAL_LIGHT_COMM
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer7.LightTarget(i), data_direction, data_element_size)
        Next

        TotalLights = TOTAL_LIGHT_COMM
        For i = 1 To TotalLights
            ElementConverterA(conv_buf, m_structHKVer7.LightCurrent(i), data_direction, data_element_size)
        Next

        ' The lux intensity comes before the lux target in the buffer, while the grid shows the
        ' target in column 2 and the intensity in column 3.
        ElementConverterA(conv_buf, m_structHKVer7.LightLuxIntensity, data_direction, data_element_size)
        ElementConverterA(conv_buf, m_structHKVer7.LightLuxTarget, data_direction, data_element_size)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' The four columns are the label, the relay state, the target level and the current level,
        ' matching the cells each conversion routine writes per row.
        Me.m_intTableTotalColumns = 4
        Select Case Me.Table_Version
            Case 0 To 3

                Me.m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Virtual) 'INTOTAL_LIGHT_MODULES

            Case Else

                Dim strLight As String
                If m_enumPlatinumType = ControllerType.PLATINUM_PRO Then
                    strLight = "Light"
                Else
                    strLight = "LightDimmer"
                End If

                Me.m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup(strLight, TypeOfIO.Virtual)
                ' The extra row is filled in by ConvertDataFromStructureToDataTable7, which writes
                ' the lux values just after the last light row.
                If m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.Input) Then
                    Me.m_intTableTotalRows += 1
                End If
        End Select


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Select Case Me.Table_Version
            Case 0 To 2
                Me.ConvertDataFromStructureToDataTable1(dg_table)

            Case 3
                Me.ConvertDataFromStructureToDataTable3(dg_table)

            Case 4 To 6
                Me.ConvertDataFromStructureToDataTable5(dg_table)

            Case Else
                Me.ConvertDataFromStructureToDataTable7(dg_table)
        End Select


    End Sub

    ''' <summary>
    ''' Row i reads struct index i + 1 because the copy routines fill from index 1. A byte of
    ''' &amp;HFF shows as "---". Otherwise a target of 75 shows as "75%" and the relay goes through
    ''' LANG_KEY_ON_OFF.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To Me.m_strListLightMultiLang.Count - 1
            dg_table(i, 0) = Me.m_strListLightMultiLang(i)

            dg_table(i, 1) = IIf(m_structHK.LightRelay(i + 1) = &HFF, "---", LANG_KEY_ON_OFF(m_structHK.LightRelay(i + 1)))
            dg_table(i, 2) = IIf(m_structHK.LightTarget(i + 1) = &HFF, "---", CStr(m_structHK.LightTarget(i + 1)) & "%")
            dg_table(i, 3) = IIf(m_structHK.LightCurrent(i + 1) = &HFF, "---", CStr(m_structHK.LightCurrent(i + 1)) & "%")
        Next

    End Sub

    ''' <summary>
    ''' Same mapping as the version 1 routine, reading the version 3 struct. LightTable has no cell
    ''' here.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable3(ByRef dg_table As datagridTable)
        For i As Integer = 0 To Me.m_strListLightMultiLang.Count - 1
            dg_table(i, 0) = Me.m_strListLightMultiLang(i)

            dg_table(i, 1) = IIf(Me.m_structHKVer3.LightRelay(i + 1) = &HFF, "---", LANG_KEY_ON_OFF(Me.m_structHKVer3.LightRelay(i + 1)))
            dg_table(i, 2) = IIf(Me.m_structHKVer3.LightTarget(i + 1) = &HFF, "---", CStr(Me.m_structHKVer3.LightTarget(i + 1)) & "%")
            dg_table(i, 3) = IIf(Me.m_structHKVer3.LightCurrent(i + 1) = &HFF, "---", CStr(Me.m_structHKVer3.LightCurrent(i + 1)) & "%")
        Next

    End Sub

    Public Sub ConvertDataFromStructureToDataTable5(ByRef dg_table As datagridTable)
        Dim strLight As String
        If m_enumPlatinumType = ControllerType.PLATINUM_PRO Then
            strLight = "Light"
        Else
            strLight = "LightDimmer"
        End If

        ' This count uses the same platform rule that sized the label list, and it decides both
        ' the blank cells and the right-aligned slot offset below.
        Dim TotalDevices As Short = m_objDevicesGroupsManager.MaxDevicesInGroup(strLight, TypeOfIO.Virtual)
        Try

            For i As Integer = 0 To Me.m_strListLightMultiLang.Count - 1
                dg_table(i, 0) = Me.m_strListLightMultiLang(i)


                ' On a Light controller, rows past the device count get a blank relay cell. On a
                ' LightDimmer controller, the target and current cells are blanked instead.
                If strLight = "Light" AndAlso i >= TotalDevices Then
                    dg_table(i, 1) = ""
                Else
                    If Me.m_structHKVer5.LightRelay(i + 1) = &HFF Then
                        dg_table(i, 1) = "---"
                    Else
                        dg_table(i, 1) = LANG_KEY_ON_OFF(Me.m_structHKVer5.LightRelay(i + 1))
                    End If
                End If

                If strLight = "LightDimmer" AndAlso i >= TotalDevices Then
                    dg_table(i, 2) = ""
                    dg_table(i, 3) = ""
                Else
                    ' Target and current are read right-aligned in the slot array the struct
                    ' was built with, so the last row always maps to its last slot. With ten
                    ' slots and TotalDevices = 4, row 0 reads slot 7 and row 3 reads slot 10.
                    ' Changing the slot count the struct was built with moves every row.
                    Dim LastSlot As Integer = UBound(Me.m_structHKVer5.LightTarget)
                    dg_table(i, 2) = IIf(Me.m_structHKVer5.LightTarget(LastSlot - TotalDevices + 1 + i) = &HFF, "---", CStr(Me.m_structHKVer5.LightTarget(LastSlot - TotalDevices + 1 + i)) & "%")
                    dg_table(i, 3) = IIf(Me.m_structHKVer5.LightCurrent(LastSlot - TotalDevices + 1 + i) = &HFF, "---", CStr(Me.m_structHKVer5.LightCurrent(LastSlot - TotalDevices + 1 + i)) & "%")
                End If
            Next

        Catch ex As Exception
            ' An exception stops the loop and is only logged, so rows written before it stay in
            ' the grid and the rest are left as they were.
            Utilities.WriteErrorToFile("HK_LightBaseNew", "ConvertDataFromStructureToDataTable5", 0, 0, ex.Message)
        End Try

    End Sub

    Public Sub ConvertDataFromStructureToDataTable7(ByRef dg_table As datagridTable)
        Dim strLight As String
        If m_enumPlatinumType = ControllerType.PLATINUM_PRO Then
            strLight = "Light"
        Else
            strLight = "LightDimmer"
        End If
        ' i keeps the index of the last light row written, as a Byte, so the lux row can be placed
        ' just after it.
        Dim i As Byte

        Dim TotalDevices As Short = m_objDevicesGroupsManager.MaxDevicesInGroup(strLight, TypeOfIO.Virtual)

        Try

            For j As Integer = 0 To Me.m_strListLightMultiLang.Count - 1
                dg_table(j, 0) = Me.m_strListLightMultiLang(j)
                If strLight = "Light" AndAlso j >= TotalDevices Then
                    dg_table(j, 1) = ""
                Else
                    If Me.m_structHKVer7.LightRelay(j + 1) = &HFF Then
                        dg_table(j, 1) = "---"
                    Else
                        dg_table(j, 1) = LANG_KEY_ON_OFF(Me.m_structHKVer7.LightRelay(j + 1))
                    End If
                End If


                If strLight = "LightDimmer" AndAlso j >= TotalDevices Then
                    dg_table(j, 2) = ""
                    dg_table(j, 3) = ""
                Else
                    ' Reads right-aligned in the fixed ten slots, as version 5 does. With
                    ' TotalDevices = 4, row 0 reads slot 7 and row 3 reads slot 10.
                    dg_table(j, 2) = IIf(Me.m_structHKVer7.LightTarget(TOTAL_LIGHT_COMM - TotalDevices + 1 + j) = &HFF, "---", CStr(Me.m_structHKVer7.LightTarget(TOTAL_LIGHT_COMM - TotalDevices + 1 + j)) & "%")
                    dg_table(j, 3) = IIf(Me.m_structHKVer7.LightCurrent(TOTAL_LIGHT_COMM - TotalDevices + 1 + j) = &HFF, "---", CStr(Me.m_structHKVer7.LightCurrent(TOTAL_LIGHT_COMM - TotalDevices + 1 + j)) & "%")
                End If
                i = CByte(j)
            Next

            ' With six light rows, j ends at 5, so the lux row is row 6. That is the extra row
            ' SetRowsAndColsNum counts when the lux sensor input is connected.
            If m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.Input) Then
                dg_table(i + 1, 0) = "Light Lux"
                dg_table(i + 1, 1) = "---"
                dg_table(i + 1, 2) = Me.m_structHKVer7.LightLuxTarget
                dg_table(i + 1, 3) = Me.m_structHKVer7.LightLuxIntensity
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_LightBaseNew", "ConvertDataFromStructureToDataTable5", 0, 0, ex.Message)
        End Try
    End Sub
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)


        ' Writes the global flags into cells of the form (0, column, -1). Versions 0 to 3 write
        ' the three on/off flags, and versions 4 and later add LightTable through
        ' LANG_KEY_FEED_NO_FEED.
        Select Case Me.Table_Version
            Case 0 To 2
                dg_table(0, 0, -1) = LANG_KEY_ON_OFF(Me.m_structHK.SignalLight)
                dg_table(0, 1, -1) = LANG_KEY_ON_OFF(Me.m_structHK.LightSpike)
                dg_table(0, 2, -1) = LANG_KEY_ON_OFF(Me.m_structHK.NaturalLight)
            Case 3
                dg_table(0, 0, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer3.SignalLight)
                dg_table(0, 1, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer3.LightSpike)
                dg_table(0, 2, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer3.NaturalLight)


            Case 4 To 6


                dg_table(0, 0, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer5.SignalLight)
                dg_table(0, 1, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer5.LightSpike)
                dg_table(0, 2, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer5.NaturalLight)
                dg_table(0, 3, -1) = LANG_KEY_FEED_NO_FEED(Me.m_structHKVer5.LightTable)

            Case Else
                dg_table(0, 0, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer7.SignalLight)
                dg_table(0, 1, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer7.LightSpike)
                dg_table(0, 2, -1) = LANG_KEY_ON_OFF(Me.m_structHKVer7.NaturalLight)
                dg_table(0, 3, -1) = LANG_KEY_FEED_NO_FEED(Me.m_structHKVer7.LightTable)

        End Select

        ' Called after all flag cells are written, so the base help array is built from the filled
        ' grid.
        MyBase.UpdateHelpArray(dg_table)

    End Sub

#End Region
End Class
