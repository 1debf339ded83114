' Turns a breeder feed-scale status table from the controller into a two-column grid and builds
' one metadata row per line hopper. The constructor fixes the command ID, and InitializeTable sets
' NumberOfLines from MemoryVersion (32 from version 27 up, otherwise 24) and allocates the struct
' to that size. ConvertDataFromStructureToDataTable writes eight status rows, then one weight row
' per hopper starting at row 8. PrepareMDT expands a single template metadata row into one row per
' hopper. Both rely on InitializeTable having run, because they loop over NumberOfLines and read
' m_structHK.
Imports DalnoMex

Public Class HK_FeedScaleBreeder
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Replaced by a new instance on every InitializeTable call, so any earlier values are dropped.
    ''' </summary>
    Public m_structHK As HK_FeedScaleBreederStruct

    ''' <summary>
    ''' Eight status rows plus NumberOfLines gives the row count set in SetRowsAndColsNum: 8 + 32 =
    ''' 40, or 8 + 24 = 32.
    ''' </summary>
    Private NumberOfLines As Byte

    Public Sub New()
        m_intTableCommandID = 299
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The version-27 threshold must match the one in SetRowsAndColsNum, or the hopper rows and
        ' the grid size disagree.
        If MemoryVersion >= 27 Then
            NumberOfLines = 32
        Else
            NumberOfLines = 24
        End If

        ' The struct's weight array gets exactly NumberOfLines slots, which is the range the loops
        ' below index.
        m_structHK = New HK_FeedScaleBreederStruct(NumberOfLines)
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Rows are the eight fixed status rows plus one per line hopper.
        If MemoryVersion >= 27 Then m_intTableTotalRows = 40 Else m_intTableTotalRows = 32

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim intRowIndex As Integer

        ' 255 marks that no line is active. Other values are zero-based and shown one-based, so 0
        ' is displayed as 1.
        If m_structHK.ActiveLine = -1 Or m_structHK.ActiveLine = 255 Then
            dg_table(0, 1) = Utilities.DASHBOARD_NONE_STRING
        Else
            dg_table(0, 1) = m_structHK.ActiveLine + 1
        End If

        If m_structHK.ActiveSiloAuger = -1 Or m_structHK.ActiveSiloAuger = 255 Then
            dg_table(1, 1) = Utilities.DASHBOARD_NONE_STRING
        Else
            dg_table(1, 1) = m_structHK.ActiveSiloAuger + 1
        End If

        dg_table(2, 1) = WeightToViewForHKFeedScale(m_structHK.FeedScaleWeight, False)
        dg_table(3, 1) = WeightToViewForHKFeedScale(m_structHK.InterHopperWeight, False)
        ' Both stages share one cell, so primary 2 and secondary 1 show as "2 / 1".
        dg_table(4, 1) = m_structHK.Stage_Primary & " / " & m_structHK.Stage_Secondary

        ' 255 is shown as "- - -" here. Any other value is zero-based and is shown one-based.
        If m_structHK.ActiveLineHopperValveForFilling = 255 Then
            dg_table(5, 1) = "- - -"
        Else
            dg_table(5, 1) = m_structHK.ActiveLineHopperValveForFilling + 1
        End If

        ' 255 means there is no current hopper. For any other value the text depends on the
        ' delivery state. A state not listed in the inner Select leaves cell (6, 1) as it was.
        Select Case m_structHK.CurrLineHopperForDelivery

            Case 255
                dg_table(6, 1) = Utilities.DASHBOARD_NONE_STRING

            Case Else

                Select Case m_structHK.CurrentDeliveryState
                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_OFF, _FEED_DELIVERY_STATE.DELIVERY_STATE_STOP_FOR_FILLING, _FEED_DELIVERY_STATE.DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_1, _FEED_DELIVERY_STATE.DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_2
                        ' Because + binds tighter than &, hopper value 2 becomes "#: 3". The
                        ' state's enum name is passed as the second parameter.
                        dg_table(6, 1) = SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"#: " & m_structHK.CurrLineHopperForDelivery + 1, [Enum].GetName(GetType(_FEED_DELIVERY_STATE), m_structHK.CurrentDeliveryState)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_INTER_HOPPER
                        ' The three-parameter forms add the seconds left in the named state as the
                        ' third parameter.
                        dg_table(6, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.CurrLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_INTER_HOPPER.ToString, CStr(m_structHK.CurrLineHopperRemainingEmptyingInterHopperTimeInSec)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_FALLING_ON_SCALE
                        dg_table(6, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.CurrLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_FALLING_ON_SCALE.ToString, CStr(m_structHK.CurrLineHopperRemainingDeliveryLastBatchTimeInSec)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_INSERTING_FEED_GAP
                        dg_table(6, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.CurrLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_INSERTING_FEED_GAP.ToString, CStr(m_structHK.CurrLineHopperRemainingInsertingFeedGapTimeInSec)})


                End Select
        End Select

        ' Mirrors the current-hopper logic above, using the "next" fields and writing to row 7.
        Select Case m_structHK.NextLineHopperForDelivery

            Case 255
                dg_table(7, 1) = Utilities.DASHBOARD_NONE_STRING

            Case Else

                Select Case m_structHK.NextDelivery_State

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_OFF, _FEED_DELIVERY_STATE.DELIVERY_STATE_STOP_FOR_FILLING, _FEED_DELIVERY_STATE.DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_1, _FEED_DELIVERY_STATE.DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_2
                        dg_table(7, 1) = SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"#: " & m_structHK.NextLineHopperForDelivery + 1, [Enum].GetName(GetType(_FEED_DELIVERY_STATE), m_structHK.NextDelivery_State)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_INTER_HOPPER
                        dg_table(7, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.NextLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_INTER_HOPPER.ToString, CStr(m_structHK.NextLineHopperRemainingEmptyingInterHopperTimeInSec)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_FALLING_ON_SCALE
                        dg_table(7, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.NextLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_FALLING_ON_SCALE.ToString, CStr(m_structHK.NextLineHopperRemainingDeliveryLastBatchTimeInSec)})

                    Case _FEED_DELIVERY_STATE.DELIVERY_STATE_INSERTING_FEED_GAP
                        dg_table(7, 1) = SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) From {"#: " & m_structHK.NextLineHopperForDelivery + 1, _FEED_DELIVERY_STATE.DELIVERY_STATE_INSERTING_FEED_GAP.ToString, CStr(m_structHK.NextLineHopperRemainingInsertingFeedGapTimeInSec)})


                End Select
        End Select

        ' Hopper Index 0 lands in row 8. With 32 lines the last hopper lands in row 39, the final
        ' row of the 40.
        intRowIndex = 8

        For Index = 0 To NumberOfLines - 1
            dg_table.AddData(m_structHK.LineHoppersWeights(Index), intRowIndex + Index, 1)
        Next

        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        ' Takes the first row whose FieldName contains the template name. That row must exist,
        ' since this lookup and the reads below sit outside the Try.
        Dim m_drFound = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "HKZScaleFeedLineHoppers_Template")).FirstOrDefault

        Dim TemplateVisbleIndex As Integer = m_drFound("FromCol")
        Dim MDTLastIndex As Integer = MetadataTable.Rows.Count
        ' Starts at 8, after the status rows. Each copy is placed at row VisibleIndex \ 2 and
        ' column VisibleIndex Mod 2, so 8 gives (4,0), 9 gives (4,1) and 10 gives (5,0).
        Dim VisibleIndexPerCol As Integer = 8
        ' The text before the first underscore becomes the prefix, and the copies are named
        ' prefix_1 through prefix_N.
        Dim TemplatePrefix = m_drFound("FieldName").ToString.Split("_")(0)
        Dim ReadOnlyCondition = m_drFound("ReadOnlyCondition").ToString
        Dim drTemplate As DataRow
        Dim InsertIndex As Integer = 0

        For Index = 0 To NumberOfLines - 1

            Try

                Dim VisibleRowIndex As Integer
                Dim VisibleColIndex As Short

                VisibleColIndex = Utilities.increase(TemplateVisbleIndex)

                drTemplate = MetadataTable.NewRow
                ' Every template column is copied first. Only names, headers, position and
                ' VisibleIndex are then overwritten.
                drTemplate.ItemArray = m_drFound.ItemArray.Clone
                drTemplate("FieldName") = String.Format("{0}{1}{2}", TemplatePrefix, "_", (Index + 1).ToString)
                drTemplate("HeaderText") = (Index + 1).ToString
                drTemplate("MobileHeaderText") = (Index + 1).ToString
                drTemplate("CaptionText") = (Index + 1).ToString
                drTemplate("MobileCaptionText") = (Index + 1).ToString

                VisibleRowIndex = VisibleIndexPerCol \ 2
                VisibleColIndex = VisibleIndexPerCol Mod 2

                drTemplate("FromRow") = VisibleRowIndex
                drTemplate("ToRow") = VisibleRowIndex

                drTemplate("FromCol") = VisibleColIndex
                drTemplate("ToCol") = VisibleColIndex

                drTemplate("VisibleIndex") = VisibleIndexPerCol

                VisibleIndexPerCol += 1

                ' DataRowCollection.InsertAt appends any row whose position is past the row count,
                ' so the copies follow the existing rows in loop order.
                MetadataTable.Rows.InsertAt(drTemplate, MDTLastIndex + 1 + Utilities.increase(InsertIndex))

            Catch ex As Exception
                ' On any error the method returns False right away. The rows inserted so far and
                ' the template row stay in the table, because the template is removed only after
                ' every copy succeeds.
                WriteErrorToFile("cPlatinumProTable", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)

                Return False
            End Try

        Next

        'Remove Template Row
        MetadataTable.Rows.Remove(m_drFound)

        Return True

    End Function


    ''' <summary>
    ''' Holds the values that ConvertDataFromStructureToDataTable displays. For the hopper, line and
    ''' auger index fields, 255 is read as "none".
    ''' </summary>
    Public Class HK_FeedScaleBreederStruct
        Public LineHoppersWeights() As Single

        Public FeedScaleWeight As Single
        Public InterHopperWeight As Single
        ''' <summary>
        ''' These second counts appear only in the three-parameter delivery texts, chosen by the
        ''' matching delivery state.
        ''' </summary>
        Public CurrLineHopperRemainingEmptyingInterHopperTimeInSec As UInt32
        Public CurrLineHopperRemainingDeliveryLastBatchTimeInSec As UInt32
        Public CurrLineHopperRemainingInsertingFeedGapTimeInSec As UInt32
        Public NextLineHopperRemainingEmptyingInterHopperTimeInSec As UInt32
        Public NextLineHopperRemainingDeliveryLastBatchTimeInSec As UInt32
        Public NextLineHopperRemainingInsertingFeedGapTimeInSec As UInt32
        Public RemainingFillingAllLineHoppersTimeInSec As UInt32

        Public ActiveLine As Byte
        Public ActiveSiloAuger As Byte
        Public ActiveLineHopperValveForFilling As Byte
        Public CurrLineHopperForDelivery As Byte
        Public NextLineHopperForDelivery As Byte
        Public Stage_Primary As Byte
        Public Stage_Secondary As Byte

        ''' <summary>
        ''' CurrentDeliveryState and NextDelivery_State select which text form and which
        ''' remaining-time field are shown for the current and next hopper.
        ''' </summary>
        Public CurrentDeliveryState As _FEED_DELIVERY_STATE
        Public NextDelivery_State As _FEED_DELIVERY_STATE

        Public IsFeedScaleValveOn As Boolean
        Public IsExistAlarmActive As Boolean

        ''' <summary>
        ''' The array holds indices 0 to NumberOfLines - 1, one weight per hopper row in the grid.
        ''' </summary>
        Public Sub New(NumberOfLines As Byte)
            ReDim LineHoppersWeights(NumberOfLines - 1)
        End Sub

    End Class

End Class
