' Holds the global-settings record as a fixed structure, converts it to and from the controller
' buffer, and presents sexed or mixed mode, uniformity range, curve selection and, when supported,
' weigh-on-feed as grid rows. CopyDataForReceive handles every field in declared order for both
' directions, so subclasses that show other fields still move the whole record. Editing the first
' row also sets the program-wide scale mode, which BirdScaleSetting reads to pick its layout. Row
' count, metadata rows and conversions all depend on Table_Version and m_boolFeedCycleInCycle and
' must stay in step.
Option Infer Off

Imports DalnoMex
Imports SolnoLio

Public Class GlobalSetting
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Field order matches the conversion order in CopyDataForReceive: ten bytes followed by two
    ''' Short times.
    ''' </summary>
    Protected Structure GlobalSetting_Struct
        Dim SexedOrMixed As Byte
        Dim UniformityRange As Byte
        Dim CurveSelect As Byte
        Dim HiRangeForSexed As Byte
        Dim LowRangeForSexed As Byte
        Dim FemaleHiRangeForMixed As Byte
        Dim FemaleLowRangeForMixed As Byte
        Dim MaleHiRangeForMixed As Byte
        Dim MaleLowRangeForMixed As Byte
        Dim WeighOnFeed As Byte
        Dim BeginTime As Short
        Dim EndTime As Short
    End Structure
    Protected m_structGlobalSetting As GlobalSetting_Struct
    Public ReadOnly Property CurveSelector As Byte
        Get
            Return m_structGlobalSetting.CurveSelect
        End Get
    End Property

    Public Sub New()
        m_intTableCommandID = &H3A
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Reads come from the program setup, while writes only store m_enumScaleMode, which the
    ''' subclass's row sizing and conversions read.
    ''' </summary>
    Public Overrides Property ScaleMode As ScaleMode
        Get
            Return m_objProgramSetup.ScaleMode
        End Get
        Set(value As ScaleMode)
            m_enumScaleMode = value
        End Set
    End Property


    Public Overrides Function TableMenuCanBeDisplay() As String
        Return ""
    End Function

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try


            ' The weigh-on-feed row exists only from table version 2 with feed cycle in cycle on,
            ' matching the fourth row in SetRowsAndColsNum.
            If Me.Table_Version >= 2 AndAlso Not m_boolFeedCycleInCycle Then
                Me.RemoveRowMDTByFieldName("GlobalSetting_WeighOnFeed")
            End If

            Me.UpdateMetadataTableProperty()

            Return True
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("Global Setting", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString())
            Return False
        End Try
    End Function


    Protected Overrides Sub CopyDataForReceive()
        Dim index As Integer = 1
        Try


            ' Conversion starts at buffer position 1 and the same index variable goes to every
            ' call, so this call order fixes each field's place in conv_buf; m_enumDataDirection
            ' decides whether fields are read from or written to the buffer.
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.sexedormixed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.uniformityrange, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.curveselect, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.hirangeforsexed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.lowrangeforsexed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.femalehirangeformixed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.femalelowrangeformixed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.malehirangeformixed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.malelowrangeformixed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.WeighOnFeed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.begintime, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structGlobalSetting.endtime, m_enumDataDirection, index)
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("Scale", "CopyDataForReceive", 0, 0, ex.Message)
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Transmitting reuses the receive routine because the direction comes from
        ' m_enumDataDirection.
        CopyDataForReceive()
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        ' Three rows, or four when the table version is at least 2 and feed cycle in cycle is on.
        If Me.Table_Version >= 2 Then
            If m_boolFeedCycleInCycle Then
                m_intTableTotalRows = 4
            Else
                m_intTableTotalRows = 3
            End If
        Else
            m_intTableTotalRows = 3
        End If
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Try

            dg_table(0, 1) = m_structGlobalSetting.SexedOrMixed
            dg_table(1, 1) = m_structGlobalSetting.UniformityRange
            dg_table(2, 1) = m_structGlobalSetting.CurveSelect
            If Me.Table_Version >= 2 AndAlso m_boolFeedCycleInCycle Then
                dg_table(3, 1) = m_structGlobalSetting.WeighOnFeed
            End If

            Call UpdateHelpArray(dg_table)
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("Scale", "ConvertDataFromStructureToDataTable", 0, 0, ex.Message)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try


            m_structGlobalSetting.SexedOrMixed = dg_table(0, 1)
            m_structGlobalSetting.UniformityRange = dg_table(1, 1)
            m_structGlobalSetting.CurveSelect = dg_table(2, 1)
            ' The chosen mode byte is written to the program setup, so mode-dependent tables such
            ' as BirdScaleSetting follow it on their next preparation.
            m_objProgramSetup.ScaleMode = (m_structGlobalSetting.SexedOrMixed)
            If Me.Table_Version >= 2 AndAlso m_boolFeedCycleInCycle Then
                m_structGlobalSetting.WeighOnFeed = CByte(dg_table(3, 1))
            End If

        Catch ex As Exception
            Call Utilities.WriteErrorToFile("Scale", "UpdateStruct", 0, 0, ex.Message)
        End Try
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Reports the current scale mode to the caller's list.
        VariablesList.Add(m_objProgramSetup.ScaleMode)
    End Sub

End Class
