' Holds the breeder scale-settings record for table command 99: a weighing-method byte followed by
' one gender byte per scale. InitializeTable picks 2 or 4 scales from the platform type and memory
' version and allocates the record, so it must come before CopyData and the grid methods.
' SetRowsAndColsNum and PrepareMDT apply the same type and version test. This gives the grid one
' row per field and drops the rows for scales 3 and 4 when only 2 exist.
Imports DalnoMex

Public Class BirdScaleSettingBreeder
    Inherits cPlatinumProTable
    Private TotalScale As Byte
    Public ScaleSetting As ScaleSetting_Struct
    Public Class ScaleSetting_Struct
        Public WeightMethod As Byte
        Public ScaleGender() As Byte
        Public Sub New(ByVal TotalScale As Byte)
            ReDim ScaleGender(TotalScale - 1)
        End Sub
    End Class
    Public Sub New()
        MyBase.m_intTableCommandID = 99
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        MyBase.m_boolReadTableSizeFromController = True
    End Sub
    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", 0)
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case MyBase.m_enumPlatinumType
            Case 1101 To 1103, 1107 To 1110, 1118
                ' Only the listed types at memory version 25 or lower get 2 scales; for example,
                ' type 1108 at version 25 gets 2 and at version 26 gets 4. SetRowsAndColsNum
                ' repeats this test and must stay in step with it.
                If Me.m_intMemoryVersion <= 25 Then
                    TotalScale = 2
                Else
                    TotalScale = 4
                End If

            Case Else
                TotalScale = 4
        End Select
        ScaleSetting = New ScaleSetting_Struct(TotalScale)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Byte
        Dim index As Int32 = 1
        ' The field order in conv_buf follows the call order on the shared index: the method
        ' first, then the gender bytes of scales 1 to TotalScale.
        Utilities.ElementConverterA(conv_buf, ScaleSetting.WeightMethod, data_direction, index)
        For i = 0 To TotalScale - 1
            Utilities.ElementConverterA(conv_buf, ScaleSetting.ScaleGender(i), data_direction, index)
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        Select Case MyBase.m_enumPlatinumType
            Case 1101 To 1103, 1107 To 1110, 1118
                If Me.m_intMemoryVersion <= 25 Then
                    ' The rows are the method row plus one per scale, so 3 rows for 2 scales and 5
                    ' for 4.
                    m_intTableTotalRows = 3
                Else
                    m_intTableTotalRows = 5
                End If
            Case Else
                m_intTableTotalRows = 5
        End Select
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim col_num As Byte

        dg_table.Item(0, 1) = ScaleSetting.WeightMethod
        ' Row 0 holds the method and row k + 1 the gender of scale k, all in column 1;
        ' UpdateStruct reads the same cells back.
        For col_num = 0 To TotalScale - 1
            dg_table.Item(col_num + 1, 1) = ScaleSetting.ScaleGender(col_num)
        Next
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim col_num As Byte

        ScaleSetting.WeightMethod = dg_table.Item(0, 1)
        For col_num = 0 To TotalScale - 1
            ScaleSetting.ScaleGender(col_num) = dg_table.Item(col_num + 1, 1)
        Next
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            If Me.m_intMemoryVersion <= 25 Then
                Select Case MyBase.m_enumPlatinumType
                    ' Types 1107 and 1118 use the layer rows and the other 2-scale types use the
                    ' breeder rows; for any other type nothing is removed.
                    Case 1107, 1118
                        RemoveRowMDTByFieldName("BirdScaleSetting_LayerScale3")
                        RemoveRowMDTByFieldName("BirdScaleSetting_LayerScale4")
                    Case 1101 To 1103, 1108 To 1110
                        RemoveRowMDTByFieldName("BirdScaleSetting_BreederScale3")
                        RemoveRowMDTByFieldName("BirdScaleSetting_BreederScale4")
                End Select
            End If

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Scale Setting Breeder", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
End Class
