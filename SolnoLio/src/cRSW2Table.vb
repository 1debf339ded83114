Imports System.Collections.Generic
Imports DalnoMex
Imports System.Windows.Forms
Imports System.Reflection

''' <summary>
''' Table model for RSW2 controllers. It declares its own fields rather than sharing those of
''' the Platinum tables, and RSW2Type records which RSW2 variant the table holds.
''' </summary>
Public Class cRSW2Table : Inherits cTable
    ' Declare all module (global for cRSW2Table class usage) variables below
    ' Variables defined in cTable.vb will have protected modifier
    ' (Add m_ char preffix for name, as in cTable.vb)

    Protected m_intSetTemperature As Short

    Protected m_snlZeroPressure As Single

    Protected m_snlTargetPressure As Single

    ''' <summary>
    ''' Created empty at construction, so it is never Nothing unless reassigned.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)

    Protected m_snlArrayFeedInventory() As Single

    Protected m_enumArrayRelayStatus() As RelayStatus

    Protected m_arrayAnalogOutputs() As Object

    Protected m_boolArmControllerType As Boolean

    Protected _NofAnalogInputCards As Integer

    ''' <summary>
    ''' A nested type, separate from the same-named delegates of the Platinum tables. Delegate
    ''' instances of one cannot be assigned where another is expected.
    ''' </summary>
    Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate

    ''' <summary>
    ''' IsFeedByQty and IsFeedByCycle are stored independently; setting one leaves the other
    ''' unchanged, so both can be True at once.
    ''' </summary>
    Protected m_boolFeedByQty As Boolean

    Protected m_boolFeedCycle As Boolean

    Protected m_enumRSW2Type As DalnoMex.RSW2_TYPES

#Region " Properties "
    Public Property IsFeedByQty() As Boolean
        Get
            Return Me.m_boolFeedByQty
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolFeedByQty = value
        End Set
    End Property

    Public Property IsFeedByCycle() As Boolean
        Get
            Return Me.m_boolFeedCycle
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolFeedCycle = value
        End Set
    End Property

    Public Property RSW2Type() As DalnoMex.RSW2_TYPES
        Get
            Return Me.m_enumRSW2Type
        End Get
        Set(ByVal value As DalnoMex.RSW2_TYPES)
            Me.m_enumRSW2Type = value
        End Set
    End Property

    ''' <summary>
    ''' Sizing the table also makes its buffer (upper bound the size, as cTable.ReadData makes it),
    ''' so a table written without being read first has one.
    ''' </summary>
    Public Overrides Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
            ReDim conv_buf(m_intTotalTableDataSize)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Copy data to structure or from structure.
    ''' </summary>
    ''' <param name="data_direction">Enum DataDirection value: ConvertForTablet  or  ConvertForTransmit</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
    End Sub

    ''' <summary>
    ''' Set rows number and  columns number for RSW2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    ''' <summary>
    ''' Initialize RSW2 datagrid with data from data structures
    ''' </summary>
    ''' <param name="dg_table">RSW2 datagrid</param>
    ''' <param name="SelectedLanguage">Lang enum value, selected language</param>
    ''' <remarks>Overrides cTable.ConvertDataFromStructureToDataTable method.</remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
    End Sub

    ''' <summary>
    ''' Update data structures with data from RSW2 datagrid
    ''' </summary>
    ''' <param name="dg_table">RSW2 datagrid</param>
    ''' <param name="AbortTransmit">Optional parameter, Boolean, when True, transmit aborted</param>
    ''' <remarks>Overrides cTable.UpdateStruct</remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)


    End Sub
    ''' <summary>
    ''' Read and Write data from and into cell value
    ''' </summary>
    ''' <param name="length"></param>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub

End Class
