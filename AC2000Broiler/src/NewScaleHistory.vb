' Turns scale history blocks read from the controller into rows of the Scale History table.
' CopyData walks the received buffer one record at a time. GetControllerScaleData decodes each
' record's raw fields through ElementConverter, SetCalculatedData fills in the derived values, and
' the finished record is queued. AddReceivedRecordToDB later takes records off that queue and
' formats them into DataTable rows. Table_Version picks both the byte layout that is read and the
' record size set in InitializeTable, so InitializeTable must run before CopyData, and the
' previous weights and m_intCurrentPCIndex carry state from one record to the next.
Imports DalnoMex.Utilities
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class NewScaleHistory
    Inherits HistoryBaseClass
    ''' <summary>
    ''' One scale's values for one record. Every field is Single, so the Short, Byte and Integer
    ''' values read from the controller are widened when UpdateData stores them.
    ''' </summary>
    Private Structure ScalesHistoryData
        Public Weight As Single
        Public NumOfWeights As Single
        Public StandardDev As Single
        Public Uniformity As Single
        Public CV As Single
        Public DailyGain As Single
    End Structure
    ''' <summary>
    ''' One decoded record. ScalesData is indexed by ScalesTypes: Scale1 is 0, Scale2 is 1 and
    ''' Common is 2.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Public GrowthDay As Integer
        Public RecordIndex As Integer
        Public ScalesData() As ScalesHistoryData
        ''' <summary>
        ''' VB array bounds are upper bounds, so New ScaleHistoryRecordData(2) gives three entries,
        ''' one per scale including Common.
        ''' </summary>
        Sub New(ByVal NumberOfScales As Integer)
            ScalesData = New ScalesHistoryData(NumberOfScales) {}
        End Sub
        ''' <summary>
        ''' Stores Value into one field of one scale. Value is an Object that is converted to Single
        ''' on assignment, and a member not listed in the Select changes nothing.
        ''' </summary>
        Public Sub UpdateData(ByVal Scale As ScalesTypes, ByVal MemberToUpdate As StructMembers, ByVal Value As Object)
            Select Case MemberToUpdate
                Case StructMembers.Weight
                    ScalesData(Scale).Weight = Value
                Case StructMembers.NumOfWeights
                    ScalesData(Scale).NumOfWeights = Value
                Case StructMembers.StandardDev
                    ScalesData(Scale).StandardDev = Value
                Case StructMembers.Uniformity
                    ScalesData(Scale).Uniformity = Value
                Case StructMembers.CV
                    ScalesData(Scale).CV = Value
                Case StructMembers.DailyGain
                    ScalesData(Scale).DailyGain = Value
            End Select
        End Sub
    End Structure
    ''' <summary>
    ''' Shared loop variable used by the constructor and by SetCalculatedData, so after either of
    ''' them it holds whatever value the last loop left.
    ''' </summary>
    Private m_enumToScale As ScalesTypes
    Private Enum ScalesTypes
        Scale1
        Scale2
        Common
        TotalScales
    End Enum
    Private Enum StructMembers
        Weight
        NumOfWeights
        StandardDev
        Uniformity
        CV
        DailyGain
    End Enum
    ''' <summary>
    ''' Last weight seen per scale, indexed by ScalesTypes with three entries for bounds 0 to 2. It
    ''' lives across records and across CopyData calls so CalcDailyGain can subtract the previous
    ''' record's weight.
    ''' </summary>
    Private m_arrayIntPrevValue(2) As Single
    Public Sub New()
        _ShowColumnsHeader = True
        ' 16 bytes is the version 1 and 2 record: six Shorts, one skipped Short and two Bytes (12
        ' + 2 + 2). InitializeTable raises it to 27 for later versions.
        struct_size = 16
        m_strTableName = "Scale History"
        Me.select_last_row = True
        ' Columns are named from the enum text, Common first, then Scale1 and Scale2, giving 18
        ' columns such as Common_Weight. AddReceivedRecordToDB writes by these same names, so
        ' renaming an enum member renames its columns.
        For m_enumToScale = ScalesTypes.Common To ScalesTypes.Common
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_Weight")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_NumOfWeights")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_StandardDev")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_Uniformity")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_CV")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_DailyGain")
        Next
        For m_enumToScale = ScalesTypes.Scale1 To ScalesTypes.Scale2
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_Weight")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_NumOfWeights")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_StandardDev")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_Uniformity")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_CV")
            m_strListDBTableColumnsNames.Add(m_enumToScale.ToString + "_DailyGain")
        Next
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        m_intTableCommandID = 75
    End Sub
    ''' <summary>
    ''' Takes the oldest queued record and writes it as one row, also remembering its RecordIndex in
    ''' m_intListAddedIndexes.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        Dim scale_data As ScalesHistoryData
        Dim scale As ScalesTypes
        For scale = ScalesTypes.Scale1 To ScalesTypes.Common
            scale_data = m_objQueueRecord.ScalesData(scale)
            ' Weight and standard deviation are divided by 1000 before WeightToViewNoFormat and
            ' shown with three decimals, so a raw 2150 is passed as 2.15. Daily gain is not
            ' divided and keeps the raw units with one decimal.
            m_objTableRecordToAdd(scale.ToString + "_Weight") = String.Format("{0:0.000}", WeightToViewNoFormat(scale_data.Weight / 1000))
            m_objTableRecordToAdd(scale.ToString + "_NumOfWeights") = scale_data.NumOfWeights
            m_objTableRecordToAdd(scale.ToString + "_StandardDev") = String.Format("{0:0.000}", WeightToViewNoFormat(scale_data.StandardDev / 1000))
            m_objTableRecordToAdd(scale.ToString + "_Uniformity") = String.Format("{0:0.00}", scale_data.Uniformity)
            m_objTableRecordToAdd(scale.ToString + "_CV") = String.Format("{0:0.00}", scale_data.CV)
            m_objTableRecordToAdd(scale.ToString + "_DailyGain") = String.Format("{0:0.0}", scale_data.DailyGain)
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub
    ''' <summary>
    ''' Decodes one record from conv_buf starting at index. Because index is ByRef and each read
    ''' advances it, it ends at the start of the next record. Errors are logged rather than
    ''' rethrown, so CopyData goes on with whatever fields were filled.
    ''' </summary>
    Private Sub GetControllerScaleData(ByRef index As Integer)
        Dim short_value As Short
        Dim byte_value As Byte
        Try
            If Table_Version <= 2 Then
                ' Versions 1 and 2 interleave the two scales field by field and carry no Common
                ' values. Those values, along with CV and daily gain, come from SetCalculatedData.
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale1, StructMembers.Weight, short_value)
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale2, StructMembers.Weight, short_value)
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale1, StructMembers.NumOfWeights, short_value)
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale2, StructMembers.NumOfWeights, short_value)
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale1, StructMembers.StandardDev, short_value)
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale2, StructMembers.StandardDev, short_value)

                ' This Short is read only to step past it; its value is not stored.
                ElementConverter(conv_buf, short_value, DataDirection.GetData, index, Me.IsBigEndian)
                ElementConverter(conv_buf, byte_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale1, StructMembers.Uniformity, byte_value)
                ElementConverter(conv_buf, byte_value, DataDirection.GetData, index, Me.IsBigEndian)
                m_objHistoryRecord.UpdateData(ScalesTypes.Scale2, StructMembers.Uniformity, byte_value)

            Else
                Dim scale As ScalesTypes
                ' Later versions store Scale1, Scale2 and Common each as one 9-byte block (Byte,
                ' Short, Short, Integer). Three blocks make up the 27-byte record set in
                ' InitializeTable.
                For scale = ScalesTypes.Scale1 To ScalesTypes.Common
                    GetScaleData(index, scale)
                Next
            End If

        Catch ex As Exception
            WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads one scale's block in the fixed order uniformity, standard deviation, weight, count.
    ''' Failures are wrapped and rethrown so that GetControllerScaleData logs them.
    ''' </summary>
    Private Sub GetScaleData(ByRef Index As Integer, ByVal scale As ScalesTypes)
        Dim short_value As Short
        Dim int_value As Integer
        Dim byte_value As Byte
        Try
            ElementConverter(conv_buf, byte_value, DataDirection.GetData, Index, Me.IsBigEndian)
            m_objHistoryRecord.UpdateData(scale, StructMembers.Uniformity, byte_value)

            ElementConverter(conv_buf, short_value, DataDirection.GetData, Index, Me.IsBigEndian)
            m_objHistoryRecord.UpdateData(scale, StructMembers.StandardDev, short_value)

            ElementConverter(conv_buf, short_value, DataDirection.GetData, Index, Me.IsBigEndian)
            m_objHistoryRecord.UpdateData(scale, StructMembers.Weight, short_value)

            ElementConverter(conv_buf, int_value, DataDirection.GetData, Index, Me.IsBigEndian)
            m_objHistoryRecord.UpdateData(scale, StructMembers.NumOfWeights, int_value)
        Catch ex As Exception
            Throw New Exception("GetScaleData->" + vbNewLine + ex.ToString + vbNewLine + "<-GetScaleData" + vbNewLine)
        End Try
    End Sub

    ''' <summary>
    ''' Must run after the raw fields are decoded, since every value here is derived from them. For
    ''' versions 1 and 2 the Common values are built first, because the CV and daily gain of Common
    ''' use them.
    ''' </summary>
    Private Sub SetCalculatedData()
        Try
            If Table_Version <= 2 Then
                m_objHistoryRecord.UpdateData(ScalesTypes.Common, StructMembers.Weight, CalcWeightForCommonColumn)
                ' The Common count is simply the sum of the two scales' counts.
                m_objHistoryRecord.UpdateData(ScalesTypes.Common, StructMembers.NumOfWeights, m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights + m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
                m_objHistoryRecord.UpdateData(ScalesTypes.Common, StructMembers.StandardDev, CalcStandardDevForCommonColumn)
                m_objHistoryRecord.UpdateData(ScalesTypes.Common, StructMembers.Uniformity, CalcUniformityForCommonColumn)
            End If

            ' CV and daily gain are computed for all three scales in every version, including
            ' Common read straight from the controller.
            For m_enumToScale = ScalesTypes.Scale1 To ScalesTypes.Common
                m_objHistoryRecord.UpdateData(m_enumToScale, StructMembers.CV, CalcCV(m_enumToScale))
                m_objHistoryRecord.UpdateData(m_enumToScale, StructMembers.DailyGain, CalcDailyGain(m_enumToScale))
            Next

        Catch ex As Exception
            WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Average of the two weights, weighted by their counts. For example, 2000 over 10 weighings
    ''' and 2200 over 30 give (20000 + 66000) / 40 = 2150.
    ''' </summary>
    Private Function CalcWeightForCommonColumn() As Single
        Dim common_value As Single
        common_value = (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).Weight * m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights)
        common_value += (m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).Weight * m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
        ' A Single used in If is True when nonzero, so a zero total skips the division and 0 is
        ' returned.
        If common_value Then
            common_value /= (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights + m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
        End If
        Return common_value
    End Function
    ''' <summary>
    ''' If one scale has no weighings, the other's deviation is used as is. Otherwise the deviations
    ''' are averaged by count, so 100 over 10 and 140 over 30 give (1000 + 4200) / 40 = 130.
    ''' </summary>
    Private Function CalcStandardDevForCommonColumn() As Single
        Dim common_value As Single
        If m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights = 0 Then
            common_value = m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).StandardDev
        ElseIf m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights = 0 Then
            common_value = m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).StandardDev
        Else
            common_value = (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).StandardDev * m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights)
            common_value += (m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).StandardDev * m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
            If common_value Then
                common_value /= (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights + m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
            End If
        End If
        Return common_value
    End Function
    ''' <summary>
    ''' Count-weighted average of uniformity: 80 over 10 and 90 over 30 give (800 + 2700) / 40 =
    ''' 87.5. A zero total returns 0.
    ''' </summary>
    Private Function CalcUniformityForCommonColumn() As Single
        Dim common_value As Single = 0
        Dim scale_value As Single
        Dim scale_value2 As Single

        scale_value = (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).Uniformity * m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights)
        scale_value2 = (m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).Uniformity * m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
        If m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights > 0 And m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights <= 100 Then
            scale_value = m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).Uniformity * m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights
        End If
        If m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights > 0 And m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights <= 100 Then
            scale_value2 = m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).Uniformity * m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights
        End If
        common_value = scale_value + scale_value2

        If common_value Then
            common_value = common_value / (m_objHistoryRecord.ScalesData(ScalesTypes.Scale1).NumOfWeights + m_objHistoryRecord.ScalesData(ScalesTypes.Scale2).NumOfWeights)
        End If
        Return common_value
    End Function
    ''' <summary>
    ''' Coefficient of variation in percent, computed as deviation over weight: 130 and 2150 give
    ''' about 6.05. A zero weight returns 0 instead of dividing.
    ''' </summary>
    Private Function CalcCV(ByVal ForScale As ScalesTypes) As Single
        Dim cv_value As Single = 0
        If m_objHistoryRecord.ScalesData(ForScale).Weight = 0 Then
            Return 0
        Else
            cv_value = m_objHistoryRecord.ScalesData(ForScale).StandardDev / m_objHistoryRecord.ScalesData(ForScale).Weight * 100
        End If
        Return cv_value
    End Function
    ''' <summary>
    ''' Gain is this record's weight minus the stored previous weight for the same scale, so 2150
    ''' after 2080 gives 70. The first record (m_intCurrentPCIndex is still 0, because CopyData
    ''' advances it only after SetCalculatedData) and a zero weight both give 0. Either way the
    ''' current weight becomes the stored previous one, so after a zero-weight record the next gain
    ''' equals the full weight.
    ''' </summary>
    Private Function CalcDailyGain(ByVal ForScale As ScalesTypes) As Single
        Dim daily_gain_value As Single = 0
        If (m_intCurrentPCIndex = 0) Or (m_objHistoryRecord.ScalesData(ForScale).Weight = 0) Then
            m_arrayIntPrevValue(ForScale) = m_objHistoryRecord.ScalesData(ForScale).Weight
            Return 0
        End If
        daily_gain_value = (m_objHistoryRecord.ScalesData(ForScale).Weight - m_arrayIntPrevValue(ForScale))
        m_arrayIntPrevValue(ForScale) = m_objHistoryRecord.ScalesData(ForScale).Weight
        Return daily_gain_value
    End Function

    ''' <summary>
    ''' Decodes m_intNofRecordsInBlock records in turn from the same running index, so each record
    ''' starts where the previous one ended. The index starts at 1, and data_direction is not used.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1

        For i = 0 To m_intNofRecordsInBlock - 1
            Try
                ' A fresh record on each pass, so values from an earlier record are not carried
                ' into this one.
                m_objHistoryRecord = New ScaleHistoryRecordData(2)
                GetControllerScaleData(index)
                SetCalculatedData()
                m_intCurrentPCIndex += m_intRecordSize
                m_intTotalNofRecordsToComplete -= 1
                ' GrowthDay counts the records read so far. With 27-byte records,
                ' m_intCurrentPCIndex goes from 0 to 27 on the first record, giving GrowthDay 1
                ' and RecordIndex 27.
                m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
                m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay * m_intRecordSize
                ' The record is a Structure, so the queue holds its own copy of the value.
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)
            Catch ex As Exception
                DisposeObject(m_objHistoryRecord)
                WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
    End Sub

    ''' <summary>
    ''' Base initialization runs first, then Table_Version fixes the record size and the controller
    ''' buffer size. Versions 1 and 2 get 16 x 500 = 8000 bytes, version 3 gets 27 x 360 = 9720, and
    ''' any other version gets 27 x 299 = 8073.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case Table_Version
            Case 1, 2
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 500
            Case 3
                ' 27 matches the three 9-byte scale blocks that GetScaleData reads.
                ' m_intRecordSize must follow it because CopyData uses it to advance
                ' m_intCurrentPCIndex and to compute GrowthDay.
                struct_size = 27
                m_intRecordSize = struct_size
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 360
            Case Else
                struct_size = 27
                m_intRecordSize = struct_size
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 299
        End Select
    End Sub

End Class
