' Imports the heater history of a controller: it decodes fixed-layout blocks of low and high
' values for eight heaters into records and turns each record into a database row. CopyData reads
' one record at a time from conv_buf into m_objHistoryRecord and passes it to
' AdvancedOffsetsAndGrowthDay. AddReceivedRecordToDB later dequeues records from m_objRecordsQueue
' and writes them as rows. The constructors build the column list before CreateHistoryDBTable. The
' m_boolDuelHeater flag must agree between the column list, the buffer decoding and the row
' filling, because all three check it to include or skip the High values.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports DalnoMex
Imports DalnoMex.Utilities


Public Class PlatinumHistoryHeaters
    Inherits cPlatinumHistoryBaseClass

#Region "Local Const Parameters"
    ''' <summary>
    ''' The constructors pass TOTAL_HEATERS - 1 because ReDim takes an upper bound, so the arrays
    ''' get indices 0 to 7.
    ''' </summary>
    Protected TOTAL_HEATERS As Byte = 8
#End Region

#Region "Inner Properties"
    Protected m_boolDuelHeater As Boolean
    Protected Structure HeatersControllerData
        Public Low() As Short
        Public High() As Short
        Sub New(ByVal NofHeaters As Integer)
            ' ReDim Low(NofHeaters) creates NofHeaters + 1 elements, so passing 7 gives 8 slots.
            ReDim Low(NofHeaters)
            ReDim High(NofHeaters)
        End Sub
    End Structure
    Protected Enum HeatersStructMember
        Low
        High
    End Enum

    Protected Structure HeatersHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As Long
        Dim ControllerData As HeatersControllerData
        Sub New(ByVal NofHeaters As Integer)
            ControllerData = New HeatersControllerData(NofHeaters)

        End Sub
        ''' <summary>
        ''' CShort throws OverflowException for values outside the Short range, and index must lie
        ''' within the arrays sized in the constructor.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As HeatersStructMember, ByVal Value As Object, ByVal index As Integer)
            Select Case MemberToUpdate
                Case HeatersStructMember.Low
                    ControllerData.Low(index) = CShort(Value)
                Case HeatersStructMember.High
                    ControllerData.High(index) = CShort(Value)
            End Select
        End Sub

    End Structure

#End Region

#Region "C-tors"
    Public Sub New()
        m_boolDuelHeater = True
        m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)
        ' The record size comes from the heater arrays only; GrowthDay and RecordIndex are not
        ' counted.
        struct_size = sizeof(m_objHistoryRecord.ControllerData)
        DisposeObject(m_objHistoryRecord)
        m_strTableName = "Heaters"
        ' This adds 16 interleaved names, Low_1, High_1 through Low_8, High_8, and they must exist
        ' before CreateHistoryDBTable is called.
        For i = 1 To TOTAL_HEATERS
            m_strListDBTableColumnsNames.Add("Low_" & i)
            m_strListDBTableColumnsNames.Add("High_" & i)
        Next
        Call CreateHistoryDBTable()
        m_intRecordSize = struct_size
        ' The controller history buffer is treated as holding 80 records.
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
        select_last_row = True
    End Sub

    Public Sub New(ByVal TableName As String, Optional ByVal DuelHeater As Boolean = True)
        m_boolDuelHeater = DuelHeater
        m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)
        ' The size is taken from the structure with both arrays whatever DuelHeater is, so
        ' single-heater tables still use the full record size.
        struct_size = sizeof(m_objHistoryRecord.ControllerData)
        DisposeObject(m_objHistoryRecord)
        m_strTableName = TableName
        For i = 1 To TOTAL_HEATERS
            m_strListDBTableColumnsNames.Add("Low_" & i)
            ' In single-heater mode only Low columns exist, matching the m_boolDuelHeater checks
            ' in AddReceivedRecordToDB and CopyData.
            If DuelHeater Then
                m_strListDBTableColumnsNames.Add("High_" & i)
            End If
        Next
        Call CreateHistoryDBTable()
        m_intRecordSize = struct_size
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
        select_last_row = True
    End Sub

#End Region

#Region "Public Injected DB Read Methods"


    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd(GrowthDayColumn) = m_objQueueRecord.GrowthDay

        m_objTableRecordToAdd(RecordIndex) = m_objQueueRecord.RecordIndex

        ' Val reads the record index back from the new row as a number, for the list of indexes
        ' added in this pass.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd(RecordIndex)))


        For j As Integer = 0 To TOTAL_HEATERS - 1

            ' Arrays are 0-based and column names 1-based, so j = 0 fills Low_1 and j = 7 fills
            ' Low_8.
            m_objTableRecordToAdd("Low_" & (j + 1).ToString) = FromNumToTime(m_objQueueRecord.ControllerData.Low(j))

            If m_boolDuelHeater Then
                m_objTableRecordToAdd("High_" & (j + 1).ToString) = FromNumToTime(m_objQueueRecord.ControllerData.High(j))
            End If

        Next


        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)

        DisposeObject(m_objTableRecordToAdd)

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' One position counter starting at 1 is handed to every ElementConverterA call, across all
        ' records and heaters.
        Dim index As Integer = 1
        Dim tempShort As Short

        With Me

            For i As Integer = 0 To .m_intNofRecordsInBlock - 1

                m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)

                ' In dual mode each heater's Low value is followed by its High value in the
                ' buffer; otherwise eight Low values follow one another.
                For j As Integer = 0 To TOTAL_HEATERS - 1

                    Call ElementConverterA(conv_buf, tempShort, data_direction, index)

                    m_objHistoryRecord.UpdateData(HeatersStructMember.Low, tempShort, j)

                    If m_boolDuelHeater Then
                        Call ElementConverterA(conv_buf, tempShort, data_direction, index)

                        m_objHistoryRecord.UpdateData(HeatersStructMember.High, tempShort, j)
                    End If

                Next j

                ' Runs once per record, only after all heater values of that record are filled.
                AdvancedOffsetsAndGrowthDay()

            Next i

        End With

    End Sub



#End Region

End Class
