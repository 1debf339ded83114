' Maps a menu and table name pair to a constructor for the matching table object. The constructor
' fills a sorted map from keys like "[HOT KEY]->DrainStatus" to parameterless creators that set
' m_objTable. CreateTable builds the key, runs the creator and returns the table, or Nothing when
' no key matches.
Imports SolnoLio

Public Class IrrigationTableFactory

    Private m_strMenuName As String
    Private m_strRequestedTableName As String
    Private m_strTableKeyName As String
    Private m_objTable As cTable
    Private m_objTablesMenusFunctions As SortedList(Of String, System.Action)
    Protected m_intMemoryVersion As Int16

    Public Sub New(ByVal MemoryVersion As TableVersion)
        m_intMemoryVersion = MemoryVersion
        m_objTablesMenusFunctions = New SortedList(Of String, System.Action)
        SetTablesMenuFunctionsPointers()
    End Sub

    Public Function CreateTable(ByVal MenuName As String, ByVal TableKeyName As String) As cTable
        m_strMenuName = MenuName.ToUpper
        m_strRequestedTableName = TableKeyName
        ' Only the menu name is upper-cased, so CreateTable("Hot Key", "DrainStatus") finds "[HOT
        ' KEY]->DrainStatus", but the table name must match the registered case.
        m_strTableKeyName = String.Format("[{0}]{1}{2}", m_strMenuName, "->", m_strRequestedTableName)
        ' Cleared so a missed key returns Nothing instead of the table from an earlier call.
        m_objTable = Nothing
        If m_objTablesMenusFunctions.ContainsKey(m_strTableKeyName) Then
            m_objTablesMenusFunctions(m_strTableKeyName).Invoke()
        End If
        Return m_objTable
    End Function
    Private Sub SetTablesMenuFunctionsPointers()
        AddHotKeysMenuTableCreators()

    End Sub
    ''' <summary>
    ''' SortedList.Add throws on a duplicate key, so each key can be registered once.
    ''' </summary>
    Private Sub AddHotKeysMenuTableCreators()
        m_objTablesMenusFunctions.Add("[HOT KEY]->EC_PH_Status", AddressOf CreateEC_PH_Status)
        m_objTablesMenusFunctions.Add("[HOT KEY]->FilterFlushingStatus", AddressOf CreateFilterFlushingStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->ProgramStatus", AddressOf CreateProgramStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->IrrigationProcess", AddressOf CreateIrrigationProcess)
        m_objTablesMenusFunctions.Add("[HOT KEY]->ClimateStatus", AddressOf CreateClimateStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->PressureStatus", AddressOf CreatePressureStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->DrainStatus", AddressOf CreateDrainStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->WeatherStation", AddressOf CreateWeatherStation)
    End Sub
#Region "Hot Key Menu "
    Private Sub CreateEC_PH_Status()
        m_objTable = New HK_EC_PH_Status
    End Sub
    Private Sub CreateFilterFlushingStatus()
        m_objTable = New HK_FilterFlushingStatus
    End Sub
    Private Sub CreateProgramStatus()
        m_objTable = New HK_ProgramStatus
    End Sub
    Private Sub CreateIrrigationProcess()
        m_objTable = New HK_IrrigationProcess
    End Sub
    Private Sub CreateClimateStatus()
        m_objTable = New HK_ClimateStatus
    End Sub
    Private Sub CreatePressureStatus()
        m_objTable = New HK_PressureStatus
    End Sub
    Private Sub CreateDrainStatus()
        m_objTable = New HK_DrainStatus
    End Sub
    Private Sub CreateWeatherStation()
        m_objTable = New HK_WeatherStation
    End Sub
#End Region
End Class
