' Combines the growth day, the flock number and a new-flock flag into one three-row grid. The
' flock number and the flag are separate commands, each in its own companion object created by
' InitializeTable, so InitializeTable must run before any copy, display or send. CopyData moves
' the growth day and then asks each companion to convert its own buffer in the same direction.
' TransmitData sends the three commands one after another and stops at the first failure.
' GetMinMaxValue supplies the edit limits for each row, and CheckValidation accepts any value.
Imports SolnoLio

Public Class GrowthDay
    Inherits cPlatinumProTable

    Private m_objFlockNum As FlockNum
    Private m_objNewFlock As NewFlock
    Private m_boolNewFlock As Boolean = False
    Private m_boolDeleteAlarmHistory As Boolean = False
    ''' <summary>
    ''' The flock number as last shown in the grid. PrevFlockNumber exposes it, so it still holds
    ''' the controller's number after the user edits FlockNumber.
    ''' </summary>
    Private m_intCurrentControllerFlockNumber As Integer
    ''' <summary>
    ''' The growth day as last read from the device. Grid edits do not change it.
    ''' </summary>
    Private m_intControllerGrowthDay As Short

    Public Sub New()
        m_intTableCommandID = 11
        _ShowColumnsHeader = False
    End Sub

    Public Property Day() As Short
        Get
            ' m_intGrowthDay is inherited. It holds the edited value that gets sent.
            Return m_intGrowthDay
        End Get
        Set(ByVal value As Short)
            m_intGrowthDay = value
        End Set
    End Property

    Public Property IsNewFlock() As Boolean
        Get
            Return m_boolNewFlock
        End Get
        Set(value As Boolean)
            m_boolNewFlock = value
        End Set
    End Property

    Public ReadOnly Property PrevFlockNumber() As Integer
        Get
            Return m_intCurrentControllerFlockNumber
        End Get
    End Property

    Public ReadOnly Property NewFlock() As Boolean
        Get
            ' The companion's byte converts to Boolean, so any nonzero flag gives True.
            Return m_objNewFlock.iw
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Every later override dereferences these companions. If this has not run, the null
        ' reference is caught and logged, and nothing is converted or sent.
        m_objFlockNum = CreateObjectReference("FlockNum", True, True)
        m_objNewFlock = CreateObjectReference("NewFlock", True, True)

    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Try
            If conv_buf Is Nothing Then
                ' The buffer is allocated only when it is missing, with three elements. An
                ' existing buffer keeps its size.
                ReDim conv_buf(2)
            End If

            DalnoMex.Utilities.ElementConverterA(conv_buf, m_intGrowthDay, data_direction)

            ' Variables
            If data_direction = DalnoMex.DataDirection.FromDeviceToPC Then
                ' Only a read from the device records the value, so edits and sends leave it at
                ' what the controller last reported.
                m_intControllerGrowthDay = m_intGrowthDay
            End If

            m_objNewFlock.CopyData(data_direction)
            m_objFlockNum.CopyData(data_direction)

        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("GrowthDay & Flock", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        Try
            ' Taken here, before any edit, which is why PrevFlockNumber still gives the pre-edit
            ' number later.
            m_intCurrentControllerFlockNumber = m_objFlockNum.FlockNumber

            dg_table.AddData(m_objFlockNum.FlockNumber, 0, 1)
            dg_table.AddData(m_intGrowthDay, 1, 1)
            dg_table.AddData(m_objNewFlock.iw, 2, 1)

            UpdateHelpArray(dg_table)

        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("GrowthDay & Flock", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try

    End Sub

    ' Used for GUI operations
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Try
            m_objFlockNum.FlockNumber = dg_table(0, 1)
            m_intGrowthDay = dg_table(1, 1)
            m_objNewFlock.iw = dg_table(2, 1)

        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("GrowthDay & Flock", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub


    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' The shared limits object is reset on every call. Any row other than 0, 1 or 2 gets the
        ' range 0 to 0.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' For example, MemoryVersion 21 gives row 1 a range of -2 to 999, and version 22 or higher
        ' gives -7 to 999.
        Select Case row_num
            Case 0
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999999
            Case 1
                If Me.MemoryVersion >= 22 Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = -2
                End If
                m_objNumricMinMaxValue.MaxValue = 999
            Case 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 1
        End Select

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Valid
        m_objCheckValidationResult.ErrorMsg = ""

        ' No range check is made here. The limits come from GetMinMaxValue.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value : help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        Try
            ' Each companion packs its value into its own buffer before any send.
            m_objNewFlock.CopyData(DalnoMex.DataDirection.FromPCToDevice)
            m_objFlockNum.CopyData(DalnoMex.DataDirection.FromPCToDevice)

            ' Sends go in the order growth day, flock number, new flock. The first failure throws,
            ' the remaining tables are not sent, and the catch logs the error and returns False.
            Dim ret = MyBase.TransmitData(Primery, offset)
            If Not ret Then
                Throw New Exception("Transmitting growth day failed")
            End If

            Dim ret2 = (ret And ret = m_objFlockNum.TransmitData(Primery, offset))
            If Not ret2 Then
                Throw New Exception("Transmitting Flock Number failed")
            End If

            Dim ret3 = (ret2 And m_objNewFlock.TransmitData(Primery, offset))
            If Not ret3 Then
                Throw New Exception("Transmitting New Flock failed")
            End If

            Return ret3
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("GrowthDay & Flock", "TransmitData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Add variables that need to be read from the device
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' The Short is boxed when it is added, so the list gets the value at this moment and not a
        ' live link to the field.
        VariablesList.Add(m_intControllerGrowthDay)
    End Sub

End Class

''' <summary>
''' The flock number, sent and received as its own command. GrowthDay reads and sets it through
''' FlockNumber.
''' </summary>
Public Class FlockNum
    Inherits SolnoLio.cEmptyTable


#Region "Variables"
    Private m_intFlockNumber As Integer
#End Region

    Public Sub New()
        m_intTableCommandID = 13
    End Sub

    Public Property FlockNumber() As Integer
        Get
            Return m_intFlockNumber
        End Get
        Set(ByVal value As Integer)
            m_intFlockNumber = value
        End Set
    End Property

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Try
            ' Converts using the buffer as it stands. Errors are logged with their message only
            ' and are not rethrown.
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_intFlockNumber, data_direction)
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("FlockNum", "CopyData", 0, 0, ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' A one-byte flag sent as its own command. GrowthDay shows it as row 2 with a range of 0 to 1.
''' </summary>
Public Class NewFlock
    Inherits SolnoLio.cEmptyTable


#Region "Variables"
    Private m_intNewFlock As Byte
#End Region

    Public Sub New()
        m_intTableCommandID = 94
    End Sub

    Public Property iw() As Byte
        Get
            Return m_intNewFlock
        End Get
        Set(ByVal value As Byte)
            m_intNewFlock = value
        End Set
    End Property

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Try
            ' The buffer is reallocated on every call, in both directions.
            ReDim conv_buf(1)   ' 2 Bytes 

            DalnoMex.Utilities.ElementConverterA(conv_buf, m_intNewFlock, data_direction)
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("NewFlock", "CopyData", 0, 0, ex.Message)
        End Try
    End Sub

End Class
