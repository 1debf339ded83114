' Exposes a history table whose data, settings and controller operations come from the object held
' in m_objActiveObject. The only field this class writes itself is the table command ID. That ID
' starts as DUMMY_COMMAND_ID in the constructor and is kept even while no active object is
' attached; once one is attached, reads come from that object instead. Initialization runs in the
' base class, while reading, converting, copying, validation and metadata preparation are passed
' straight through, some after a cast to cTable. Completion is judged by running CalculatedRecords
' first and then reading the active object's count of records still to complete.
Imports System.Collections.Generic
Imports SolnoLio
Imports DalnoMex
Imports ControllerConfiguration
Imports DevicesGroupsManager


'כאשר עובדים עם טבלת היסטוריה שלא נתמכת בבקר יש ליצור קובץ זה ולכללו בעת הצורך
'בקובץ זה מופיעות הפונקציות שרשאים ללמום אל הבקר בלבד
'אותן פונקציות נקראות פאסיביות

''' <summary>
''' A history wrapper that forwards to m_objActiveObject. Getters without a Nothing check throw when
''' no active object is attached. The guarded setters drop the value in that case, so it is not kept
''' for later.
''' </summary>
Public Class cPlatinumHistoryTableCreator
    Inherits cPlatinumProHistoryTable

    Public Overrides Property TableCmd() As Short
        Get
            ' With no active object, the locally stored ID answers, which is DUMMY_COMMAND_ID
            ' unless a caller has set another value.
            If m_objActiveObject Is Nothing Then
                Return m_intTableCommandID
            Else
                ' TableCmd is read through a cTable cast, so an attached active object that is not
                ' a cTable throws InvalidCastException here.
                Return DirectCast(m_objActiveObject, cTable).TableCmd
            End If
        End Get
        Set(ByVal value As Short)
            ' The value is stored locally first, so it survives while no active object is
            ' attached. It is written to the active object only when that object's ID differs, so
            ' setting 7 on an object already holding 7 makes no write.
            m_intTableCommandID = value
            If m_objActiveObject IsNot Nothing AndAlso DirectCast(m_objActiveObject, cTable).TableCmd <> value Then
                DirectCast(m_objActiveObject, cTable).TableCmd = value
            End If
        End Set
    End Property

    Public Overrides Property Configurator() As clsControllerConfiguratorManager
        Get
            Return m_objActiveObject.Configurator
        End Get
        Set(ByVal value As clsControllerConfiguratorManager)
            If m_objActiveObject IsNot Nothing Then
                m_objActiveObject.Configurator = value
            End If
        End Set
    End Property

    Public Overrides Property DevicesGroupsManager() As cDevicesGroupsManager
        Get
            Return m_objActiveObject.DevicesGroupsManager
        End Get
        Set(ByVal value As cDevicesGroupsManager)
            If m_objActiveObject IsNot Nothing Then
                m_objActiveObject.DevicesGroupsManager = value
            End If
        End Set
    End Property

    Public ReadOnly Property AddedIndexes() As List(Of Object)
        Get
            ' Callers get Nothing and False from these two when no active object is attached,
            ' rather than an exception.
            If m_objActiveObject Is Nothing Then
                Return Nothing
            Else
                Return m_objActiveObject.AddedIndexes
            End If
        End Get
    End Property

    Public ReadOnly Property DequeueThreadIsRunning() As Boolean
        Get
            If m_objActiveObject Is Nothing Then
                Return False
            Else
                Return m_objActiveObject.DequeueThreadIsRunning
            End If
        End Get
    End Property

    Public Property SaveHistoryTableDatabaseFunction() As Action(Of System.Data.DataTable)
        Get
            Return m_objActiveObject.SaveHistoryTableDatabaseFunction
        End Get
        Set(ByVal value As Action(Of System.Data.DataTable))
            If m_objActiveObject IsNot Nothing Then
                m_objActiveObject.SaveHistoryTableDatabaseFunction = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property TableSignature() As String
        Get
            Return m_objActiveObject.TableSignature
        End Get
    End Property

    ''' <summary>
    ''' Neither direction checks for an active object. Unlike the guarded setters above, this setter
    ''' throws rather than dropping the value when none is attached, and the same holds for TableDB
    ''' and LogReadHistory below.
    ''' </summary>
    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return m_objActiveObject.CurrentControllerTableIndex
        End Get
        Set(ByVal value As Long)
            m_objActiveObject.CurrentControllerTableIndex = value
        End Set
    End Property

    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_objActiveObject.PCTableIndex
        End Get
        Set(ByVal value As Long)
            ' The stored index is the value set, so setting 5 and reading back
            ' gives 5.
            m_objActiveObject.PCTableIndex = value
        End Set
    End Property

    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return m_objActiveObject.TableDB
        End Get
        Set(ByVal value As System.Data.DataTable)
            m_objActiveObject.TableDB = value
        End Set
    End Property

    Public Property LogReadHistory() As Boolean
        Get
            Return m_objActiveObject.LogReadHistory
        End Get
        Set(ByVal value As Boolean)
            m_objActiveObject.LogReadHistory = value
        End Set
    End Property

    Public Overrides ReadOnly Property RelatedTableDBTableNames() As List(Of String)
        Get
            Return m_objActiveObject.RelatedTableDBTableNames
        End Get
    End Property

    Sub New()
        ' TableCmd returns this placeholder until a caller sets another ID or an active object is
        ' attached.
        m_intTableCommandID = DUMMY_COMMAND_ID
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' Initialization runs in the base class rather than in the active object, unlike most
        ' other members here.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Protected Overrides Function AllRecordsReceived() As Boolean
        ' CalculatedRecords runs before TotalNofRecordsToComplete is read. The table counts as
        ' complete only when that count is zero.
        Me.CalculatedRecords()
        ' IIf returns Object, which is converted back to Boolean. A remaining count of 3 gives
        ' False, and 0 gives True.
        Return IIf(m_objActiveObject.TotalNofRecordsToComplete = 0, True, False)
    End Function

    Public Overrides Sub LoadRelatedTableData()
        m_objActiveObject.LoadRelatedTableData()
    End Sub

    Public Overrides Function VerifyRelatedTableData(ByVal RelatedTableData As Object, Optional ByVal RelatedTableSavedData As System.Data.DataTable = Nothing) As Boolean
        ' Always returns True, so related table data is accepted without comparison.
        Return True
    End Function

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Menu display, validation, min/max and MDT preparation go through a cTable cast, while
        ' conversion, copying and struct updates call the active object directly. An active object
        ' that is not a cTable therefore fails only in the cast members.
        Return DirectCast(m_objActiveObject, cTable).TableMenuCanBeDisplay
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        m_objActiveObject.ConvertDataFromStructureToDataTable(dg_table, SelectedLanguage)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        m_objActiveObject.CopyData(data_direction)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_objActiveObject.SetRowsAndColsNum()
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is handed on by the caller's reference. If the active object's parameter
        ' is also ByRef, any value it writes there reaches the caller.
        m_objActiveObject.UpdateStruct(dg_table, AbortTransmit)
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
        Return DirectCast(m_objActiveObject, cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
    End Function

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Return DirectCast(m_objActiveObject, cTable).GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' The active object is called with the given isWeb.
        Return DirectCast(m_objActiveObject, cTable).PrepareMDT(SelectedLanguage, isWeb)
    End Function

    Public Overrides Sub LoadAlarmsFile(ByVal SelectedLanguage As DalnoMex.Lang, ByVal FullFileName As String)
        ' The language and full file name are passed on unchanged, and no check on the path
        ' happens at this level.
        m_objActiveObject.LoadAlarmsFile(SelectedLanguage, FullFileName)
    End Sub
End Class
