' Turns daily history blocks received from a controller into DataTable rows: female mortality
' paired with male mortality, and eggs paired with hatches. CopyData decodes each 2-byte value,
' works out the growth day from the running byte index, keeps a running total, fills the other
' half of the record from a related history object for the same day, and queues the record.
' AddReceivedRecordToDB later dequeues one record and writes it as a row. InitializeTable must run
' before CopyData so that the related object exists. NewHistoryEggs reuses the whole mortality
' pipeline and only renames the columns and swaps the related object.
Imports System.Data.SqlClient
Imports DalnoMex.Utilities
Imports DalnoMex
Imports AC2000_Broiler

Public Class NewHistoryMortality
    Inherits AC2000_Broiler.DailyDataHistoryClass

    ''' <summary>
    ''' Related history, looked up by growth day to fill the male (or hatches) half of each record;
    ''' it is set in InitializeTable.
    ''' </summary>
    Protected m_ObjRelaytedData As DailyDataHistoryRelaytedClass

    ''' <summary>
    ''' One decoded day: the Female fields come from this controller's block and the Male fields
    ''' come from the related object.
    ''' </summary>
    Private Structure HistoryMortalityRecordData
        Public GrowthDay As Integer
        Public FemaleMortality As Integer
        Public FemaleAccumulate As Integer
        Public MaleMortality As Integer
        Public MaleAccumulate As Integer

        ''' <summary>
        ''' Sets the one field picked by the enum; the Object value is converted implicitly to
        ''' Integer, so the Int16, Double and Integer values that callers pass all land here.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As MortalityDataMember, ByVal value As Object)
            Select Case MemberToUpdate
                Case MortalityDataMember.GrowthDay
                    GrowthDay = value
                Case MortalityDataMember.FemaleMortality
                    FemaleMortality = value
                Case MortalityDataMember.FemaleAccumulate
                    FemaleAccumulate = value
                Case MortalityDataMember.MaleMortality
                    MaleMortality = value
                Case MortalityDataMember.MaleAccumulate
                    MaleAccumulate = value
            End Select
        End Sub

    End Structure

    Private Enum MortalityDataMember
        GrowthDay
        FemaleMortality
        FemaleAccumulate
        MaleMortality
        MaleAccumulate
    End Enum

    Public Sub New()

        _ShowColumnsHeader = True

        m_intRecordSize = 2
        m_strTableName = "Mortality"
        Me.m_strListDBTableColumnsNames.AddRange(New String() {"Female", "FemaleAccumulate", "Male", "MaleAccumulate"})

        Me.CreateHistoryDBTable()

        select_last_row = True

        ' Each record is one Int16 (2 bytes), so this buffer holds 500 records: 500 * 2 = 1000
        ' bytes.
        m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
        m_intTableCommandID = Velvono_Enums.TableCommandIDs.MortalityCommand
    End Sub

    Private Sub GetRelaytedDailyData()
        Dim MaleData As DailyDataHistoryClass.DailyData
        ' Indexes the related object by the growth day already stored on the current record, so
        ' CopyData must set GrowthDay before calling this.
        MaleData = m_ObjRelaytedData(m_objHistoryRecord.GrowthDay)

        m_objHistoryRecord.UpdateData(MortalityDataMember.MaleMortality, MaleData.Data)
        m_objHistoryRecord.UpdateData(MortalityDataMember.MaleAccumulate, MaleData.DatAccumulate)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        Try
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow

            m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
            ' RecordIndex is the day's byte offset: growth day 7 gives 7 * 2 = 14, which mirrors
            ' how CopyData derives the day from the byte index.
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
            m_objTableRecordToAdd("Female") = m_objQueueRecord.FemaleMortality
            m_objTableRecordToAdd("FemaleAccumulate") = m_objQueueRecord.FemaleAccumulate
            m_objTableRecordToAdd("Male") = m_objQueueRecord.MaleMortality
            m_objTableRecordToAdd("MaleAccumulate") = m_objQueueRecord.MaleAccumulate
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

            Utilities.DisposeObject(m_objQueueRecord)
            Utilities.DisposeObject(m_objTableRecordToAdd)
        Catch ex As Exception

            Utilities.DisposeObject(m_objTableRecordToAdd)
            Utilities.DisposeObject(m_objQueueRecord)

            Utilities.WriteErrorToFile("NewHistoryMortality", "AddReceivedRecordToDB", , , ex.ToString)
            Throw New Exception("IN NewHistoryMortality [BREEDER]:" & vbCrLf & ex.ToString)
        End Try
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Runs after the base initialization; CopyData indexes this object, so InitializeTable
        ' must be called before it.
        m_ObjRelaytedData = CType(Me.CreateObjectReference("MaleMortalityHistory", True, True), DailyDataHistoryRelaytedClass)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim data_index As Integer = 1
        Dim TempData As Int16

        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New HistoryMortalityRecordData

            ' Reads one Int16 from conv_buf in the given direction and byte order.
            ElementConverter(conv_buf, TempData, data_direction, data_index, IsBigEndian)

            ' The byte index advances before the day is derived, so if it starts at 0 the first
            ' record is day 1: 2 / 2 = 1.
            m_intCurrentPCIndex += m_intRecordSize
            ' This total is a field, not a local, so it carries over between calls to CopyData.
            m_intAccumulate += TempData

            m_objHistoryRecord.UpdateData(MortalityDataMember.FemaleMortality, TempData)

            m_objHistoryRecord.UpdateData(MortalityDataMember.GrowthDay, m_intCurrentPCIndex / m_intRecordSize)
            m_objHistoryRecord.UpdateData(MortalityDataMember.FemaleAccumulate, m_intAccumulate)

            ' Keeps the latest female value and its total as the last day's data.
            m_LastDayData.GrowthDay = m_objHistoryRecord.GrowthDay
            m_LastDayData.Data = m_objHistoryRecord.FemaleMortality
            m_LastDayData.DatAccumulate = m_objHistoryRecord.FemaleAccumulate

            GetRelaytedDailyData()

            m_intTotalNofRecordsToComplete -= 1

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
End Class

Public Class HatchesHistory
    Inherits DailyDataHistoryRelaytedClass

    Public Sub New()


        ' Only the command ID differs from the base; NewHistoryEggs looks this class up by the
        ' name HatchesHistory.
        m_intTableCommandID = Velvono_Enums.TableCommandIDs.HatchesCommand

    End Sub

End Class


Public Class NewHistoryEggs
    Inherits NewHistoryMortality

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = Velvono_Enums.TableCommandIDs.EggsCommand
        m_strTableName = "Eggs"
        ' define columns names in table
        Me.m_strListDBTableColumnsNames.RemoveRange(2, 4)
        Me.m_strListDBTableColumnsNames.AddRange(New String() {"Eggs#", "EggsAccumulate", "Hatches", "HatchesAccumulate"})
        ' Rebuilds the table so it uses the Eggs name and columns in place of the Mortality ones
        ' created by the base constructor.
        CreateHistoryDBTable()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' The base call first points m_ObjRelaytedData at MaleMortalityHistory; the next line
        ' replaces it with HatchesHistory.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_ObjRelaytedData = CType(Me.CreateObjectReference("HatchesHistory", True, True), DailyDataHistoryRelaytedClass)

    End Sub

    ''' <summary>
    ''' Same mapping as the base, with the Female fields written as eggs and the Male fields as
    ''' hatches, but there is no Try block, so errors propagate unlogged and unwrapped.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        m_objTableRecordToAdd("Eggs#") = m_objQueueRecord.FemaleMortality
        m_objTableRecordToAdd("EggsAccumulate") = m_objQueueRecord.FemaleAccumulate
        m_objTableRecordToAdd("Hatches") = m_objQueueRecord.MaleMortality
        m_objTableRecordToAdd("HatchesAccumulate") = m_objQueueRecord.MaleAccumulate
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub
End Class
