' Presents relay-card layout and live relay states for a test screen, on top of the inherited
' InstRelayLayout. Card indexes passed to the label properties go through the default property,
' which maps a 1-based index onto the base Relay array. InitializeTable must run first, because it
' picks the RelaysStatus table out of the related objects and RelayLight reads that table's
' bitmask. ConvertDataFromStructureToDataTable then puts one on or off icon per relay into columns
' 2 and 5 of a 14-row grid, numbering the relays 1 to 28.
Imports DalnoMex

Public Class RelaysTest
    Inherits InstRelayLayout

    Private image As New ImageList()

    Private my_dgd As datagridDisplay
    Private my_dt As New datagridTable

    Private m_objRelaysStatus As RelaysStatus

    Public Sub New()
        Dim RelayOn As System.Drawing.Icon = New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Relay On.ico")
        Dim RelayOff As System.Drawing.Icon = New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Relay Off.ico")

        ' Off is added before On so that index 0 is the off icon and index 1 the on icon, which is
        ' exactly the 0 or 1 that RelayLight returns.
        image.Images.Add(RelayOff)
        image.Images.Add(RelayOn)

    End Sub

    ''' <summary>
    ''' Default property, so Me(n) elsewhere in the class resolves here; n is 1-based, so card 1
    ''' reads Relay(0).
    ''' </summary>
    Default Public ReadOnly Property SwitchCardType(ByVal index As Integer) As RelayCardType
        Get
            SwitchCardType = CType(MyBase.Relay(index - 1).Mode, RelayCardType)
        End Get
    End Property

    Public ReadOnly Property RelayMode(ByVal index As Integer) As Byte
        Get
            ' Yields 0 for a relay in Manual mode and 2 for any other mode.
            RelayMode = CByte(IIf(MyBase.Relay(index - 1).Mode = Mode.Manual, 0, 2))
        End Get
    End Property

    Public ReadOnly Property RelayImage(ByVal index As Integer, ByVal card_num As Integer) As Integer
        Get
            RelayImage = CType(Me(index - 1), Int32)
        End Get
    End Property

    Public ReadOnly Property RelayLight(ByVal index As Integer) As Byte
        Get
            ' Bits count from the high end. With ControllerType 8, relay 1 is bit 31 and relay 32
            ' is bit 0; otherwise relay 1 is bit 27 and relay 28 is bit 0. For example,
            ' Relays_Status = 1 on a non-8 controller lights only relay 28. m_objRelaysStatus must
            ' already be set by InitializeTable.
            Dim tmp As Long = m_objRelaysStatus.Relays_Status
            If Me.ControllerType = 8 Then
                If (tmp >> (32 - index)) And 1 Then
                    RelayLight = 1
                Else
                    RelayLight = 0
                End If
            Else
                If (tmp >> (28 - index)) And 1 Then
                    RelayLight = 1
                Else
                    RelayLight = 0
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property IsNormallyClosed(ByVal index As Integer) As Byte
        Get
            IsNormallyClosed = MyBase.Relay(index - 1).Mode
        End Get
    End Property

    Public ReadOnly Property ShowRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer) As Boolean
        Get
            ' Only AUTO_MANUAL cards show relay labels. The Mod 5 cases cover every remainder of a
            ' non-negative relay number, so for those cards the result is True unless relay_num is
            ' negative.
            Select Case Me(card_num)
                Case RelayCardType.AUTO_MANUAL
                    Select Case relay_num Mod 5
                        Case 0, 1, 2, 3, 4
                            Return True
                        Case Else
                            Return False
                    End Select
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property RelayUpperLabel(ByVal relay_num As Integer) As String
        Get
            ' Labels repeat in groups of five: relays 1 and 3 get Manual, 2 and 4 get Close, and
            ' every fifth relay gets none. Relay 7 gives 7 Mod 5 = 2, so it shows Close.
            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Manual"
                Case 2, 4
                    Return "Close"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property RelayLowerLabel(ByVal relay_num As Integer) As String
        Get
            ' Uses the same five-relay cycle, putting Auto under Manual and Open under Close.
            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Auto"
                Case 2, 4
                    Return "Open"
                Case Else
                    Return ""
            End Select
        End Get

    End Property


    Public ReadOnly Property CardLabelUpper(ByVal card_num As Integer) As String
        Get
            ' Opposite-type cards list Off above On, while plain and manual on/off cards list On
            ' above Off. Any other card type gets empty upper and middle labels.
            Select Case Me(card_num)
                Case RelayCardType.ON_OFF_OPP, RelayCardType.ON_OFF_OPP_NEW
                    Return "Off"
                Case RelayCardType.ON_OFF, RelayCardType.ON_OFF_MANUAL
                    Return "On"
            End Select
            Return ""
        End Get
    End Property

    Public ReadOnly Property CardLabelMiddle(ByVal card_num As Integer) As String
        Get
            Select Case Me(card_num)
                Case RelayCardType.ON_OFF_OPP, RelayCardType.ON_OFF_OPP_NEW
                    Return "On"
                Case RelayCardType.ON_OFF, RelayCardType.ON_OFF_MANUAL
                    Return "Off"
            End Select
            Return ""
        End Get
    End Property

    Public ReadOnly Property CardLabelLower(ByVal card_num As Integer) As String
        Get
            ' Every type except ON_OFF gets Auto, including types whose upper and middle labels
            ' are empty.
            Select Case Me(card_num)
                Case RelayCardType.ON_OFF
                    Return ""
            End Select
            Return "Auto"
        End Get
    End Property

    Public ReadOnly Property GetRelayLayout() As InstRelayLayout
        Get
            Return Me
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches by runtime type name. If several objects match, the last one is kept; if none
        ' matches, m_objRelaysStatus stays Nothing and RelayLight cannot read a bitmask.
        For ii As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(ii).GetType.Name
                Case "RelaysStatus"
                    m_objRelaysStatus = DirectCast(_RelatedObjects.Item(ii), RelaysStatus)
            End Select
        Next
    End Sub

    Public Overrides Function ReadData(Primary As Byte, offset As UShort) As Boolean
        ' The requested offset is ignored, so the layout is always read from offset 0.
        Return MyBase.ReadData(Primary, 0)
    End Function

    Public Sub SetRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer, ByRef Lowerlbl As Label, ByRef Upperlbl As Label)
        ' Both labels share one visibility test, so they show or hide together.
        Upperlbl.Visible = Me.ShowRelayLabels(relay_num, card_num)
        Lowerlbl.Visible = Me.ShowRelayLabels(relay_num, card_num)
        Upperlbl.Text = Me.RelayUpperLabel(relay_num)
        Lowerlbl.Text = Me.RelayLowerLabel(relay_num)
    End Sub

    Public Sub SetCardLabels(ByVal card_num As Integer, ByRef Upperlbl As String, ByRef MiddleLabel As String, ByRef Lowerlbl As String)
        Upperlbl = Me.CardLabelUpper(card_num)
        MiddleLabel = Me.CardLabelMiddle(card_num)
        Lowerlbl = Me.CardLabelLower(card_num)
    End Sub

    Private Sub CreateNewGrid()
        Try
            Dim Ccount As Integer
            For Ccount = 0 To Me.m_intTableTotalColumns - 1
                my_dgd.TheDataGrid.Columns.Add(Ccount, Ccount)
            Next

            For Ccount = 0 To Me.m_intTableTotalRows - 1
                my_dgd.TheDataGrid.Rows.Add()
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub CopyDataToNewGrid()
        Dim iCount, jCount As Integer
        Try
            For iCount = 0 To my_dt.TheDataTable.Columns.Count - 1
                For jCount = 0 To Me.my_dt.TheDataTable.Rows.Count - 1
                    ' Image cells are skipped so the relay icons stay in place.
                    If TypeOf (my_dgd.TheDataGrid.Rows(jCount).Cells(iCount)) Is DataGridViewImageCell Then

                        Continue For
                    Else
                        my_dgd.Item(jCount, iCount) = my_dgd.Item(jCount, iCount)
                    End If

                Next
            Next

        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Two blocks of three columns by 14 rows hold 28 relays, the count that the non-8 bit
        ' layout in RelayLight covers.
        m_intTableTotalColumns = 6
        m_intTableTotalRows = 14
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        Dim j As Integer

        Dim intCnt As Short

        intCnt = 1
        ' The table is kept even when the method returns early just below.
        Me.my_dt = dg_table

        ' With no grid display attached, no icons are placed and UpdateHelpArray is not called.
        If Me.my_dgd Is Nothing Then
            Exit Sub
        End If

        Dim my_ImageCell As DataGridViewImageCell

        ' intCnt runs from 1 to 28. The first pass fills column 2 with relays 1 to 14 and the
        ' second fills column 5 with relays 15 to 28, so relay 15 sits in row 0 of column 5.
        For i As Integer = 0 To 1
            For j = 0 To Me.m_intTableTotalRows - 1
                my_ImageCell = New DataGridViewImageCell
                my_ImageCell.Value = Me.image.Images.Item(RelayLight(intCnt))
                Me.my_dgd.TheDataGrid.Rows(j).Cells(2 + i * 3) = my_ImageCell
                intCnt += 1
            Next
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Nothing from the grid is written back to the relay layout.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

End Class
