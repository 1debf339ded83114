' Turns blocks of mortality history received from a controller into rows of a "Mortality" data
' table. The constructor fixes the record size from the fifteen counters of
' MortalityControllerData, lists the table columns and builds the table through the base class.
' CopyData walks conv_buf record by record, reads each field in a fixed sequence and stores it
' into m_objHistoryRecord through UpdateData, then hands control to AdvancedOffsetsAndGrowthDay.
' AddReceivedRecordToDB takes one record at a time from m_objRecordsQueue, copies its growth day,
' index and counters into a new row, and scales the percentages.
Imports System.Runtime.InteropServices
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class PlatinumHistoryMortality
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Selects the counter that UpdateData sets. The order of these members matters nowhere in the
    ''' shown code, because UpdateData matches members by name and not by number.
    ''' </summary>
    Private Enum MortalityStructMember
        MaleMortality
        FemaleMortality
        TotalMortality
        MaleCulled
        FemaleCulled
        TotalCulled
        MaleTotal
        FemaleTotal
        TotalTotal
        MalePercent
        FemalePercent
        TotalPercent
        MaleUpdate
        FemaleUpdate
        TotalUpdate
    End Enum

    ''' <summary>
    ''' Each history record holds fifteen counters: twelve Short fields of 2 bytes and three Integer
    ''' fields of 4 bytes, so 12*2 + 3*4 = 36 bytes, the size noted in the constructor. Adding or
    ''' retyping a field changes that size and the buffer size derived from it.
    ''' </summary>
    Private Structure MortalityControllerData
        Dim MaleMortality As Short
        Dim FemaleMortality As Short
        Dim TotalMortality As Short

        Dim MaleCulled As Short
        Dim FemaleCulled As Short
        Dim TotalCulled As Short

        Dim MaleTotal As Short
        Dim FemaleTotal As Short
        Dim TotalTotal As Short

        Dim MalePercent As Short
        Dim FemalePercent As Short
        Dim TotalPercent As Short

        Dim MaleUpdate As Integer
        Dim FemaleUpdate As Integer
        Dim TotalUpdate As Integer
    End Structure

    ''' <summary>
    ''' GrowthDay and RecordIndex go into their own table columns and sit outside ControllerData, so
    ''' they add nothing to the measured record size.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As Long
        Dim ControllerData As MortalityControllerData
        ''' <summary>
        ''' Sets the one counter chosen by MemberToUpdate. Value arrives as Object and is converted
        ''' implicitly to the field's Short or Integer, so a value outside that range raises an
        ''' overflow error at conversion rather than being cut down. A member value matched by no
        ''' Case leaves the record unchanged.
        ''' </summary>
        Public Sub UpdateData(MemberToUpdate As MortalityStructMember, Value As Object)
            Select Case MemberToUpdate
                Case MortalityStructMember.FemaleCulled
                    ControllerData.FemaleCulled = Value
                Case MortalityStructMember.FemaleMortality
                    ControllerData.FemaleMortality = Value
                Case MortalityStructMember.FemalePercent
                    ControllerData.FemalePercent = Value
                Case MortalityStructMember.FemaleTotal
                    ControllerData.FemaleTotal = Value
                Case MortalityStructMember.FemaleUpdate
                    ControllerData.FemaleUpdate = Value
                Case MortalityStructMember.MaleCulled
                    ControllerData.MaleCulled = Value
                Case MortalityStructMember.MaleMortality
                    ControllerData.MaleMortality = Value
                Case MortalityStructMember.MalePercent
                    ControllerData.MalePercent = Value
                Case MortalityStructMember.MaleTotal
                    ControllerData.MaleTotal = Value
                Case MortalityStructMember.MaleUpdate
                    ControllerData.MaleUpdate = Value
                Case MortalityStructMember.TotalCulled
                    ControllerData.TotalCulled = Value
                Case MortalityStructMember.TotalMortality
                    ControllerData.TotalMortality = Value
                Case MortalityStructMember.TotalPercent
                    ControllerData.TotalPercent = Value
                Case MortalityStructMember.TotalTotal
                    ControllerData.TotalTotal = Value
                Case MortalityStructMember.TotalUpdate
                    ControllerData.TotalUpdate = Value
            End Select
        End Sub
    End Structure

    ''' <summary>
    ''' The order of steps matters here: struct_size is measured before the table is set up and is
    ''' reused for the record and buffer sizes. The column names must also be in the list before
    ''' CreateHistoryDBTable builds the table from them.
    ''' </summary>
    Public Sub New()

        _ShowColumnsHeader = True

        ' This temporary record exists only so that its ControllerData can be measured, and it is
        ' released right after.
        m_objHistoryRecord = New MortalityHistoryRecordData

        ' set record size , according to controller data type
        struct_size = [sizeof](m_objHistoryRecord.ControllerData) ' 36

        ' delete object from memory
        DisposeObject(m_objHistoryRecord)

        ' sets the table name
        m_strTableName = "Mortality"

        ' defines the DB table columns
        m_strListDBTableColumnsNames.AddRange(New String() { _
                                              "TotalMortality", _
                                              "TotalCulled", _
                                              "TotalTotal", _
                                              "TotalPercent", _
                                              "TotalUpdate", _
                                              "MaleMortality", _
                                              "MaleCulled", _
                                              "MaleTotal", _
                                              "MalePercent", _
                                              "MaleUpdate", _
                                              "FemaleMortality", _
                                              "FemaleCulled", _
                                              "FemaleTotal", _
                                              "FemalePercent", _
                                              "FemaleUpdate"})

        ' Creates the DB table according to table name and table columns
        CreateHistoryDBTable()

        ' selects the last row
        select_last_row = True

        ' With the 36-byte record, the buffer below comes to 80 * 36 = 2880 bytes. Both values
        ' depend on struct_size having been set earlier in the constructor.
        m_intRecordSize = struct_size

        ' allocate CAN buffer size - the multiple in the record size is according to the maximum number of records that controller holds
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize

    End Sub


    '' adds a new record received from the controller to the DB table
    Protected Overrides Sub AddReceivedRecordToDB()

        ' gets the next queue record to add
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        ' creates a new row
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        ' Take the record index and using it as unique primary key
        m_objTableRecordToAdd.Item(GrowthDayColumn) = m_objQueueRecord.GrowthDay
        ' GrowthDayColumn and RecordIndex name the key columns, while the values come from the
        ' queued record. Val then reads the stored index back as a number for
        ' m_intListAddedIndexes.
        m_objTableRecordToAdd.Item(RecordIndex) = m_objQueueRecord.RecordIndex

        ' keeps the record index
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item(RecordIndex)))

        ' keeps the updated controller information in the DB table
        m_objTableRecordToAdd.Item("MaleMortality") = m_objQueueRecord.ControllerData.MaleMortality
        m_objTableRecordToAdd.Item("FemaleMortality") = m_objQueueRecord.ControllerData.FemaleMortality
        m_objTableRecordToAdd.Item("TotalMortality") = m_objQueueRecord.ControllerData.TotalMortality
        m_objTableRecordToAdd.Item("MaleCulled") = m_objQueueRecord.ControllerData.MaleCulled
        m_objTableRecordToAdd.Item("FemaleCulled") = m_objQueueRecord.ControllerData.FemaleCulled
        m_objTableRecordToAdd.Item("TotalCulled") = m_objQueueRecord.ControllerData.TotalCulled
        m_objTableRecordToAdd.Item("MaleTotal") = m_objQueueRecord.ControllerData.MaleTotal
        m_objTableRecordToAdd.Item("FemaleTotal") = m_objQueueRecord.ControllerData.FemaleTotal
        m_objTableRecordToAdd.Item("TotalTotal") = m_objQueueRecord.ControllerData.TotalTotal
        ' The three percent counters are divided by 100 before storing, so a raw 1250 becomes
        ' 12.5. The VB / operator always yields a Double, so the fractional part is kept.
        m_objTableRecordToAdd.Item("MalePercent") = m_objQueueRecord.ControllerData.MalePercent / 100
        m_objTableRecordToAdd.Item("FemalePercent") = m_objQueueRecord.ControllerData.FemalePercent / 100
        m_objTableRecordToAdd.Item("TotalPercent") = m_objQueueRecord.ControllerData.TotalPercent / 100
        m_objTableRecordToAdd.Item("MaleUpdate") = m_objQueueRecord.ControllerData.MaleUpdate
        m_objTableRecordToAdd.Item("FemaleUpdate") = m_objQueueRecord.ControllerData.FemaleUpdate
        m_objTableRecordToAdd.Item("TotalUpdate") = m_objQueueRecord.ControllerData.TotalUpdate

        ' adds the row
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


        ' delete object from memory
        DisposeObject(m_objQueueRecord)
        ' Both references are released only after Rows.Add, once the row has been filled and
        ' handed to the table.
        DisposeObject(m_objTableRecordToAdd)

    End Sub


    ''' <summary>
    '''     Copies structure from the buffer received from the controller to the table record data structure,
    '''     or from the table record data structure to a byte buffer
    ''' </summary>
    ''' <param name="data_direction"></param>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' The offset into conv_buf starts at 1, not 0. The same variable goes to every
        ' ElementConverterA call in the loop and to no other statement here, so the position of
        ' each field in the buffer follows the order of the calls below.
        Dim intBufferOffest As Integer = 1

        ' set to "as is" so no warning is shown  - here the controller data does not need to be changed
        Dim shtVal As Short
        Dim intVal As Integer

        ' The loop makes one pass per record in the block. When m_intNofRecordsInBlock is zero,
        ' the body never runs and nothing reaches AdvancedOffsetsAndGrowthDay.
        For Index = 0 To m_intNofRecordsInBlock - 1

            ' set to "as is" so no warning is shown
            m_objHistoryRecord = New MortalityHistoryRecordData

            ' Within each group the buffer order is Total, Male, Female, not the Male, Female,
            ' Total order of the structure. The groups run mortality, culled, total and percent,
            ' then the updates. Swapping any two of these call pairs changes which counter each
            ' buffer value lands in.
            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.TotalMortality, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.MaleMortality, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleMortality, shtVal)


            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.TotalCulled, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.MaleCulled, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleCulled, shtVal)


            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.TotalTotal, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.MaleTotal, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleTotal, shtVal)


            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.TotalPercent, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.MalePercent, shtVal)

            ElementConverterA(conv_buf, shtVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.FemalePercent, shtVal)


            ' The last three fields are read through an Integer instead of a Short, matching the
            ' wider Update counters. Each record therefore takes twelve short reads followed by
            ' three integer reads.
            ElementConverterA(conv_buf, intVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.TotalUpdate, intVal)

            ElementConverterA(conv_buf, intVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.MaleUpdate, intVal)

            ElementConverterA(conv_buf, intVal, data_direction, intBufferOffest)
            m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleUpdate, intVal)

            ' if record received then add it to the queue and close it, if not  increment the growth day to get the next record
            AdvancedOffsetsAndGrowthDay()

        Next

    End Sub

End Class
