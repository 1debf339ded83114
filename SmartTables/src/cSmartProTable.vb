Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager

#Region "Smart Pro Section"
''' <summary>
''' Class that reperesent the bases for SMARTPRO tables
''' </summary>
''' <remarks></remarks>
Public Class cSmartProTable
    Inherits cSmartTable
#Region "Properties"
    ''' <summary>
    ''' Reference to DevicesGroupsManager class instance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DevicesGroupsManager() As cDevicesGroupsManager
        Get
            Return m_objDevicesGroupsManager
        End Get
        Set
            m_objDevicesGroupsManager = Value
        End Set
    End Property
    ''' <summary>
    ''' This Property will adjust the table_rows size to maximum rows (* In Smart Pro stations the table size is max HOUSE size, NOT table size). 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property TableSize() As Integer
        Set
            m_intTotalTableDataSize = Value
            ' Rows are recomputed only when the size comes from the controller and the record size
            ' is positive, which avoids dividing by zero. CInt rounds the quotient, so 100 / 30
            ' gives 3 rows.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intTableTotalRows = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
            ' ReDim to n gives n + 1 bytes (0 to n) and discards the previous contents.
            ReDim conv_buf(m_intTotalTableDataSize)

        End Set
        Get
            Return m_intTotalTableDataSize
        End Get

    End Property
#End Region
#Region "Methods"
    Public Sub New()
        ' CopyData indexes this array by DataDirection, so element 0 must stay transmit and
        ' element 1 receive, matching the enum values. Both lambdas ignore their argument.
        m_objCopyData = New Action(Of DataDirection)() {Sub() CopyDataForTransmit(), Sub() CopyDataForReceive()}
    End Sub
    ''' <summary>
    ''' Used in cotroller=Nothing state. Assign default values for the first use of the table.  Calls to Initialize function must call base class rathar than call this sub.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' Copy Data Direction according to CopyTransmitData/CopyReveivedData Methods.
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Stored before the copy runs, so overridden copy routines can read the current direction.
        m_enumDataDirection = data_direction
        ' A direction value other than 0 or 1 has no entry in the array.
        m_objCopyData(data_direction).Invoke(data_direction)
    End Sub
    ''' <summary>
    ''' Copying Data from Transmit Structures to Table Structures (or update transmit buffer)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub CopyDataForTransmit()
        'The action is triggered in CopyData 
    End Sub
    ''' <summary>
    ''' Copy Data From Receive Buffer To Local Table Structures.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub CopyDataForReceive()
        'The action is triggered in CopyData  
    End Sub
    ''' <summary>
    ''' Inserting data to class table display after receiving the data from controller
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <param name="row_num"></param>
    ''' <param name="combo_row_index"></param>
    ''' <param name="header_row_index"></param>
    ''' <param name="combo_strings"></param>
    ''' <remarks></remarks>
    Public Overridable Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, _
                                                          ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

    End Sub
    ''' <summary>
    ''' Copy data from dg_table to the last received structure for transmitting. 
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
    End Sub
#End Region
#Region "Members"
    Protected m_objCopyData() As Action(Of DataDirection)
    Protected m_objDevicesGroupsManager As cDevicesGroupsManager
    Protected m_enumDataDirection As DataDirection
#End Region

End Class
#End Region  ' End Smart PRO Region
