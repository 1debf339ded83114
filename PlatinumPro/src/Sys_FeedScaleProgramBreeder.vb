' Stores the breeder feed scale mixing and filling parameters, including per inter hopper auger
' arrays, and moves them between conv_buf and a fifteen-row grid. InitializeTable has to run
' first. It reads the auger count from the devices groups manager and creates MixingFilling with
' arrays sized from it. CopyData moves every array element up to that count, while the grid shows
' and reads back only elements 0 and 1. Weight fields pass through WeightToView and
' WeightToTransmit; times, tare and byte settings are copied unchanged.
Imports DalnoMex

''' <summary>
''' A plain holder for one parameter set; the four arrays share one length, so a single loop bound
''' serves all of them.
''' </summary>
Public Class MixingFilling
    Public MaxPortionWeight As Single
    Public StopBand As Single
    Public InterHopperAugerFeedRate() As Single
    Public FeedTare As UShort
    Public TimeFirstLineHopper() As Short
    Public TimeLastLineHopper() As Short
    Public FeedGap() As Short
    Public NotEmptyTime As Short
    Public ValveCloseTime As Byte
    Public MaxAugerTime As Byte
    Public Optimizer As Byte

    ''' <summary>
    ''' ReDim with upper bound TotalDevice gives TotalDevice + 1 elements, indices 0 to TotalDevice;
    ''' for example, TotalDevice 3 gives four entries per array.
    ''' </summary>
    Public Sub New(ByVal TotalDevice As Short)
        ReDim Me.InterHopperAugerFeedRate(TotalDevice)
        ReDim Me.TimeFirstLineHopper(TotalDevice)
        ReDim Me.TimeLastLineHopper(TotalDevice)
        ReDim Me.FeedGap(TotalDevice)
    End Sub
End Class


Public Class Sys_FeedScaleProgramBreeder
    Inherits cPlatinumProTable


#Region "Members"

    Public m_structMixingFilling As MixingFilling
    ''' <summary>
    ''' The highest hopper auger index, one less than the count reported for the group; it is the
    ''' upper bound of every loop in CopyData.
    ''' </summary>
    Public m_intTotalHopperAuger As Byte

#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 298
        Me._ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' For example, a reported maximum of 3 gives 2 here, so CopyData handles indices 0 to 2.
        Me.m_intTotalHopperAuger = Me.m_objDevicesGroupsManager.MaxDevicesInGroup("InterHopperAuger", CType(1, TypeOfIO)) - 1

        ' The size passed is at least 1, so every array has at least indices 0 and 1, which the
        ' grid methods read and write even with one auger. With a total of 0 the arrays hold two
        ' entries, but CopyData moves only index 0.
        Me.m_structMixingFilling = New MixingFilling(Math.Max(Me.m_intTotalHopperAuger, CByte(1)))

    End Sub

#End Region

#Region "functions"

#Region "Table Base Functions"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' index starts at 1 and is shared by all calls, so this sequence is the buffer layout. The
        ' order is two weights, the feed rates, the tare, the three per-auger arrays, then four
        ' single settings. Its length grows with m_intTotalHopperAuger.
        Dim index As Integer = 1
        Dim k As Short

        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.MaxPortionWeight, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.StopBand, data_direction, index)

        ' Each per-auger array goes out as one whole block before the next array starts, rather
        ' than interleaved auger by auger.
        For k = 0 To Me.m_intTotalHopperAuger
            Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.InterHopperAugerFeedRate(k), data_direction, index)
        Next

        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.FeedTare, data_direction, index)

        For k = 0 To Me.m_intTotalHopperAuger
            Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.TimeFirstLineHopper(k), data_direction, index)
        Next

        For k = 0 To Me.m_intTotalHopperAuger
            Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.TimeLastLineHopper(k), data_direction, index)
        Next

        For k = 0 To Me.m_intTotalHopperAuger
            Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.FeedGap(k), data_direction, index)
        Next

        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.NotEmptyTime, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.ValveCloseTime, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.MaxAugerTime, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structMixingFilling.Optimizer, data_direction, index)
    End Sub ' CopyData

    Public Overrides Function TransmitData(ByVal primary As Byte, ByVal offset As UInt16) As Boolean
        ' Passes the table's own delay time to the three-argument overload.
        Return Me.TransmitData(primary, offset, Me.TableDelayTime)
    End Function 'TransmitData


    Public Overrides Sub SetRowsAndColsNum()
        'Function should set m_intTableTotalRows and m_intTableTotalColumns according to the table's data
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 15
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Grid row order differs from the buffer order in CopyData. Rows 0 to 6 hold single
        ' settings, rows 7 to 10 hold auger 0 and rows 11 to 14 hold auger 1. UpdateStruct reads
        ' the same rows.
        dg_table(0, 1, -1) = Me.WeightToView(Me.m_structMixingFilling.MaxPortionWeight, False)
        dg_table(1, 1, -1) = Me.m_structMixingFilling.MaxAugerTime
        dg_table(2, 1, -1) = Me.m_structMixingFilling.NotEmptyTime
        dg_table(3, 1, -1) = Me.WeightToView(Me.m_structMixingFilling.StopBand, False)
        dg_table(4, 1, -1) = Me.m_structMixingFilling.Optimizer
        dg_table(5, 1, -1) = Me.m_structMixingFilling.ValveCloseTime
        dg_table(6, 1, -1) = Me.m_structMixingFilling.FeedTare
        dg_table(7, 1, -1) = Me.WeightToView(Me.m_structMixingFilling.InterHopperAugerFeedRate(0), False)
        dg_table(8, 1, -1) = Me.m_structMixingFilling.TimeFirstLineHopper(0)
        dg_table(9, 1, -1) = Me.m_structMixingFilling.TimeLastLineHopper(0)
        dg_table(10, 1, -1) = Me.m_structMixingFilling.FeedGap(0)
        dg_table(11, 1, -1) = Me.WeightToView(Me.m_structMixingFilling.InterHopperAugerFeedRate(1), False)
        dg_table(12, 1, -1) = Me.m_structMixingFilling.TimeFirstLineHopper(1)
        dg_table(13, 1, -1) = Me.m_structMixingFilling.TimeLastLineHopper(1)
        dg_table(14, 1, -1) = Me.m_structMixingFilling.FeedGap(1)

        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Weight rows 0, 3, 7 and 11 are converted back to transmit units; the other rows are
        ' assigned as they stand.
        Me.m_structMixingFilling.MaxPortionWeight = Me.WeightToTransmit(dg_table(0, 1, -1))
        Me.m_structMixingFilling.MaxAugerTime = dg_table(1, 1, -1)
        Me.m_structMixingFilling.NotEmptyTime = dg_table(2, 1, -1)
        Me.m_structMixingFilling.StopBand = Me.WeightToTransmit(dg_table(3, 1, -1))
        Me.m_structMixingFilling.Optimizer = dg_table(4, 1, -1)
        Me.m_structMixingFilling.ValveCloseTime = dg_table(5, 1, -1)
        Me.m_structMixingFilling.FeedTare = dg_table(6, 1, -1)
        Me.m_structMixingFilling.InterHopperAugerFeedRate(0) = Me.WeightToTransmit(dg_table(7, 1, -1))
        Me.m_structMixingFilling.TimeFirstLineHopper(0) = dg_table(8, 1, -1)
        Me.m_structMixingFilling.TimeLastLineHopper(0) = dg_table(9, 1, -1)
        Me.m_structMixingFilling.FeedGap(0) = dg_table(10, 1, -1)

        Me.m_structMixingFilling.InterHopperAugerFeedRate(1) = Me.WeightToTransmit(dg_table(11, 1, -1))
        Me.m_structMixingFilling.TimeFirstLineHopper(1) = dg_table(12, 1, -1)
        Me.m_structMixingFilling.TimeLastLineHopper(1) = dg_table(13, 1, -1)
        Me.m_structMixingFilling.FeedGap(1) = dg_table(14, 1, -1)

    End Sub

#End Region

#End Region


End Class
