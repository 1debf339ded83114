' Shows the state of a feed scale: weight, status, hopper and intermediate, four augers, valve and
' alarm, plus Active, Interlock and Mode on newer table versions. InitializeTable picks the data
' size from MemoryVersion. CopyData, SetRowsAndColsNum and ConvertDataFromStructureToDataTable
' each branch on Table_Version, so those three have to agree on which fields exist. From Ver_3 on,
' Mode becomes row 0 and every other row moves down by one.
Imports DalnoMex

Public Class HK_FeedScale
    Inherits cPlatinumProTable

    Private m_structHK As HK_FeedScaleStruct

    Public Sub New()
        MyBase.new()

        m_intTableCommandID = 287
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_structHK = New HK_FeedScaleStruct

        ' At MemoryVersion 29 or higher the full measured size is used; below that it is one less,
        ' so a size of N becomes N-1.
        If MemoryVersion >= 29 Then
            m_intTotalTableDataSize = Utilities.sizeof(m_structHK)
        Else
            m_intTotalTableDataSize = Utilities.sizeof(m_structHK) - 1
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        '    I NEED TO FILL THE STRUCT FROM THE CONV_BUF
        Dim i As Integer = 1

        ' Fields pass through conv_buf in this fixed order, using the shared counter i that starts
        ' at 1. The first ten fields are converted for every version.
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Status, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.Hopper, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Intermediate, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_1, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_2, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_3, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_4, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.Valve, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Alarm, data_direction, i)

        ' Ver_2 adds Active and Interlock, and Ver_3 adds Mode after them, giving 10, 12 or 13
        ' converted fields.
        If MyBase.Table_Version >= DalnoMex.TableVersion.Ver_2 Then

            Utilities.ElementConverterA(conv_buf, m_structHK.Active, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structHK.Interlock, data_direction, i)


        End If

        If MyBase.Table_Version >= DalnoMex.TableVersion.Ver_3 Then
            Utilities.ElementConverterA(conv_buf, m_structHK.Mode, data_direction, i)

        End If
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Ver_3 and later need a 13th row for Mode. Earlier versions get 12 rows, although Ver_1
        ' fills only rows 0 to 9.
        If MyBase.Table_Version >= DalnoMex.TableVersion.Ver_3 Then
            m_intTableTotalRows = 13
        Else
            m_intTableTotalRows = 12
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        'HK_TRANSLATION
        Dim PumpActiveStr As New List(Of String)(New String() {"PP_Open", "PP_Close"})
        ' Ver_1 and Ver_2 share one layout; Case Else covers Ver_3 and any other version value.
        Select Case MyBase.Table_Version
            Case DalnoMex.TableVersion.Ver_1, DalnoMex.TableVersion.Ver_2
                With dg_table
                    ' Status is appended to a text key, so a status of 2 becomes
                    ' "HK_FeedScaleStatus2".
                    .Item(0, 1) = "HK_FeedScaleStatus" & m_structHK.Status
                    .Item(1, 1) = WeightToView(m_structHK.Weight)
                    .Item(2, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_1)
                    .Item(3, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_2)
                    .Item(4, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_3)
                    .Item(5, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_4)
                    .Item(6, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Valve)
                    ' The byte indexes PumpActiveStr: 0 gives "PP_Open", 1 gives "PP_Close", and
                    ' any other value raises ArgumentOutOfRangeException.
                    .Item(7, 1) = PumpActiveStr(m_structHK.Hopper)
                    .Item(8, 1) = PumpActiveStr(m_structHK.Intermediate)
                    .Item(9, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Alarm)

                    If MyBase.Table_Version >= DalnoMex.TableVersion.Ver_2 Then
                        .Item(10, 1) = PumpActiveStr(m_structHK.Active)
                        .Item(11, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Interlock)
                    End If
                End With

            Case Else
                With dg_table
                    .Item(0, 1) = Utilities.LANG_KEY_MODE(m_structHK.Mode)
                    .Item(1, 1) = "HK_FeedScaleStatus" & m_structHK.Status
                    .Item(2, 1) = WeightToView(m_structHK.Weight)
                    .Item(3, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_1)
                    .Item(4, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_2)
                    .Item(5, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_3)
                    .Item(6, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Auger_4)
                    .Item(7, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Valve)
                    .Item(8, 1) = PumpActiveStr(m_structHK.Hopper)
                    .Item(9, 1) = PumpActiveStr(m_structHK.Intermediate)
                    .Item(10, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Alarm)
                    .Item(11, 1) = PumpActiveStr(m_structHK.Active)
                    .Item(12, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.Interlock)
                End With

        End Select

        ' Runs after either layout, once all rows are filled.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Declared as a class, so m_structHK is a reference, and all of its fields start at zero until
    ''' CopyData fills them.
    ''' </summary>
    Private Class HK_FeedScaleStruct
        Public Weight As Single
        Public Status As Byte
        Public Hopper As Byte
        Public Intermediate As Byte
        Public Auger_1 As Byte
        Public Auger_2 As Byte
        Public Auger_3 As Byte
        Public Auger_4 As Byte

        Public Valve As Byte
        Public Alarm As Byte

        Public Active As Byte
        Public Interlock As Byte

        Public Mode As Byte

    End Class

End Class
