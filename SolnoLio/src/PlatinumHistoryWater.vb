' Turns blocks of water history read from a controller into rows of the Water table. CopyData
' reads each record's cooling and two water values from the conversion buffer. It sums the two
' water values into the total drink and calls SetWaterDiffData, which uses CalulateWaterDiffData
' to work out percentage changes against the previous record. AddReceivedRecordToDB dequeues
' records and writes them as formatted table rows. The previous water values are shared state:
' assigning TableDB seeds them from the last stored row, and InitializeTable supplies the device
' time object that the single-record daily estimate calls.
Imports DalnoMex

Public Class PlatinumHistoryWater

    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Water_1 value of the last processed record, used as the reference for the next record's
    ''' change; also seeded from the last stored row when TableDB is set.
    ''' </summary>
    Private m_sngPreviousWater1 As Single
    Private m_sngPreviousWater2 As Single
    ''' <summary>
    ''' True while the previous values come from an existing table row rather than from this read,
    ''' so even the first record of a read gets change values; cleared after the first comparison.
    ''' </summary>
    Private m_blnPreviousFromStoredRows As Boolean
    ''' <summary>
    ''' Related object found by InitializeTable; its GetTime is called late-bound only when one
    ''' record is left to complete.
    ''' </summary>
    Private m_objDeviceTime As Object

    ''' <summary>
    ''' One history record: the values read from the controller plus values derived from them.
    ''' ControllerData is typed Object, so the member accesses in UpdateData are late-bound.
    ''' </summary>
    Protected Structure WaterHistoryRecordData

        Public GrowthDay As Int16
        Public RecordIndex As Int64
        ' each table contains a list of records
        ' of a different history data recorded from the controller
        Public CalculatedData As WaterCalculatedData
        Public ControllerData As Object

        Public Sub New(ByVal objWaterControllerData As Object)

            ControllerData = objWaterControllerData

        End Sub

        ''' <summary>
        ''' Writes Value to the field chosen by MemberToUpdate; the first five enum members target
        ''' ControllerData, the rest target CalculatedData.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As WaterStructMember, ByVal Value As Object)

            Select Case MemberToUpdate

                Case WaterStructMember.Water_1
                    ControllerData.Water_1 = Value

                Case WaterStructMember.Water_2
                    ControllerData.Water_2 = Value

                Case WaterStructMember.Cooling
                    ControllerData.Cooling = Value

                Case WaterStructMember.Fogger
                    ControllerData.Fogger = Value

                Case WaterStructMember.Flushing
                    ControllerData.Flushing = Value

                Case WaterStructMember.ChangeTotalDrink
                    CalculatedData.ChangeTotalDrink = Value

                Case WaterStructMember.ChangeWater_1
                    CalculatedData.ChangeWater_1 = Value

                Case WaterStructMember.ChangeWater_2
                    CalculatedData.ChangeWater_2 = Value

                Case WaterStructMember.TotalDrink
                    CalculatedData.TotalDrink = Value

                Case WaterStructMember.TotalWater
                    CalculatedData.TotalWater = Value

            End Select

        End Sub

    End Structure

    Protected Enum WaterStructMember

        Water_1
        Water_2
        Cooling
        Fogger
        Flushing
        ChangeTotalDrink
        ChangeWater_1
        ChangeWater_2
        TotalDrink
        TotalWater

    End Enum

    ''' <summary>
    ''' Values derived per record rather than read from the buffer: CopyData sets TotalDrink and
    ''' SetWaterDiffData sets the three changes.
    ''' </summary>
    Protected Structure WaterCalculatedData

        Public ChangeTotalDrink As Single
        Public ChangeWater_1 As Single
        Public ChangeWater_2 As Single
        Public TotalDrink As Single
        Public TotalWater As Single

    End Structure

    ''' <summary>
    ''' Holds the values read for each record; the constructor sizes records from this class, so a
    ''' field added here changes the record size and the buffer size.
    ''' </summary>
    Protected Class WaterControllerData

        Public Water_1 As Single
        Public Water_2 As Single
        Public Cooling As Single

    End Class

    Public Sub New()

        _ShowColumnsHeader = True
        ' Temporary record built only to measure the controller data size, then disposed.
        m_objHistoryRecord = New WaterHistoryRecordData(New WaterControllerData)
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_strTableName = "Water"
        m_strListDBTableColumnsNames.AddRange(New String() {"TotalDrinkDaily", _
                                                            "TotalDrinkChange", _
                                                            "Water_1Daily", _
                                                            "Water_1Change", _
                                                            "Water_2Daily", _
                                                            "Water_2Change", _
                                                            "Coolpad"})
        select_last_row = True
        m_intRecordSize = struct_size
        ' The controller history buffer holds 80 records.
        m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 80
        m_sngPreviousWater1 = 0
        m_sngPreviousWater2 = 0

    End Sub

    Public Overrides Property TableDB() As DataTable

        Get

            Return MyBase.TableDB

        End Get

        Set(ByVal value As DataTable)

            ' A Nothing value is ignored, so the previous table stays in place.
            If value IsNot Nothing Then

                MyBase.TableDB = value

                ' Seeding from the last stored row lets the first new record show a change
                ' relative to data already in the table. An empty table leaves the previous values
                ' unchanged.
                If value.Rows.Count > 0 Then

                    With m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)

                        m_sngPreviousWater1 = .Item("Water_1Daily")
                        m_sngPreviousWater2 = .Item("Water_2Daily")
                        m_blnPreviousFromStoredRows = True

                    End With

                End If

            End If

        End Set

    End Property

    ''' <summary>
    ''' Returns the percentage change from ReferenceValue to CurrentValue. A zero reference returns
    ''' Single.NaN, which the table shows as not available.
    ''' </summary>
    Private Function CalulateWaterDiffData(ReferenceValue As Single, CurrentValue As Single) As Single

        Dim sngCalculatedDailyDrink As Single

        If ReferenceValue = 0 Then

            ' A zero reference would divide by zero, so NaN marks the change as not available.
            Return Single.NaN

        Else

            ' When exactly one record is left to complete, the current value is first projected to
            ' a full day: 1440 is the minutes in a day, so it is multiplied by 1440 and divided by
            ' the device time. For example, current 300, GetTime 720 and reference 500 give 600,
            ' then 120 percent, then a change of 20. A current value of 0 or less leaves the
            ' result at 0.
            If m_intTotalNofRecordsToComplete = 1 Then

                If CurrentValue > 0 Then

                    ' first
                    sngCalculatedDailyDrink = (CurrentValue * 1440) / m_objDeviceTime.GetTime()
                    sngCalculatedDailyDrink = (sngCalculatedDailyDrink / ReferenceValue) * 100.0F
                    sngCalculatedDailyDrink -= 100.0F

                End If

            Else

                ' Plain percentage change: reference 500 and current 550 give 10.
                sngCalculatedDailyDrink = ((CurrentValue - ReferenceValue) / ReferenceValue) * 100.0F

            End If

            Return sngCalculatedDailyDrink

        End If

    End Function

    ''' <summary>
    ''' Fills the three change fields of m_objHistoryRecord and moves the previous values forward,
    ''' so Water_1 and Water_2 must already be set on the record.
    ''' </summary>
    Protected Sub SetWaterDiffData()

        ' Unless the previous values were seeded from stored rows, the first record of a read only
        ' seeds the previous values. Its change fields keep their default of 0.
        If m_intCalcIndexA = 0 AndAlso Not m_blnPreviousFromStoredRows Then

            ' first record
            m_sngPreviousWater1 = m_objHistoryRecord.ControllerData.Water_1
            m_sngPreviousWater2 = m_objHistoryRecord.ControllerData.Water_2

        Else

            ' The total change compares the sums, so it is not the average of the two single
            ' changes. For example, previous 400 and 100 against current 450 and 150 give 500 to
            ' 600, a change of 20, while Water_1 gets 12.5 and Water_2 gets 50.
            Dim sngWaterDiffData As Single = CalulateWaterDiffData(m_sngPreviousWater1 + m_sngPreviousWater2, _
                                                                  m_objHistoryRecord.ControllerData.Water_1 + _
                                                                  m_objHistoryRecord.ControllerData.Water_2)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeTotalDrink, sngWaterDiffData)
            sngWaterDiffData = CalulateWaterDiffData(m_sngPreviousWater1, m_objHistoryRecord.ControllerData.Water_1)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeWater_1, sngWaterDiffData)
            sngWaterDiffData = CalulateWaterDiffData(m_sngPreviousWater2, m_objHistoryRecord.ControllerData.Water_2)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeWater_2, sngWaterDiffData)
            ' The current values become the reference for the next record. Clearing the flag means
            ' the first record of a later read seeds again, unless TableDB is assigned first.
            m_sngPreviousWater1 = m_objHistoryRecord.ControllerData.Water_1
            m_sngPreviousWater2 = m_objHistoryRecord.ControllerData.Water_2
            m_blnPreviousFromStoredRows = False

        End If

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        ' Takes the oldest queued record, so rows are added in queue order.
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd(GrowthDayColumn) = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd(RecordIndex) = m_objQueueRecord.RecordIndex
        ' The index of each added row is kept in m_intListAddedIndexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd(RecordIndex)))
        ' The NaN from CalulateWaterDiffData is shown as the not-available text instead of a
        ' number. Changes are rounded to whole percent.
        m_objTableRecordToAdd("TotalDrinkChange") = IIf(Single.IsNaN(m_objQueueRecord.CalculatedData.ChangeTotalDrink), _
                                                        Utilities.LANG_KEY_NA, _
                                                        RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeTotalDrink, 0))
        m_objTableRecordToAdd("Water_1Change") = IIf(Single.IsNaN(m_objQueueRecord.CalculatedData.ChangeWater_1), _
                                                     Utilities.LANG_KEY_NA, _
                                                     RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeWater_1, 0))
        m_objTableRecordToAdd("Water_2Change") = IIf(Single.IsNaN(m_objQueueRecord.CalculatedData.ChangeWater_2), _
                                                     Utilities.LANG_KEY_NA, _
                                                     RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeWater_2, 0))
        ' The format {0:0} rounds to a whole number with no decimals, so 123.6 is written as 124.
        m_objTableRecordToAdd("Water_1Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_1)
        m_objTableRecordToAdd("Water_2Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_2)
        m_objTableRecordToAdd("TotalDrinkDaily") = String.Format("{0:0}", m_objQueueRecord.CalculatedData.TotalDrink)
        m_objTableRecordToAdd("Coolpad") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Cooling)
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base call runs first so that _RelatedObjects is filled before the search below.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' get inner classes
        Dim intRelatedObjectsCount As Integer = _RelatedObjects.Count - 1
        Dim strKeyName As String

        For idx As Integer = 0 To intRelatedObjectsCount

            ' Matches on the runtime type name, so only an object whose class is named exactly
            ' Time is taken; if several match, the last one wins and any other name is ignored.
            strKeyName = _RelatedObjects(idx).GetType().Name

            Select Case strKeyName

                Case "Time"

                    m_objDeviceTime = _RelatedObjects(idx)

                Case Else

            End Select

        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim index As Integer = 1
        Dim value As Single

        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            ' A fresh record for each iteration, so its derived fields start at 0 and nothing
            ' carries over from the previous record.
            m_objHistoryRecord = New WaterHistoryRecordData(New WaterControllerData)
            ' Values are converted in buffer order Cooling, Water_1, Water_2; changing this order
            ' would misread each record.
            Utilities.ElementConverterA(Me.conv_buf, value, data_direction, index)
            m_objHistoryRecord.UpdateData(WaterStructMember.Cooling, value)
            Utilities.ElementConverterA(Me.conv_buf, value, data_direction, index)
            m_objHistoryRecord.UpdateData(WaterStructMember.Water_1, value)
            Utilities.ElementConverterA(Me.conv_buf, value, data_direction, index)
            m_objHistoryRecord.UpdateData(WaterStructMember.Water_2, value)
            ' TotalDrink is the sum of the two water values, for example 450 plus 150 gives 600.
            value = m_objHistoryRecord.ControllerData.Water_1 + m_objHistoryRecord.ControllerData.Water_2
            m_objHistoryRecord.UpdateData(WaterStructMember.TotalDrink, value)
            ' Must follow the three conversions, because SetWaterDiffData reads the water values
            ' just stored on the record.
            SetWaterDiffData()
            AdvancedOffsetsAndGrowthDay()

        Next

    End Sub

End Class
