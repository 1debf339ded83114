' Provides the ventilation and curtain settings table by picking a layer or broiler variant of the
' levels table in InitializeTable and forwarding the data, menu, grid, validation and range calls
' to it. InitializeTable must run before the forwarding members, because they all go through the
' object chosen there. This class itself keeps only the menu-availability message and the fixed
' row count.
Imports ControllerConfiguration.Data
Imports ControllerConfiguration.Core
Public Class VentAndCurtain

    Inherits cPlatinumProTable

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        ' The base initialization runs before m_enumPlatinumType is read to choose the variant.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Only PlatinumLay gets the layers variant, and every other type falls to the broiler
        ' variant.
        If m_enumPlatinumType = Flock.FlockTypes.PlatinumLay Then
            Me.m_objActiveObject = New VentAndCurtainLevelsLayers
        Else
            Me.m_objActiveObject = New VentAndCurtainLevelsBro
        End If
       
        ' The chosen object gets the same preferences and related objects, so it is ready for the
        ' forwarded calls.
        Me.m_objActiveObject.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    ''' <summary>
    ''' An empty result means no message to show, whether because the table can already open or
    ''' because no case below matches.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim strDisplayMsg As String = String.Empty
        Dim li As New List(Of String) 'count how many ventsinlet and curtains types are define
        If Not m_boolVentAndCurtainTableCanOpen Then
            Dim boolCheck As Boolean = False
            If Me.MinimumVentilation = DalnoMex.YES_NO.yes Then
                li.AddRange({"InletOpen", "AtticOpen"})
            End If
            If Me.TunnelVentilation = DalnoMex.YES_NO.yes Then
                li.AddRange({"TunnelOpen"})
            End If

            ' With minimum and tunnel ventilation both set to yes, the list holds 2 + 1 = 3
            ' entries, which gives the no-inlet key, while either option alone gives 2 or 1
            ' entries and no message.
            Select Case li.Count
                Case 3
                    strDisplayMsg = "LangKey_NoInletDefineMsg"
                Case 4
                    If boolCheck Then
                        strDisplayMsg = "LangKey_NoTunnelInletDefine"
                    Else
                        strDisplayMsg = "LangKey_NoCurtainsDefine"
                    End If

            End Select
        End If

        Return strDisplayMsg
    End Function

    ''' <summary>
    ''' Set TableTotalRows and TableTotalCols values
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' Only the row count is set here, at 30.
        m_intTableTotalRows = 30
    End Sub

    ''' <summary>
    ''' Enter structure data to table data
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        m_objActiveObject.CopyData(data_direction)
    End Sub
    ''' <summary>
    ''' Prepare meun dictionary according to device feature
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Return m_objActiveObject.PrepareMDT(SelectedLanguage, isWeb)
    End Function

    ''' <summary>
    ''' Prepare rotemtable
    ''' </summary>
    ''' <param name="dg_table"></param>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        m_objActiveObject.ConvertDataFromStructureToDataTable(dg_table, SelectedLanguage)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is passed by reference, so a value set by the active object reaches this
        ' caller.
        m_objActiveObject.UpdateStruct(dg_table, AbortTransmit)
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As Data.DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Return Me.m_objActiveObject.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As Data.DataTable) As DalnoMex.CheckValidationResult
        Return m_objActiveObject.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
    End Function

End Class
