' Holds one scale-settings record that is exchanged with the controller under table command 58,
' and shows one of two views of it, chosen by m_enumAsBroBre. InitializeTable sets the scale count
' (2 or 4) from the platform type and allocates the record. It must therefore run before CopyData
' or the grid methods, all of which index ScaleGender up to TotalScale - 1. CopyData moves the
' whole record through conv_buf in either direction, whatever the view.
' ConvertDataFromStructureToDataTable and UpdateStruct touch only the fields of the current view,
' and SetRowsAndColsNum and PrepareMDT shape the grid to match it.
Imports DalnoMex

Public Class BirdScaleSettingBreAsBro
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Number of scales on this controller. It sets the length of ScaleGender and the loop bounds
    ''' below, and the row count in SetRowsAndColsNum comes from the same platform list.
    ''' </summary>
    Private TotalScale As Byte
    Public ScaleSetting As ScaleSetting_Struct
    Protected m_intSelectedMode As List(Of Int32)
    Public Class ScaleSetting_Struct
        Public ScaleSetting As Byte
        Public WeightMethod As Byte
        Public ScaleGender() As Byte
        ''' <summary>
        ''' ReDim takes an upper bound, so TotalScale - 1 gives exactly TotalScale entries; for
        ''' example, 4 scales give indices 0 to 3.
        ''' </summary>
        Public Sub New(ByVal TotalScale As Byte)
            ReDim ScaleGender(TotalScale - 1)
        End Sub
    End Class
    Public Sub New()
        MyBase.m_intTableCommandID = 58
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        m_intSelectedMode = New List(Of Int32)
        MyBase.m_boolReadTableSizeFromController = True
    End Sub
    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", 0)
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Byte
        m_intSelectedMode.Clear()
        For i = 0 To 5
            m_intSelectedMode.Add(i)
        Next
        Select Case MyBase.m_enumPlatinumType
            ' These platform types get 2 scales. The same list appears in SetRowsAndColsNum, so
            ' changing one without the other puts the row count out of step with the array.
            Case 1101 To 1103, 1107 To 1110, 1118
                TotalScale = 2

            Case Else
                TotalScale = 4
        End Select
        ScaleSetting = New ScaleSetting_Struct(TotalScale)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Byte
        Dim index As Int32 = 1
        ' The same index is passed to every call, so the call order is the field order in
        ' conv_buf: setting, then method, then one gender byte per scale (4 bytes in all for 2
        ' scales).
        Utilities.ElementConverterA(conv_buf, ScaleSetting.ScaleSetting, data_direction, index)
        Utilities.ElementConverterA(conv_buf, ScaleSetting.WeightMethod, data_direction, index)
        For i = 0 To TotalScale - 1
            Utilities.ElementConverterA(conv_buf, ScaleSetting.ScaleGender(i), data_direction, index)
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumAsBroBre
            ' When m_enumAsBroBre is neither 0 nor 1, the row count is left as it was.
            Case 0
                m_intTableTotalRows = 1
            Case 1
                Select Case MyBase.m_enumPlatinumType
                    Case 1101 To 1103, 1107 To 1110, 1118
                        ' One row for the weighing method plus one per scale: 1 + 2 = 3 here, and
                        ' 1 + 4 = 5 below.
                        m_intTableTotalRows = 3
                    Case Else
                        m_intTableTotalRows = 5
                End Select


        End Select
        m_intTableTotalColumns = 2
    End Sub


    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' View 0 keeps only the broiler row and drops the breeder method and all four scale
            ' rows; view 1 drops only the broiler row.
            Select Case Me.m_enumAsBroBre
                Case 0
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreederMethod")
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreAsBroScale1")
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreAsBroScale2")
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreAsBroScale3")
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreAsBroScale4")


                Case 1
                    Me.RemoveRowMDTByFieldName("BirdScaleSetting_BreAsBro_Bro")


            End Select

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Scale Setting ", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim col_num As Byte

        Select Case m_enumAsBroBre
            Case 0
                dg_table.Item(0, 1) = ScaleSetting.ScaleSetting

            Case 1
                dg_table.Item(0, 1) = ScaleSetting.WeightMethod
                ' col_num is used as a row index: the gender of scale k goes to row k + 1, column
                ' 1, under the method in row 0.
                For col_num = 0 To TotalScale - 1
                    dg_table.Item(col_num + 1, 1) = ScaleSetting.ScaleGender(col_num)
                Next

        End Select

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim col_num As Byte

        Select Case m_enumAsBroBre
            Case 0
                ' Only the fields of the current view are read back; the others keep their values
                ' and are still sent by CopyData.
                ScaleSetting.ScaleSetting = dg_table.Item(0, 1)
            Case 1
                ScaleSetting.WeightMethod = dg_table.Item(0, 1)
                For col_num = 0 To TotalScale - 1
                    ScaleSetting.ScaleGender(col_num) = dg_table.Item(col_num + 1, 1)
                Next
        End Select

    End Sub


End Class
