' Holds the cool-pad parameter set in versioned data objects and moves it between three forms: the
' conv_buf buffer, a two-column name/value grid, and the objects themselves. InitializeTable must
' run first, because it picks the data object for Table_Version that the copy, grid and property
' code reads or casts. CopyData moves fields to or from conv_buf in a fixed per-version order;
' InsertDataToTableRows and ConvertDataFromStructureToDataTable fill the grid; CheckValidation
' range-checks one edited cell; UpdateStruct and UpdateStructFromDataTable write grid values back.
' Minimum vent mode shows more rows, and past version 3 the CoolRamping setting swaps the band
' rows for ramping rows.
Imports DalnoMex
Public Class Sys_CoolPad
    Inherits cPlatinumProTable

#Region "Collections in the table MetaData"
    ''' <summary>
    ''' Declared as the base class, but for versions 2 and up InitializeTable puts a
    ''' Sys_CoolPad_Struct_Ver2 or Ver3 instance here. The per-pad array is reached only by casting
    ''' to that exact type, so the version and the instance type must agree.
    ''' </summary>
    Public m_structCoolPad As Sys_CoolPad_Struct   'The Table Date Struct
    ''' <summary>
    ''' Created in InitializeTable only for Table_Version values other than 1, 2 and 3. For those
    ''' three versions nothing here creates it, so the Ramping properties and CopyDataVer4 would
    ''' dereference Nothing.
    ''' </summary>
    Public m_structCoolPadRamping As Sys_CoolPad_Ramping

    'Class Initialization for Table Attributes on Creating New Table
    Public Sub New()
        ' The constructor only sets base attributes; both data objects stay Nothing until
        ' InitializeTable runs, so no property, copy or grid method may be called before then.
        m_intTableCommandID = 106
        _ShowColumnsHeader = False
        m_strTableName = "" 'The Table Name Multilingual 
    End Sub

#End Region

#Region "Properties Table Variables"

    ''' <summary>
    ''' The four CoolMinLevelPad properties index the version 2 per-pad array (indices 0 to 3). Each
    ''' accessor converts m_structCoolPad to Sys_CoolPad_Struct_Ver2; if the object is a Ver3 or
    ''' version 1 instance, that narrowing conversion throws InvalidCastException, so these belong
    ''' to Table_Version 2 only.
    ''' </summary>
    Public Property CoolMinLevelPad1 As Byte
        Get
            ' The implicit conversion copies only the reference, not the object, so reading
            ' through version_struct sees the current values.
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(0)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            ' Assigning an array element through the local reference changes the shared object, so
            ' the value set here is what CopyDataVer2 later hands to ElementConverterA.
            version_struct.Cool_Min_Level_Pad(0) = value
        End Set
    End Property

    Public Property CoolMinLevelPad2 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(1)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(1) = value
        End Set
    End Property

    Public Property CoolMinLevelPad3 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(2)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(2) = value
        End Set
    End Property

    Public Property CoolMinLevelPad4 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(3)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver2 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(3) = value
        End Set
    End Property

    ''' <summary>
    ''' The six CoolMinLevelPadVer3 properties do the same for the Sys_CoolPad_Struct_Ver3 array
    ''' (indices 0 to 5). They are the ones to use for version 3 and for every Case Else version,
    ''' since InitializeTable creates a Ver3 object in both cases; a Ver2 or version 1 object makes
    ''' the conversion throw.
    ''' </summary>
    Public Property CoolMinLevelPadVer3_1 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(0)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(0) = value
        End Set
    End Property

    Public Property CoolMinLevelPadVer3_2 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(1)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(1) = value
        End Set
    End Property

    Public Property CoolMinLevelPadVer3_3 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(2)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(2) = value
        End Set
    End Property

    Public Property CoolMinLevelPadVer3_4 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(3)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(3) = value
        End Set
    End Property

    ''' <summary>
    ''' Indices 4 and 5 exist only in the Ver3 array; the Ver2 array stops at index 3, so there is
    ''' no version 2 counterpart for pads 5 and 6.
    ''' </summary>
    Public Property CoolMinLevelPadVer3_5 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(4)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(4) = value
        End Set
    End Property

    Public Property CoolMinLevelPadVer3_6 As Byte
        Get
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            Return version_struct.Cool_Min_Level_Pad(5)
        End Get
        Set(ByVal value As Byte)
            Dim version_struct As Sys_CoolPad_Struct_Ver3 = m_structCoolPad
            version_struct.Cool_Min_Level_Pad(5) = value
        End Set
    End Property

    ''' <summary>
    ''' The properties from here to CoolFlushDuration map straight onto fields of
    ''' Sys_CoolPad_Struct, which every version's object inherits, so they work for any version once
    ''' InitializeTable has run.
    ''' </summary>
    Public Property CoolPadDiff As Single
        Get
            Return m_structCoolPad.Cool_PadDiff
        End Get
        Set(ByVal value As Single)
            m_structCoolPad.Cool_PadDiff = value
        End Set
    End Property

    Public Property CoolHumHyst As Single
        Get
            Return m_structCoolPad.Cool_Hum_Hyst
        End Get
        Set(ByVal value As Single)
            m_structCoolPad.Cool_Hum_Hyst = value
        End Set
    End Property

    Public Property CoolTempHyst As Single
        Get
            Return m_structCoolPad.Cool_Temp_Hyst
        End Get
        Set(ByVal value As Single)
            m_structCoolPad.Cool_Temp_Hyst = value
        End Set
    End Property

    ''' <summary>
    ''' Cool_Flush_Time holds the numeric form produced by Utilities.FromTimeToNum; the grid shows
    ''' it through Utilities.FromNumToTime, and the Short cast on the way in throws
    ''' OverflowException if the number lies outside -32768 to 32767.
    ''' </summary>
    Public Property CoolFlushTime As Short
        Get
            Return m_structCoolPad.Cool_Flush_Time
        End Get
        Set(ByVal value As Short)
            m_structCoolPad.Cool_Flush_Time = value
        End Set
    End Property

    ''' <summary>
    ''' Cool_Min_Level is part of the version 1 buffer layout and grid only; later versions keep the
    ''' inherited field but use the per-pad array instead.
    ''' </summary>
    Public Property CoolMinLevel As Byte
        Get
            Return m_structCoolPad.Cool_Min_Level
        End Get
        Set(ByVal value As Byte)
            m_structCoolPad.Cool_Min_Level = value
        End Set
    End Property

    Public Property CoolFlushDuration As Byte
        Get
            Return m_structCoolPad.Cool_Flush_Duration
        End Get
        Set(ByVal value As Byte)
            m_structCoolPad.Cool_Flush_Duration = value
        End Set
    End Property


    ''' <summary>
    ''' The five Ramping properties read and write m_structCoolPadRamping, which exists only when
    ''' InitializeTable took its Case Else. In this class they are used only in Case Else branches
    ''' where CoolRamping is not 0.
    ''' </summary>
    Public Property RampingTempRange As Single
        Get
            Return m_structCoolPadRamping.CoolTempRange
        End Get
        Set(ByVal value As Single)
            m_structCoolPadRamping.CoolTempRange = value
        End Set
    End Property

    ''' <summary>
    ''' RampingFromTime and RampingTillTime hold the numeric time form: they pass through
    ''' Utilities.FromTimeToNum when stored and Utilities.FromNumToTime when shown, exactly like
    ''' CoolFlushTime.
    ''' </summary>
    Public Property RampingFromTime As Short
        Get
            Return m_structCoolPadRamping.CoolFromTime
        End Get
        Set(ByVal value As Short)
            m_structCoolPadRamping.CoolFromTime = value
        End Set
    End Property

    Public Property RampingTillTime As Short
        Get
            Return m_structCoolPadRamping.CoolTillTime
        End Get
        Set(ByVal value As Short)
            m_structCoolPadRamping.CoolTillTime = value
        End Set
    End Property

    Public Property RampingHumidityStop As Byte
        Get
            Return m_structCoolPadRamping.CoolHumidityStop
        End Get
        Set(ByVal value As Byte)
            m_structCoolPadRamping.CoolHumidityStop = value
        End Set
    End Property

    Public Property RampingHumBand As Byte
        Get
            Return m_structCoolPadRamping.CoolHumBand
        End Get
        Set(ByVal value As Byte)
            m_structCoolPadRamping.CoolHumBand = value
        End Set
    End Property

#End Region

#Region "Initialize and Copy Table"
    ''' <summary>
    ''' Each call creates fresh data objects whose numeric fields and pad arrays start at zero, so
    ''' any values held before are dropped. Reading from the buffer or the grid must come after this
    ''' call.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Table_Version
            Case 1
                m_structCoolPad = New Sys_CoolPad_Struct()
            Case 2
                m_structCoolPad = New Sys_CoolPad_Struct_Ver2()
            Case 3
                m_structCoolPad = New Sys_CoolPad_Struct_Ver3()
            ' Any version outside 1 to 3 gets the six-pad object plus the ramping object.
            ' CopyData, UpdateStruct and the grid code send these same versions to their Ver4
            ' routines, which rely on both objects.
            Case Else
                m_structCoolPad = New Sys_CoolPad_Struct_Ver3()
                m_structCoolPadRamping = New Sys_CoolPad_Ramping
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches by Table_Version to the layout routine that matches the object InitializeTable
    ''' created. The version must not change between the two calls, or the DirectCast inside the
    ''' chosen routine throws InvalidCastException or the ramping object is missing.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case 3
                CopyDataVer3(data_direction)
            Case Else
                CopyDataVer4(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Version 1 layout: Byte, Byte, Short and three Singles, 16 bytes by type size, in exactly
    ''' this order. The same call list runs whatever data_direction holds, so a field added or moved
    ''' here changes the layout in both directions at once.
    ''' </summary>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        ' index starts at 1 and is shared by every call below; it is never reset between fields,
        ' so the order of the calls is the order of the fields in conv_buf.
        Dim index As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Duration, data_direction, index)      ' CoolFlushDuration in byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Min_Level, data_direction, index)      ' CoolMinOpenVent in byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Time, data_direction, index)      ' CoolFlushTime in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Temp_Hyst, data_direction, index)      ' CoolTempHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Hum_Hyst, data_direction, index)      ' CoolHumHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_PadDiff, data_direction, index)      ' CoolPadDiff in Single
    End Sub

    ''' <summary>
    ''' Version 2 layout: flush duration, the four pad levels, one spare byte, then flush time and
    ''' the three Singles; by type size that is 1 + 4 + 1 + 2 + 12 = 20 bytes. Cool_Min_Level is not
    ''' part of this layout.
    ''' </summary>
    Private Sub CopyDataVer2(data_direction As DataDirection)
        Dim index As Integer = 1
        ' spare_byte is a local that the language sets to 0; it only occupies its slot in the
        ' sequence, and whatever is read into it is discarded when the routine ends.
        Dim spare_byte As Byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Duration, data_direction, index)      ' CoolFlushDuration in byte
        ' DirectCast throws InvalidCastException unless InitializeTable built a
        ' Sys_CoolPad_Struct_Ver2, which ties this routine to version 2.
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(0), data_direction, index)      ' CoolMinOpenVentPad1 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(1), data_direction, index)      ' CoolMinOpenVentPad2 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(2), data_direction, index)      ' CoolMinOpenVentPad3 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(3), data_direction, index)      ' CoolMinOpenVentPad4 in byte
        Utilities.ElementConverterA(conv_buf, spare_byte, data_direction, index)      ' Spare in byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Time, data_direction, index)      ' CoolFlushTime in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Temp_Hyst, data_direction, index)      ' CoolTempHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Hum_Hyst, data_direction, index)      ' CoolHumHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_PadDiff, data_direction, index)      ' CoolPadDiff in Single
    End Sub

    ''' <summary>
    ''' Version 3 layout: duration, six pad levels, a spare byte, flush time, a spare Short, then
    ''' the three Singles: 1 + 6 + 1 + 2 + 2 + 12 = 24 bytes by type size.
    ''' </summary>
    Private Sub CopyDataVer3(data_direction As DataDirection)
        Dim index As Integer = 1
        Dim spare_byte As Byte
        Dim spare_short As Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Duration, data_direction, index)      ' CoolFlushDuration in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0), data_direction, index)      ' CoolMinOpenVentPad1 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1), data_direction, index)      ' CoolMinOpenVentPad2 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2), data_direction, index)      ' CoolMinOpenVentPad3 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3), data_direction, index)      ' CoolMinOpenVentPad4 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4), data_direction, index)      ' CoolMinOpenVentPad5 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5), data_direction, index)      ' CoolMinOpenVentPad6 in byte
        Utilities.ElementConverterA(conv_buf, spare_byte, data_direction, index)      ' Spare in byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Time, data_direction, index)      ' CoolFlushTime in Short
        ' Like spare_byte, this local only occupies its slot between flush time and the Singles;
        ' dropping it would pair every later field with a different place in the sequence.
        Utilities.ElementConverterA(conv_buf, spare_short, data_direction, index)      ' Spare in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Temp_Hyst, data_direction, index)      ' CoolTempHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Hum_Hyst, data_direction, index)      ' CoolHumHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_PadDiff, data_direction, index)      ' CoolPadDiff in Single
    End Sub

    ''' <summary>
    ''' Case Else layout: the version 3 sequence unchanged, followed by the ramping fields, 24 + 2 +
    ''' 2 + 4 + 1 + 1 = 34 bytes by type size. It casts to Sys_CoolPad_Struct_Ver3 and also needs
    ''' m_structCoolPadRamping, both created by InitializeTable's Case Else.
    ''' </summary>
    Private Sub CopyDataVer4(data_direction As DataDirection)
        Dim index As Integer = 1
        Dim spare_byte As Byte
        Dim spare_short As Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Duration, data_direction, index)      ' CoolFlushDuration in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0), data_direction, index)      ' CoolMinOpenVentPad1 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1), data_direction, index)      ' CoolMinOpenVentPad2 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2), data_direction, index)      ' CoolMinOpenVentPad3 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3), data_direction, index)      ' CoolMinOpenVentPad4 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4), data_direction, index)      ' CoolMinOpenVentPad5 in byte
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5), data_direction, index)      ' CoolMinOpenVentPad6 in byte
        Utilities.ElementConverterA(conv_buf, spare_byte, data_direction, index)      ' Spare in byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Flush_Time, data_direction, index)      ' CoolFlushTime in Short
        Utilities.ElementConverterA(conv_buf, spare_short, data_direction, index)      ' Spare in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Temp_Hyst, data_direction, index)      ' CoolTempHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_Hum_Hyst, data_direction, index)      ' CoolHumHyst in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPad.Cool_PadDiff, data_direction, index)      ' CoolPadDiff in Single

        ' The ramping block is appended after CoolPadDiff. Everything above it repeats
        ' CopyDataVer3 line for line, so a change to the common part must be made in both routines
        ' to keep the shared prefix identical.
        Utilities.ElementConverterA(conv_buf, m_structCoolPadRamping.CoolFromTime, data_direction, index)      ' CoolFromTime in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPadRamping.CoolTillTime, data_direction, index)      ' CoolTillTime in Short
        Utilities.ElementConverterA(conv_buf, m_structCoolPadRamping.CoolTempRange, data_direction, index)      ' CoolTempRange in Single
        Utilities.ElementConverterA(conv_buf, m_structCoolPadRamping.CoolHumidityStop, data_direction, index)      ' CoolHumidityStop in Byte
        Utilities.ElementConverterA(conv_buf, m_structCoolPadRamping.CoolHumBand, data_direction, index)      ' CoolHumBand in Byte
    End Sub


#End Region

#Region "Set Rows And Columns"
    ''' <summary>
    ''' Sets the grid size to the number of rows each fill routine writes: in minimum vent mode 6, 9
    ''' and 11 for versions 1 to 3, and 11 or 14 in Case Else depending on CoolRamping; otherwise 3,
    ''' or 7 with ramping.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            Select Case Table_Version
                Case 1
                    m_intTableTotalRows = 6
                Case 2
                    m_intTableTotalRows = 9
                Case 3
                    m_intTableTotalRows = 11
                Case Else
                    ' CoolRamping of 0 means no ramping rows; any other value switches to the
                    ' larger count. Example: minimum mode with ramping gives 14 = 5 ramping rows +
                    ' pad difference + 6 pad levels + flush time + flush duration.
                    If m_objProgramSetup.CoolRamping = 0 Then
                        m_intTableTotalRows = 11
                    Else
                        m_intTableTotalRows = 14
                    End If
            End Select
        Else
            ' Outside minimum vent mode only humidity band, flush time and flush duration appear
            ' (3 rows); with ramping the 5 ramping rows replace the humidity band, giving 5 + 2 =
            ' 7.
            Select Case Table_Version
                Case 1 To 3
                    m_intTableTotalRows = 3
                Case Else
                    If m_objProgramSetup.CoolRamping = 0 Then
                        m_intTableTotalRows = 3
                    Else
                        m_intTableTotalRows = 7
                    End If
            End Select

        End If
        ' Every version and mode uses two columns: the row name in column 0 and its value in
        ' column 1.
        m_intTableTotalColumns = 2
    End Sub
#End Region

#Region "Convert data from Table to DataGrid"

    'Convert Data from Structure To DataTable
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' Chooses the fill routine for the version. Each routine already calls UpdateHelpArray at
        ' its end, and it is called once more after the Select, when the grid holds its final
        ' values.
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
            Case 3
                UpdateDataGridVer3(dg_table)
            Case Else
                UpdateDataGridVer4(dg_table)
        End Select
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Version 1 fills both columns by position: it writes the row names into column 0 and the
    ''' values into column 1. The row order must agree with the counts from SetRowsAndColsNum, 6
    ''' rows in minimum mode and 3 otherwise.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            dg_table(0, 0, -1) = "SysPar_CoolPad_TempBand"
            dg_table(1, 0, -1) = "SysPar_CoolPad_HumBand"
            dg_table(2, 0, -1) = "SysPar_CoolPad_FlushCoolPadAt"
            dg_table(3, 0, -1) = "SysPar_CoolPad_CoolPadFlashDur"
            dg_table(4, 0, -1) = "SysPar_CoolPad_DifBetCoolPadsStage"
            dg_table(5, 0, -1) = "SysPar_CoolPad_MinLvlEnableOper1"

            ' Temperature band and pad difference pass through DiffToView for display;
            ' UpdateStructVer1 reverses this with DiffToTransmit, so the two conversions must stay
            ' paired.
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_Temp_Hyst), 0, 1)
            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 1, 1)
            ' Flush time is stored as a number and shown as text through Utilities.FromNumToTime;
            ' UpdateStructVer1 reads it back through Utilities.FromTimeToNum.
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 2, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 3, 1)
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_PadDiff), 4, 1)
            dg_table.AddData(m_structCoolPad.Cool_Min_Level, 5, 1)

        Else
            ' Outside minimum mode only three rows exist, so the shared settings move up to rows 0
            ' to 2 and temperature band, pad difference and minimum level are not shown.
            dg_table(0, 0, -1) = "SysPar_CoolPad_HumBand"
            dg_table(1, 0, -1) = "SysPar_CoolPad_FlushCoolPadAt"
            dg_table(2, 0, -1) = "SysPar_CoolPad_CoolPadFlashDur"

            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 0, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 1, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 2, 1)
        End If
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' In minimum mode versions 2 and up write only column 1, by position. The names in column 0
    ''' must already be there in the order InsertDataToTableRows adds them: temperature band,
    ''' humidity band, pad difference, pad levels, flush time, duration.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_Temp_Hyst), 0, 1)
            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 1, 1)
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_PadDiff), 2, 1)
            ' Rows 3 to 6 take pad levels 1 to 4 from the version 2 array; a Ver3 object here
            ' would make DirectCast throw.
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(0), 3, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(1), 4, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(2), 5, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(3), 6, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 7, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 8, 1)
        Else
            ' Outside minimum mode the names are written here as well, in rows 0 to 2, the same as
            ' version 1.
            dg_table(0, 0, -1) = "SysPar_CoolPad_HumBand"
            dg_table(1, 0, -1) = "SysPar_CoolPad_FlushCoolPadAt"
            dg_table(2, 0, -1) = "SysPar_CoolPad_CoolPadFlashDur"

            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 0, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 1, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 2, 1)
        End If
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Same as version 2 but with six pad levels in rows 3 to 8, which pushes flush time to row 9
    ''' and duration to row 10, giving the 11 rows SetRowsAndColsNum counts.
    ''' </summary>
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_Temp_Hyst), 0, 1)
            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 1, 1)
            dg_table.AddData(DiffToView(m_structCoolPad.Cool_PadDiff), 2, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0), 3, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1), 4, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2), 5, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3), 6, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4), 7, 1)
            dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5), 8, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 9, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 10, 1)
        Else
            dg_table(0, 0, -1) = "SysPar_CoolPad_HumBand"
            dg_table(1, 0, -1) = "SysPar_CoolPad_FlushCoolPadAt"
            dg_table(2, 0, -1) = "SysPar_CoolPad_CoolPadFlashDur"

            dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 0, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 1, 1)
            dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 2, 1)
        End If
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Case Else fill: without ramping it matches version 3; with ramping the five ramping values
    ''' take rows 0 to 4 and the temperature and humidity band rows are left out, so every later row
    ''' shifts.
    ''' </summary>
    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            If m_objProgramSetup.CoolRamping = 0 Then
                dg_table.AddData(DiffToView(m_structCoolPad.Cool_Temp_Hyst), 0, 1)
                dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 1, 1)
                dg_table.AddData(DiffToView(m_structCoolPad.Cool_PadDiff), 2, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0), 3, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1), 4, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2), 5, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3), 6, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4), 7, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5), 8, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 9, 1)
                dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 10, 1)
            Else
                ' Ramping layout in minimum mode: from time, till time, temperature range,
                ' humidity stop and ramping humidity band in rows 0 to 4, then pad difference at
                ' 5, pad levels at 6 to 11, flush time at 12 and duration at 13, which is the 14
                ' rows counted.
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPadRamping.CoolFromTime), 0, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPadRamping.CoolTillTime), 1, 1)
                dg_table.AddData(DiffToView(m_structCoolPadRamping.CoolTempRange), 2, 1)
                dg_table.AddData(m_structCoolPadRamping.CoolHumidityStop, 3, 1)
                dg_table.AddData(m_structCoolPadRamping.CoolHumBand, 4, 1)
                dg_table.AddData(DiffToView(m_structCoolPad.Cool_PadDiff), 5, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0), 6, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1), 7, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2), 8, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3), 9, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4), 10, 1)
                dg_table.AddData(DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5), 11, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 12, 1)
                dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 13, 1)
            End If

        Else
            ' Outside minimum mode without ramping the names are written too, giving the same
            ' three rows as versions 1 to 3.
            If m_objProgramSetup.CoolRamping = 0 Then
                dg_table(0, 0, -1) = "SysPar_CoolPad_HumBand"
                dg_table(1, 0, -1) = "SysPar_CoolPad_FlushCoolPadAt"
                dg_table(2, 0, -1) = "SysPar_CoolPad_CoolPadFlashDur"

                dg_table.AddData(m_structCoolPad.Cool_Hum_Hyst, 0, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 1, 1)
                dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 2, 1)
            Else

                ' With ramping outside minimum mode only column 1 is written: the five ramping
                ' values, then flush time at row 5 and duration at row 6, seven rows in all.
                ' Column 0 names come from InsertDataToTableRows.
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPadRamping.CoolFromTime), 0, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPadRamping.CoolTillTime), 1, 1)
                dg_table.AddData(DiffToView(m_structCoolPadRamping.CoolTempRange), 2, 1)
                dg_table.AddData(m_structCoolPadRamping.CoolHumidityStop, 3, 1)
                dg_table.AddData(m_structCoolPadRamping.CoolHumBand, 4, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structCoolPad.Cool_Flush_Time), 5, 1)
                dg_table.AddData(m_structCoolPad.Cool_Flush_Duration, 6, 1)

            End If

        End If


        UpdateHelpArray(dg_table)
    End Sub

#End Region

#Region "Update Structure and Members"

    ''' <summary>
    ''' Dispatches to the per-version routine that copies grid values back into the data objects.
    ''' AbortTransmit is never assigned here, so the caller's variable keeps the value it passed in.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table)
            Case 2
                UpdateStructVer2(dg_table)
            Case 3
                UpdateStructVer3(dg_table)
            Case Else
                UpdateStructVer4(dg_table)
        End Select
    End Sub

    ''' <summary>
    ''' Version 1 reads by position, so it depends on the rows being in the order UpdateDataGridVer1
    ''' wrote them. A cell whose content cannot convert makes CType throw, and a Byte value outside
    ''' 0 to 255 throws OverflowException.
    ''' </summary>
    Private Sub UpdateStructVer1(dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            ' Temperature band and pad difference go through DiffToTransmit, the reverse of the
            ' DiffToView used when the grid was filled.
            m_structCoolPad.Cool_Temp_Hyst = DiffToTransmit(CType(dg_table(0, 1, -1), Single))
            m_structCoolPad.Cool_Hum_Hyst = CType(dg_table(1, 1, -1), Single)
            ' The cell text goes through Utilities.FromTimeToNum and the result is narrowed to
            ' Short; a number outside -32768 to 32767 throws OverflowException.
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(dg_table(2, 1, -1), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(dg_table(3, 1, -1), Byte)
            m_structCoolPad.Cool_PadDiff = DiffToTransmit(CType(dg_table(4, 1, -1), Single))
            m_structCoolPad.Cool_Min_Level = CType(dg_table(5, 1, -1), Byte)
        Else
            ' Outside minimum mode the three rows are humidity band, flush time and duration in
            ' rows 0 to 2; temperature band, pad difference and minimum level keep their previous
            ' values.
            m_structCoolPad.Cool_Hum_Hyst = CType(dg_table(0, 1, -1), Single)
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(dg_table(1, 1, -1), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(dg_table(2, 1, -1), Byte)
        End If
    End Sub

    ''' <summary>
    ''' Version 2 minimum mode looks each value up by its row name through
    ''' Utilities.GetValueFromGridByName instead of by row index, while the other vent mode still
    ''' reads rows 0 to 2 by position.
    ''' </summary>
    Private Sub UpdateStructVer2(dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            m_structCoolPad.Cool_Temp_Hyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
            m_structCoolPad.Cool_Hum_Hyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
            m_structCoolPad.Cool_PadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
            ' Each pad level is written into the version 2 array through DirectCast, which changes
            ' the shared object; the row names run 1 to 4 while the array indices run 0 to 3.
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(0) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(1) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(2) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver2).Cool_Min_Level_Pad(3) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
        Else
            m_structCoolPad.Cool_Hum_Hyst = CType(dg_table(0, 1, -1), Single)
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(dg_table(1, 1, -1), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(dg_table(2, 1, -1), Byte)
        End If
    End Sub

    ''' <summary>
    ''' Version 3 adds pad levels 5 and 6 to the version 2 reads, writing array indices 4 and 5 of
    ''' the Ver3 object.
    ''' </summary>
    Private Sub UpdateStructVer3(dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            m_structCoolPad.Cool_Temp_Hyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
            m_structCoolPad.Cool_Hum_Hyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
            m_structCoolPad.Cool_PadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
            DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
        Else
            m_structCoolPad.Cool_Hum_Hyst = CType(dg_table(0, 1, -1), Single)
            m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(dg_table(1, 1, -1), String)), Short)
            m_structCoolPad.Cool_Flush_Duration = CType(dg_table(2, 1, -1), Byte)
        End If
    End Sub

    ''' <summary>
    ''' Case Else reader, branching the same way as the grid was built. With CoolRamping 0 it reads
    ''' the version 3 names; otherwise it reads the ramping names and not the temperature or
    ''' humidity band, so those two fields keep their earlier values.
    ''' </summary>
    Private Sub UpdateStructVer4(dg_table As datagridTable)
        If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
            If m_objProgramSetup.CoolRamping = 0 Then
                m_structCoolPad.Cool_Temp_Hyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
                m_structCoolPad.Cool_Hum_Hyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
                m_structCoolPad.Cool_PadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)
                m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                m_structCoolPad.Cool_Flush_Duration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
            Else
                ' Ramping times pass through Utilities.FromTimeToNum and narrow to Short like
                ' flush time; the temperature range goes through DiffToTransmit like the other
                ' temperature differences.
                m_structCoolPadRamping.CoolFromTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_FromTime", 0), String)), Short)
                m_structCoolPadRamping.CoolTillTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TillTime", 0), String)), Short)
                m_structCoolPadRamping.CoolTempRange = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TempRange", 0), Single))
                ' HumidityStop and HumBand convert to Byte; CheckValidation limits them to 0 to
                ' 100 and 0 to 20, both inside the Byte range.
                m_structCoolPadRamping.CoolHumidityStop = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumidityStop", 0), Byte)
                m_structCoolPadRamping.CoolHumBand = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumBand", 0), Byte)

                m_structCoolPad.Cool_PadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(0) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(1) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(2) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(3) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(4) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
                DirectCast(m_structCoolPad, Sys_CoolPad_Struct_Ver3).Cool_Min_Level_Pad(5) = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)
                m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                m_structCoolPad.Cool_Flush_Duration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
            End If
        Else
            ' Without ramping outside minimum mode this reads rows 0 to 2 by position, the same as
            ' versions 1 to 3.
            If m_objProgramSetup.CoolRamping = 0 Then
                m_structCoolPad.Cool_Hum_Hyst = CType(dg_table(0, 1, -1), Single)
                m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(dg_table(1, 1, -1), String)), Short)
                m_structCoolPad.Cool_Flush_Duration = CType(dg_table(2, 1, -1), Byte)
            Else
                ' With ramping outside minimum mode only the ramping values, flush time and
                ' duration are read; pad difference and pad levels keep their earlier values.
                m_structCoolPadRamping.CoolFromTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_FromTime", 0), String)), Short)
                m_structCoolPadRamping.CoolTillTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TillTime", 0), String)), Short)
                m_structCoolPadRamping.CoolTempRange = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TempRange", 0), Single))
                m_structCoolPadRamping.CoolHumidityStop = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumidityStop", 0), Byte)
                m_structCoolPadRamping.CoolHumBand = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumBand", 0), Byte)

                m_structCoolPad.Cool_Flush_Time = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                m_structCoolPad.Cool_Flush_Duration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
            End If
        End If
    End Sub

#End Region

#Region "common functions for all tables"
        ''' <summary>
        ''' Returns the bounds for a row, chosen by the part of column 0 before the first '.'; for
        ''' example 'SysPar_CoolPad_TempBand.x' selects the TempBand case. Any other row gets 0 for
        ''' both bounds and an empty message.
        ''' </summary>
        Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
            ' The result object is reset before the Select; the matched cases replace it with a
            ' new object, which the next call then resets in turn.
            m_objNumricMinMaxValue.MaxValue = 0
            m_objNumricMinMaxValue.MinValue = 0
            m_objNumricMinMaxValue.Message = ""
            Select Case CStr(dt_table.Rows(row_num)(0)).Split(CType(".", Char))(0)
                Case "SysPar_CoolPad_TempBand"
                    m_objNumricMinMaxValue = GetTempBandBoundaries()
                Case "SysPar_CoolPad_DifBetCoolPadsStage"
                    m_objNumricMinMaxValue = GetDiffBetweenCoolPadStagesBoundaries()
                ' The ramping temperature range reuses the pad-difference bounds, 0 to 20 before
                ' DiffToView.
                Case "SysPar_CoolPadRamping_TempRange"
                    m_objNumricMinMaxValue = GetDiffBetweenCoolPadStagesBoundaries()
            End Select

            Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Temperature band bounds of 0.2 to 10.0, passed through DiffToView so they match the units
    ''' the grid shows. CheckValidation uses the same helper, so both checks stay in step.
    ''' </summary>
    Private Function GetTempBandBoundaries() As NumricMinMaxValueObject
        Return New NumricMinMaxValueObject With {.MinValue = DiffToView(0.2F), .MaxValue = DiffToView(10.0F)}
    End Function

    ''' <summary>
    ''' Bounds of 0 to 20 in display units, used for both the pad difference and the ramping
    ''' temperature range.
    ''' </summary>
    Private Function GetDiffBetweenCoolPadStagesBoundaries() As NumricMinMaxValueObject
        Return New NumricMinMaxValueObject With {.MinValue = DiffToView(0.0F), .MaxValue = DiffToView(20.0F)}
    End Function

    ''' <summary>
    ''' Checks one edited cell against the bounds for its row and returns the shared result object
    ''' carrying a copy of the table before the change. On success the copy and help_array get the
    ''' new value; on failure the error code and message key are set and the cell is put back.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        ' Working on a Copy leaves TableDataBeforeChange untouched; only the copy carries the
        ' accepted or restored value back to the caller.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERR
        m_objCheckValidationResult.ErrorMsg = ""
        ' The row key is column 0 up to the first '.', so a suffixed name still reaches its case.
        ' A key with no case below leaves both bounds at 0.
        Select Case CStr(TableDataBeforeChange.Rows(row_num)(0)).Split(CType(".", Char))(0)
            Case "SysPar_CoolPad_TempBand"
                Dim value_1 As NumricMinMaxValueObject = GetTempBandBoundaries()
                max_value = value_1.MaxValue
                min_value = value_1.MinValue
            Case "SysPar_CoolPad_HumBand"
                max_value = 10
                min_value = 1
            Case "SysPar_CoolPad_CoolPadFlashDur"
                max_value = 250
                min_value = 0
            ' The name without a number is the version 1 minimum-level row added by
            ' InsertDataToTableRows; it and all six numbered pad rows share the range 1 to 30.
            Case "SysPar_CoolPad_MinLvlEnableOper"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper1"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper2"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper3"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper4"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper5"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_MinLvlEnableOper6"
                max_value = 30
                min_value = 1
            Case "SysPar_CoolPad_DifBetCoolPadsStage"
                Dim value_1 As NumricMinMaxValueObject = GetDiffBetweenCoolPadStagesBoundaries()
                max_value = value_1.MaxValue
                min_value = value_1.MinValue
            Case "SysPar_CoolPadRamping_TempRange"
                Dim value_1 As NumricMinMaxValueObject = GetDiffBetweenCoolPadStagesBoundaries()
                max_value = value_1.MaxValue
                min_value = value_1.MinValue
            ' Time rows skip the range check: the typed text is accepted as is, stored in
            ' help_array and the copy, and returned with NO_ERR.
            Case "SysPar_CoolPad_FlushCoolPadAt", "SysPar_CoolPadRamping_FromTime", "SysPar_CoolPadRamping_TillTime"
                If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult
            Case "SysPar_CoolPadRamping_HumidityStop"
                max_value = 100
                min_value = 0
            Case "SysPar_CoolPadRamping_HumBand"
                max_value = 20
                min_value = 0
        End Select

        ' Utilities.CheckMinMaxValue compares the text with the bounds, which are either Integers
        ' set above or display-unit values from the helpers. On acceptance help_array records the
        ' value, so a later rejection in the same cell can restore it.
        If Utilities.CheckMinMaxValue(CType(value, Object), min_value, max_value) Then
            If help_array IsNot Nothing Then help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.LangKey_CheckValidMsg
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            ' Without help_array the copy already holds the value from before the change, so the
            ' cell ends up restored either way.
            If help_array IsNot Nothing Then m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' Removes metadata rows by name so they match the fields the version shows. Version 1 drops
    ''' pad levels 2 to 6, version 2 drops 5 and 6, version 4 drops either the ramping rows or the
    ''' two band rows depending on CoolRamping. Version 3 and any value not listed keep every row.
    ''' An exception is written to the error file and reported as False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Select Case Table_Version
                Case 1
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper2")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper3")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper4")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")
                Case 2
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")
                ' Both vent-mode branches remove the same names, so for version 4 only CoolRamping
                ' changes which rows go.
                Case 4
                    If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        If m_objProgramSetup.CoolRamping = 0 Then
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_FromTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TillTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TempRange")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumidityStop")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumBand")
                        Else
                            ' With ramping on, the temperature and humidity band rows go because
                            ' the ramping rows take their place in the grid.
                            RemoveRowMDTByFieldName("SysPar_CoolPad_TempBand")
                            RemoveRowMDTByFieldName("SysPar_CoolPad_HumBand")
                        End If
                    Else
                        If m_objProgramSetup.CoolRamping = 0 Then
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_FromTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TillTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TempRange")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumidityStop")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumBand")
                        Else
                            RemoveRowMDTByFieldName("SysPar_CoolPad_TempBand")
                            RemoveRowMDTByFieldName("SysPar_CoolPad_HumBand")
                        End If
                    End If
            End Select

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_CoolPad", "PrepareMDT", 0, 0, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the grid rows for the current version: for each setting it adds a row, puts the name
    ''' in column 0, and puts the formatted value in column 1 at the index
    ''' Utilities.increase(row_num) yields. row_num is ByRef, so the caller sees the position where
    ''' this table's rows end.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        With dg_table
            Select Case Table_Version
                Case 1
                    ' Vent mode here comes from m_objProgramSetup.VentMode, while the count, fill
                    ' and read routines use m_enumVentMode; the rows built here line up with
                    ' theirs only when both hold the same mode.
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_TempBand"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolTempHyst)
                    End If
                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                    ' '{0:0}' shows the humidity band as a whole number, so 2.6 appears as '3';
                    ' reading that cell back stores 3, not 2.6.
                    .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)

                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                    .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)

                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                    .Item(Utilities.increase(row_num), 1) = CoolFlushDuration

                    ' Unlike the temperature band row above, these two rows depend on
                    ' m_enumVentMode. The minimum-level row uses the name without a number, which
                    ' is the name UpdateStructFromDataTable reads for version 1.
                    If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_DifBetCoolPadsStage"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolPadDiff)

                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevel
                    End If
                Case 2
                    ' Versions 2 and 3 use the same order in minimum mode: temperature band,
                    ' humidity band, pad difference, pad levels, flush time, duration.
                    ' UpdateDataGridVer2 and Ver3 write values by these positions, so this order
                    ' cannot change alone.
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_TempBand"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolTempHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                        .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_DifBetCoolPadsStage"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolPadDiff)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper1"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPad1
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper2"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPad2
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper3"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPad3
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper4"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPad4
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                        .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                        .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                    Else
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                        .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                        .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                        .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                    End If
                Case 3
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_TempBand"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolTempHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                        .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_DifBetCoolPadsStage"
                        .Item(Utilities.increase(row_num), 1) = DiffToView(CoolPadDiff)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper1"
                        ' Version 3 reads pad levels through the Ver3 properties; the version 2
                        ' properties would throw on the Ver3 object.
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_1
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper2"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_2
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper3"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_3
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper4"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_4
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper5"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_5
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper6"
                        .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_6
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                        .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                        .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                    Else
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                        .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                        .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                        .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                    End If
                Case Else
                    ' Case Else without ramping repeats the version 3 rows; with ramping it leads
                    ' with the five ramping rows and leaves out the temperature and humidity band
                    ' rows, matching PrepareMDT's removals for version 4.
                    If m_objProgramSetup.CoolRamping = 0 Then
                        If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_TempBand"
                            .Item(Utilities.increase(row_num), 1) = DiffToView(CoolTempHyst)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                            .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_DifBetCoolPadsStage"
                            .Item(Utilities.increase(row_num), 1) = DiffToView(CoolPadDiff)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper1"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_1
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper2"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_2
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper3"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_3
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper4"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_4
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper5"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_5
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper6"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_6
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                            .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                        Else
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_HumBand"
                            .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", CoolHumHyst)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                            .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                        End If
                    Else
                        If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_FromTime"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(RampingFromTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_TillTime"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(RampingTillTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_TempRange"
                            ' The ramping temperature range uses DiffToView like the other
                            ' temperature differences, and UpdateStructFromDataTable undoes it
                            ' with DiffToTransmit.
                            .Item(Utilities.increase(row_num), 1) = DiffToView(RampingTempRange)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_HumidityStop"
                            .Item(Utilities.increase(row_num), 1) = RampingHumidityStop
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_HumBand"
                            .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", RampingHumBand)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_DifBetCoolPadsStage"
                            .Item(Utilities.increase(row_num), 1) = DiffToView(CoolPadDiff)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper1"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_1
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper2"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_2
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper3"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_3
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper4"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_4
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper5"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_5
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_MinLvlEnableOper6"
                            .Item(Utilities.increase(row_num), 1) = CoolMinLevelPadVer3_6
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                            .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                        Else
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_FromTime"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(RampingFromTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_TillTime"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(RampingTillTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_TempRange"
                            .Item(Utilities.increase(row_num), 1) = DiffToView(RampingTempRange)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_HumidityStop"
                            .Item(Utilities.increase(row_num), 1) = RampingHumidityStop
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPadRamping_HumBand"
                            .Item(Utilities.increase(row_num), 1) = String.Format("{0:0}", RampingHumBand)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_FlushCoolPadAt"
                            .Item(Utilities.increase(row_num), 1) = Utilities.FromNumToTime(CoolFlushTime)
                            dg_table.AddRow()
                            .Item(row_num, 0) = "SysPar_CoolPad_CoolPadFlashDur"
                            .Item(Utilities.increase(row_num), 1) = CoolFlushDuration
                        End If
                    End If
            End Select


        End With
    End Sub

#End Region

#Region "Update Struct From Data Table"
    ''' <summary>
    ''' Reads the grid back by row name into the properties, which write into the objects
    ''' InitializeTable created. It follows the same version, vent mode and CoolRamping branches as
    ''' the row builder, so a value is looked up only for rows that branch adds.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                ' Version 1 reads every field by name. TempBand, pad diff and min level rows exist
                ' only in minimum vent mode.
                If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                    CoolTempHyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
                End If
                ' Humidity band, flush time and duration rows exist in both vent modes, so they
                ' are read without a mode check.
                CoolHumHyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
                CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
                If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                    CoolMinLevel = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper", 0), Byte)
                    CoolPadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                End If
            ' Version 2 sets pad levels through CoolMinLevelPad1 to 4, whose setters convert to
            ' the version 2 object; outside minimum mode the pad, temperature and difference
            ' fields keep their values.
            Case 2
                If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                    CoolTempHyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
                    CoolPadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                    CoolMinLevelPad1 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                    CoolMinLevelPad2 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                    CoolMinLevelPad3 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                    CoolMinLevelPad4 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                End If
                CoolHumHyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
                CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
            ' Version 3 uses the Ver3 properties for all six pad levels; the version 2 properties
            ' here would throw InvalidCastException on the Ver3 object.
            Case 3
                If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                    CoolTempHyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
                    CoolPadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                    CoolMinLevelPadVer3_1 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                    CoolMinLevelPadVer3_2 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                    CoolMinLevelPadVer3_3 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                    CoolMinLevelPadVer3_4 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                    CoolMinLevelPadVer3_5 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
                    CoolMinLevelPadVer3_6 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)
                End If

                CoolHumHyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
                CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)

            Case Else
                ' Case Else mirrors the rows InsertDataToTableRows built: without ramping it reads
                ' the version 3 names, with ramping it reads the ramping names and never the band
                ' names.
                If m_objProgramSetup.CoolRamping = 0 Then
                    If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        CoolTempHyst = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_TempBand", 0), Single))
                        CoolPadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                        CoolMinLevelPadVer3_1 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                        CoolMinLevelPadVer3_2 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                        CoolMinLevelPadVer3_3 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                        CoolMinLevelPadVer3_4 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                        CoolMinLevelPadVer3_5 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
                        CoolMinLevelPadVer3_6 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)
                    End If
                    CoolHumHyst = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_HumBand", 0), Single)
                    CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                    CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
                Else
                    ' In minimum mode with ramping the pad difference and pad levels are read as
                    ' well, since those rows are still shown; the temperature and humidity bands
                    ' keep their previous values.
                    If m_enumVentMode = DalnoMex.VentMode.VENTMODE_MIN Then
                        RampingFromTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_FromTime", 0), String)), Short)
                        RampingTillTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TillTime", 0), String)), Short)
                        RampingTempRange = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TempRange", 0), Single))
                        RampingHumidityStop = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumidityStop", 0), Byte)
                        RampingHumBand = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumBand", 0), Byte)

                        CoolPadDiff = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_DifBetCoolPadsStage", 0), Single))
                        CoolMinLevelPadVer3_1 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper1", 0), Byte)
                        CoolMinLevelPadVer3_2 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper2", 0), Byte)
                        CoolMinLevelPadVer3_3 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper3", 0), Byte)
                        CoolMinLevelPadVer3_4 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper4", 0), Byte)
                        CoolMinLevelPadVer3_5 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper5", 0), Byte)
                        CoolMinLevelPadVer3_6 = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_MinLvlEnableOper6", 0), Byte)

                        CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                        CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
                    Else
                        ' Outside minimum mode with ramping only the ramping rows, flush time and
                        ' duration are read, matching the 7 rows counted in SetRowsAndColsNum.
                        RampingFromTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_FromTime", 0), String)), Short)
                        RampingTillTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TillTime", 0), String)), Short)
                        RampingTempRange = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_TempRange", 0), Single))
                        RampingHumidityStop = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumidityStop", 0), Byte)
                        RampingHumBand = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPadRamping_HumBand", 0), Byte)

                        CoolFlushTime = CType(Utilities.FromTimeToNum(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_FlushCoolPadAt", 0), String)), Short)
                        CoolFlushDuration = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CoolPad_CoolPadFlashDur", 0), Byte)
                    End If
                End If

        End Select
    End Sub

#End Region

#Region "Table Structures"
    ''' <summary>
    ''' Fields every version's object has; the version 1 buffer uses exactly these six. It is a
    ''' class, not a Structure, so casts and properties all reach the same object by reference.
    ''' </summary>
    Public Class Sys_CoolPad_Struct
        Public Cool_Flush_Duration As Byte
        Public Cool_Min_Level As Byte
        Public Cool_Flush_Time As Short
        Public Cool_Temp_Hyst As Single
        Public Cool_Hum_Hyst As Single
        Public Cool_PadDiff As Single
    End Class

    ''' <summary>
    ''' Version 2 object: adds the pad array. Each instance allocates its own array, so two objects
    ''' never share pad levels.
    ''' </summary>
    Public Class Sys_CoolPad_Struct_Ver2
        Inherits Sys_CoolPad_Struct
        ''' <summary>
        ''' Upper bound 3 gives indices 0 to 3, four pads.
        ''' </summary>
        Public Cool_Min_Level_Pad(3) As Byte
    End Class

    ''' <summary>
    ''' Object for version 3 and Case Else: upper bound 5 gives six pads. It derives from the base
    ''' class, not from Ver2, so a Ver3 instance cannot be converted to Sys_CoolPad_Struct_Ver2.
    ''' </summary>
    Public Class Sys_CoolPad_Struct_Ver3
        Inherits Sys_CoolPad_Struct
        Public Cool_Min_Level_Pad(5) As Byte
    End Class

    ''' <summary>
    ''' Ramping fields appended after the common part in the Case Else buffer: two Shorts, a Single
    ''' and two Bytes, 10 bytes by type size, copied by CopyDataVer4 in the same order as declared
    ''' here.
    ''' </summary>
    Public Class Sys_CoolPad_Ramping
        Public CoolFromTime As Short
        Public CoolTillTime As Short
        Public CoolTempRange As Single
        Public CoolHumidityStop As Byte
        Public CoolHumBand As Byte
    End Class
#End Region
End Class
