' Holds stir-fan settings (delay, duration, output and a flag byte) in one structure and copies
' them between that structure and the inherited conversion buffer in either direction. Only table
' version 2 or later is converted, in a fixed field order after a leading flag byte. The
' grid-related overrides do nothing, so CopyData is this data's only path.
Imports DalnoMex

Public Class Sys_StirFan
    Inherits cPlatinumProTable

    Public m_structSetStirFan As Sys_StirFan_Struct

#Region "IO Structure"
    Public Structure Sys_StirFan_Struct
        Public DelayTime As Short
        Public Duration As Short
        Public Output As Short
        Public StopContFlag As Byte
    End Structure
#End Region

    Public Sub New()
        m_intTableCommandID = 104
        m_strTableName = ""
    End Sub

    ''' <summary>
    ''' Copy Data by Direction of Copy
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Below version 2 nothing is copied, so both the structure and the buffer keep their
        ' previous contents.
        If Table_Version >= 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset As Integer

        offset = 1      ' For the pcComputer flag

        ' --------------------------------------------------------
        ' --------------------------------------------------------
        Utilities.ElementConverterA(conv_buf, m_structSetStirFan.DelayTime, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, m_structSetStirFan.Duration, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, m_structSetStirFan.Output, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, m_structSetStirFan.StopContFlag, data_direction, offset)
        ' --------------------------------------------------------
        ' --------------------------------------------------------
        Dim unused_byte As Byte
        ' A new Byte starts at zero, so zero is written into the reserved slot, and on reading its
        ' value is dropped.
        Utilities.ElementConverterA(conv_buf, unused_byte, data_direction, offset)  ' Reserved for Future Use
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

End Class
