' Shows raw humidity readings from the controller in a three-row grid of sensor number plus
' converted value. The constructor sizes both raw arrays before use. CopyData moves bytes between
' conv_buf and whichever array matches Table_Version, and ConvertDataFromStructureToDataTable
' converts with the same version split. Version 1 holds three Shorts; any other version holds
' four, where element 3 is either -1 or shown unscaled in the third row.
Imports SolnoLio

Imports DalnoMex
Public Class TestHumidity
    Inherits cAC2000Table

#Region "Variables"
    Public m_structHumid As test_Humid_Struct
    Public m_structHumid_Co2 As test_Humid_CO2_Struct
#End Region

#Region "Methods"
    ''' <summary>
    ''' Sizes Humid to three elements and Humid_Co2 to four so the CopyData loops have arrays to
    ''' fill.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 64
        m_structHumid.init()
        m_structHumid_Co2.init()
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
                Exit Select

            Case Else
                CopyDataVer2(data_direction)
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Starts at offset 1 of conv_buf and converts the elements in array order using the
    ''' controller's byte order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer

        offset = 1
        For i = 0 To m_structHumid.Humid.Length - 1
            ElementConverter(conv_buf, m_structHumid.Humid(i), data_direction, offset, IsBigEndian)
        Next
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i As Integer

        offset = 1
        For i = 0 To m_structHumid_Co2.Humid_Co2.Length - 1
            ElementConverter(conv_buf, m_structHumid_Co2.Humid_Co2(i), data_direction, offset, IsBigEndian)
        Next
    End Sub

    ''' <summary>
    ''' Three rows match the three Humid elements read by UpdateDataGridVer1; more rows would index
    ''' past that array.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
                Exit Select

            Case Else  'branch 7.9
                UpdateDataGridVer2(dg_table)
                Exit Select
        End Select

    End Sub

    ''' <summary>
    ''' The conversion depends on the controller. Type 8 divides by 10.24, so raw 512 shows 50.0.
    ''' Type 31, AC type 2, or major version 8 and up multiply by 0.163, so raw 300 shows 48.9.
    ''' Anything else divides by AD_HUM, so raw 255 shows 100.0.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0, -1) = i + 1
            ' If polynom exists
            If ControllerType = 8 Then
                dg_table(i, 1, -1) = Format(m_structHumid.Humid(i) / 10.24, "0.0")
            ElseIf ControllerType = 31 Or _
                ACType = CType(2, AC2000Type) Or _
            ControllerVersionMajor >= 8 Then
                dg_table(i, 1, -1) = Format(A_D_Hum(m_structHumid.Humid(i)), "0.0")
            Else
                dg_table(i, 1, -1) = Format(m_structHumid.Humid(i) / AD_HUM, "0.0")
            End If
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        ' Element 3 equal to -1 means all three rows use the humidity conversion and element 3 is
        ' not shown. The fallback divisor here is the literal 2.55, the same value as AD_HUM.
        If m_structHumid_Co2.Humid_Co2(3) = -1 Then
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table(i, 0, -1) = i + 1
                ' If polynom exists
                If ControllerType = 8 Then
                    dg_table(i, 1, -1) = Format(m_structHumid_Co2.Humid_Co2(i) / 10.24, "0.0")
                ElseIf ControllerType = 31 Or _
                    ACType = CType(2, AC2000Type) Or _
                    ControllerVersionMajor >= 8 Then
                    dg_table(i, 1, -1) = Format(A_D_Hum(m_structHumid_Co2.Humid_Co2(i)), "0.0")
                Else
                    dg_table(i, 1, -1) = Format(m_structHumid_Co2.Humid_Co2(i) / 2.55, "0.0")
                End If
            Next
        Else
            ' Otherwise the third row shows element 3 unscaled with no decimals (850 shows 850),
            ' and element 2 is not displayed.
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table(i, 0, -1) = (i + 1).ToString
                If i = 2 Then
                    dg_table(i, 1, -1) = Format(m_structHumid_Co2.Humid_Co2(3), "0")
                Else
                    If ControllerType = 8 Then
                        dg_table(i, 1, -1) = Format(m_structHumid_Co2.Humid_Co2(i) / 10.24, "0.0")
                    ElseIf ControllerType = 31 Or _
                        ACType = CType(2, AC2000Type) Or _
                        ControllerVersionMajor >= 8 Then
                        dg_table(i, 1, -1) = Format(A_D_Hum(m_structHumid_Co2.Humid_Co2(i)), "0.0")
                    Else
                        dg_table(i, 1, -1) = Format(m_structHumid_Co2.Humid_Co2(i) / 2.55, "0.0")
                    End If
                End If

            Next
        End If


    End Sub

    ''' <summary>
    ''' The Short reading widens to Single before scaling, e.g. 300 gives 48.9.
    ''' </summary>
    Private Function A_D_Hum(ByVal atd As Single) As Single
        Return atd * 0.163
    End Function

#End Region

#Region "Structures"
    ''' <summary>
    ''' ReDim upper bounds 2 and 3 give three and four elements. The CopyData loops run to Length,
    ''' so the bytes moved follow these sizes.
    ''' </summary>
    Public Structure test_Humid_Struct
        Public Humid As Short()
        Public Sub init()
            ReDim Humid(2)
        End Sub
    End Structure
    Public Structure test_Humid_CO2_Struct
        Public Humid_Co2 As Short()
        Public Sub init()
            ReDim Humid_Co2(3)
        End Sub
    End Structure
#End Region

End Class
