' Reads the controller's card configuration table (command 14) into a CardsConfigData collection.
' InitializeTable picks the layout from the memory version: 4-byte version 1 records up to memory
' version 7, and CardAttribute-sized version 2 records after that. CopyData dispatches on the
' table version. Version 2 parsing builds a fresh collection on each call, so a reference taken
' earlier through GetConfiguration keeps the old cards. Version 1 parsing throws
' NotSupportedException.
Imports DalnoMex

Partial Public Class ControllerSystemConfigurationCommand
    Inherits ConfigurationData


    Private m_structCardConfigData As CardAttribute


    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 14
        m_listObjSystemConfigData = New CardsConfigData()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case m_intMemoryVersion
            Case 0 To 7
                m_enumTableVersion = TableVersion.Version_1
                m_intRecordSize = 4
            Case Else
                m_enumTableVersion = TableVersion.Version_2
                ' TotalElements is computed from the record size at the moment TableSize is
                ' assigned, so this must run before the size arrives. If the structure were 8
                ' bytes, 64 bytes of data would give 8 cards.
                m_intRecordSize = Utilities.sizeof(m_structCardConfigData)
        End Select

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)


        ' A version other than 1 or 2 copies nothing and leaves the current collection in place.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' Version 2 records are CardAttribute: its fields in declared order, one record after the
    ''' other from index 1.
    ''' </summary>
    Private Sub CopyDataVer2(data_direction As DataDirection)
        Dim intIndex As Integer = 1
        ' A new collection is built rather than the old one cleared.
        m_listObjSystemConfigData = New CardsConfigData()
        For i As Integer = 1 To m_intTotalElements
            m_structCardConfigData = New CardAttribute
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardFirstAbsChannel, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardKind, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardEnumNum, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardBox, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardSlotNumber, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardTotalChannels, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardSubType, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structCardConfigData.CardError, DataDirection.DATA_TO_PC, intIndex)
            m_listObjSystemConfigData.Add(m_structCardConfigData)
        Next
    End Sub

    ''' <summary>
    ''' The 4-byte version 1 card record (memory versions 0 to 7) is declared by no file, so it
    ''' is not read.
    ''' </summary>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Throw New NotSupportedException("The version 1 card record layout is not declared.")
    End Sub

End Class
