' Reads a fixed list of infrared records, each holding a temperature, a time and an id, and shows
' them as a three-column grid. InitializeTable sets the record size and a row count of 32 from
' memory version 24, else 16. CopyData rebuilds the record list from conv_buf, and the grid
' conversion reads that list by row index. So CopyData must have filled at least that many rows
' first.
Option Explicit On

Imports DalnoMex


Public Class HK_InfraRedRec
	Inherits cPlatinumProTable

#Region "Types"
	''' <summary>
	''' Field widths add up to 8 bytes per record: Int16 plus UInt16 plus UInteger.
	''' </summary>
	Private Structure structInfraRed
		Dim temperature As Int16
		Dim time As UInt16
		Dim id As UInteger
	End Structure
#End Region

#Region "Variables ( definition )"

	Private m_listStructHKInfraRed As New List(Of structInfraRed)
	Private m_structInfraRedRec As New structInfraRed
#End Region

	Sub New()

		' Command ID &H130, which is 304 in decimal.
		m_intTableCommandID = &H130
	End Sub

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

		' The record size comes from one structure. SetRowsAndColsNum repeats the same version
		' test for the row count.
		m_intRecordSize = Utilities.sizeof(m_structInfraRedRec)

		If m_intMemoryVersion >= 24 Then
			m_intTableTotalRows = 32
		Else
			m_intTableTotalRows = 16
		End If
	End Sub

	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		Dim pos As Integer = 1

		' The list is cleared and rebuilt on each call, one entry per row. Fields are read in the
		' order temperature, time, id.
		m_listStructHKInfraRed.Clear()

		For row As Integer = 0 To m_intTableTotalRows - 1
			m_structInfraRedRec = New structInfraRed

			Utilities.ElementConverterA(conv_buf, m_structInfraRedRec.temperature, data_direction, pos)
			Utilities.ElementConverterA(conv_buf, m_structInfraRedRec.time, data_direction, pos)
			Utilities.ElementConverterA(conv_buf, m_structInfraRedRec.id, data_direction, pos)

			m_listStructHKInfraRed.Add(m_structInfraRedRec)
		Next
	End Sub

	''' <summary>
	''' Set fixed num. of cols
	''' </summary>
	Public Overrides Sub SetRowsAndColsNum()
		m_intTableTotalColumns = 3

		If m_intMemoryVersion >= 24 Then
			m_intTableTotalRows = 32
		Else
			m_intTableTotalRows = 16
		End If

	End Sub

	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

		Dim time_string As String

        For j As Integer = 0 To m_intTableTotalRows - 1
            m_structInfraRedRec = m_listStructHKInfraRed(j)
            ' A zero time shows as "0". Any other value goes through the DOS-time conversion.
            If m_structInfraRedRec.time > 0 Then
                time_string = Utilities.FromDosTimeFormatToTime(m_structInfraRedRec.time)
            Else
                time_string = "0"

            End If

            dg_table(j, 0) = m_structInfraRedRec.id
            dg_table(j, 1) = time_string
            ' Temperature is stored in hundredths, so 2534 shows as 25.34.
            dg_table(j, 2) = m_structInfraRedRec.temperature / 100

        Next
	End Sub

End Class
