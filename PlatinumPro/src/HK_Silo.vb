' Shows per-silo status, weight, A2D and zero values in a five-column grid under command 296.
' InitializeTable must run before the other methods. It fills the column headers and settles how
' many silos the record holds and how many rows to show. Only then does it allocate the structure
' and measure the record size. CopyData moves six parallel arrays to or from conv_buf, and
' ConvertDataFromStructureToDataTable reads four of them into the displayed rows.
Imports DalnoMex
Public Class HK_Silo
    Inherits cPlatinumProTable


    Private m_structHK As HK_SiloStruct
    Private m_ListStrFeedGridColumnsHeader As New List(Of String)
    ''' <summary>
    ''' The number of rows shown, which can be fewer than m_intNumberOfSilos; m_intNumberOfSilos
    ''' sizes the arrays and the CopyData loops.
    ''' </summary>
    Private NumSiloForDisplay As Byte

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 296            'Table command ID
        _ShowColumnsHeader = True

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_ListStrFeedGridColumnsHeader.AddRange(New String() {"PP_SiloString", "PP_Status", "PP_Weight", "HK_ScalesAndFeedA2D", "HK_ScalesAndFeedZero"})
        ' From memory version 22 the record holds 8 silos, and all 8 are shown only with
        ' AdvanceFeed, otherwise 4; below 22, m_intNumberOfSilos is left as it was and 4 rows are
        ' shown.
        If m_intMemoryVersion >= 22 Then
            m_intNumberOfSilos = 8
            If m_objProgramSetup.AdvanceFeed = True Then
                NumSiloForDisplay = 8
            Else
                NumSiloForDisplay = 4
            End If

        Else
            NumSiloForDisplay = 4
        End If


        ' This is allocated after the silo count is settled: ReDim(n - 1) gives n elements per
        ' array, and the record size is measured from them.
        m_structHK = New HK_SiloStruct(m_intNumberOfSilos - 1)
        struct_size = DalnoMex.Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    ''' <summary>
    ''' Six parallel arrays with one element per silo in the record.
    ''' </summary>
    Private Structure HK_SiloStruct
        Public SiloStatus() As Byte
        Public SiloStep() As UShort
        Public SiloA2D() As UShort
        Public SiloZero() As UShort
        Public SiloWeight() As Single
        Public CurrentWeight() As Int32


        Public Sub New(ByVal TotalFeeders As Integer)
            ReDim SiloStatus(TotalFeeders)
            ReDim SiloWeight(TotalFeeders)
            ReDim SiloA2D(TotalFeeders)
            ReDim SiloZero(TotalFeeders)
            ReDim CurrentWeight(TotalFeeders)
            ReDim SiloStep(TotalFeeders)

        End Sub
    End Structure
    ''' <summary>
    ''' The buffer order is CurrentWeight, SiloWeight, SiloStep, SiloA2D, SiloZero, SiloStatus, not
    ''' the declaration order. Every call shares one index starting at 1, so this loop order alone
    ''' fixes where each field lies in conv_buf.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1

        Dim b As Integer
        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.CurrentWeight(b), data_direction, index)
        Next

        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.SiloWeight(b), data_direction, index)
        Next

        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.SiloStep(b), data_direction, index)
        Next

        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.SiloA2D(b), data_direction, index)
        Next

        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.SiloZero(b), data_direction, index)
        Next

        For b = 0 To m_intNumberOfSilos - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.SiloStatus(b), data_direction, index)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        ' This relies on InitializeTable having already set NumSiloForDisplay.
        m_intTableTotalRows = Me.NumSiloForDisplay
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        For i = 0 To Me.NumSiloForDisplay - 1
            dg_table(i, 0, -1) = i + 1
            ' For example, status 2 gives the key "LangKey_SiloStatus2".
            dg_table(i, 1, -1) = "LangKey_SiloStatus" & CStr(m_structHK.SiloStatus(i))
            ' The weight passes through the base-class view conversion and is then rounded to a
            ' whole number.
            dg_table(i, 2, -1) = String.Format("{0:0}", MyBase.WeightToViewNoFormat(m_structHK.SiloWeight(i)))
            dg_table(i, 3, -1) = m_structHK.SiloA2D(i)
            dg_table(i, 4, -1) = m_structHK.SiloZero(i)
        Next


    End Sub
    ''' <summary>
    ''' Nothing needs preparing for this table, so success is returned.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            Return True  'returns success
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_Silo", "PrepareMDT",
                                       CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0, False, "")
            Return False
        End Try
    End Function

End Class
