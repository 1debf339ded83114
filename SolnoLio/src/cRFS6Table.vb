#Region " Options "
Option Strict Off 'On
Option Explicit On

Imports System.Math
Imports System.IO
Imports DalnoMex
Imports System.Collections.Generic
#End Region
''' <summary>
''' This class represents RFS6 Controller (inherited from cTable)  
''' </summary> 
Public Class cRFS6Table
    Inherits cTable

    '----------------------------------------------------------------------------------------------------------------
    '===============================================--- Delegates ---===============================================
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String
    '===============================================--- Fields ---===============================================
#Region " Fields "

    '''<summary>Hold the value of the set temperature selected by the user</summary> 
    Protected m_intSetTemperature As Short
    '''<summary>Holds the value of the zero presure</summary>
    Protected m_snlZeroPressure As Single
    '''<summary>Holds the value of the target pressure</summary>
    Protected m_snlTargetPressure As Single
    '''<summary>Holds the value of the temperature sensors attached  to the tunnel controller</summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)
    '''<summary>Array varible that holds the value of feed inventory in the farm (it is used in models: PFC4 & RFS4T)</summary>
    Protected m_snlArrayFeedInventory As Single()
    '''<summary>Array variable that holds the value of relays status</summary>   
    Protected m_enumArrayRelayStatus As RelayStatus()
    '''<summary>Holds the array of analog outputs</summary>  
    Protected m_arrayAnalogOutputs As Object()
    ''' <summary>
    ''' Holds Type of Velvono Controller.
    ''' False mean that Arm Components are old (big).
    ''' True mean that Arm Components are new (litle).
    ''' Defualt volue is false
    ''' </summary>
    Protected m_boolArmControllerType As Boolean
    ''' <summary>
    ''' Nothing in this class reads or writes this count.
    ''' </summary>
    Protected _NofAnalogInputCards As Integer
    ''' <summary>
    ''' This class has no property to assign this delegate, so it stays Nothing unless a subclass
    ''' sets it.
    ''' </summary>
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate
    ''' <summary>
    '''     A feed cycl starts as soon as the last one is finished. (Tunnel and Environment only)
    ''' </summary>
    Protected m_boolFeedCycleInCycle As Boolean
    ''' <summary>
    ''' Holds the index of the selected curve for the programs which use top curve and base curve.
    ''' the variable can get the values: CURVE_A=0, CURVE_B=1, CURVE_C = 2 (Tunnel and Environment only)
    ''' </summary>
    Protected m_enumCurveSelector As Integer

    'Bit 0 = Drop, 1= lift, 2= Swing, 3= Conv.B, 4= Boom left, 5= Boom Right, 6= Smooth 
    Protected m_enumRFS6Type As Byte
    'The number of spill lines in this configuration 
    Protected m_ByteRFS6LineQty As Byte

#End Region

#Region " Properties "

    '================================================--- Get/Set the RFS6 type ---===========================================
    'Sets/Gets the type bits of the RFS6 configuration
    Public Property RFS6Type() As Byte
        Get
            ' The value is a bit set, not a single choice. Bit 0 is Drop, 1 lift, 2 Swing, 3
            ' Conv.B, 4 Boom left, 5 Boom Right and 6 Smooth, so several bits can be set together.
            Return m_enumRFS6Type
        End Get
        Set(ByVal Value As Byte)
            ' Any byte is stored as given, with no check. Bit 7 has no meaning listed in the field
            ' comment.
            m_enumRFS6Type = Value
        End Set
    End Property

    '================================================--- Get/Set the number of lines ---===========================================
    'Sets/Gets the number of spill lines in this configuration
    Public Property Lines_Qty() As Byte
        Get
            ' The number of spill lines as stored. No range is enforced here, so zero is a
            ' possible value.
            Return m_ByteRFS6LineQty
        End Get
        Set(ByVal Value As Byte)
            ' Stored without validation. Code that sizes per-line data from this value must accept
            ' 0.
            m_ByteRFS6LineQty = Value
        End Set
    End Property

#End Region

#Region "Methods"


#Region "Copy Data PRFS6 To Table"

#Region "Copy All Data"
    ''' <summary>
    ''' Copy parameters data between (PFC5/chicken and pig) from structure to table or vice versa.
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub

#End Region

#End Region

#Region "Copy data controller table to GRID"
    ''' <summary>
    ''' Set Number of columns and rows of Table object.
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub SetRowsAndColsNum()
    End Sub


    ''' <summary>
    ''' Convert Table Data To GridData.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
    End Sub


#End Region

#Region "Copy data GRID to Controller Table"

    ''' <summary>
    ''' Update controller table
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    End Sub


#End Region

#Region "Collect_CopyData"

    ''' <summary>
    ''' Collect_CopyData physically is from mat file into ram
    ''' The parameters here aren't class properties but input/output
    ''' parameters because the relevant class properties are not implemented yet.
    ''' </summary>
    ''' <param name="Length"></param>
    ''' <remarks></remarks>
    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
    End Sub

#End Region


#End Region


End Class
