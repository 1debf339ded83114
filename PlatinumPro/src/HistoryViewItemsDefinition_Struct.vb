' Describes one selectable item of a history view and turns a raw stored number into its display
' value. SetDivider picks a scale and a not-available marker from the item's group. SetConvertor
' can add a unit conversion, and the Value setter applies both, so those calls should come before
' Value is set.
Imports DalnoMex
Imports DevicesGroupsManager

Public Structure HistoryViewItemsDefinition_Struct
    Public ItemSelected As YES_NO
    Public ItemLanguageName As String
    Public ItemName As String
    Public ItemTypeGroup As HISTORY_VIEW_ITEMS_GROUP
    Private Divider As Object
    Private Convertor As ValueConvertor
    Private itemValue As Object
    Private NAValue As Integer

    Public Sub SetConvertor(PointerToConvertor As ValueConvertor)
        Me.Convertor = PointerToConvertor
    End Sub
    Public Sub SetDivider()
        ' For example, a temperature of 2350 becomes 23.5. Groups that do not set NAValue keep it
        ' at 0 on a new structure, so a raw 0 shows as "---".
        Select Case ItemTypeGroup
            Case HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
                Divider = 100.0
                NAValue = 10000
            Case HISTORY_VIEW_ITEMS_GROUP.HUMIDITY
                Divider = 10.0
            Case HISTORY_VIEW_ITEMS_GROUP.SOIL_MOISTURE, HISTORY_VIEW_ITEMS_GROUP.SOIL_TEMERATURE
                Divider = 10
                NAValue = -1
            Case Else
                Divider = 1
        End Select

    End Sub
    Public Property Value() As Object
        Get
            Return itemValue
        End Get
        Set(value As Object)
            ' Growth day and time are exempt, so their raw value is never replaced by "---".
            If value = NAValue And (ItemName <> "GROWTH_DAY" And ItemName <> "HISTORY_TIME") Then
                itemValue = "---"
                Exit Property
            End If
            If Me.Convertor Is Nothing Then
                itemValue = value / Divider
            Else
                ' The convertor receives the value after scaling, not the raw number.
                itemValue = Convertor(value / Divider)
            End If
            If ItemTypeGroup = HISTORY_VIEW_ITEMS_GROUP.FEED Or ItemTypeGroup = HISTORY_VIEW_ITEMS_GROUP.WATER Then
                ' Feed and water are shown as whole numbers, and "{0:0}" rounds, so 12.6 becomes
                ' "13".
                itemValue = String.Format("{0:0}", Val(itemValue))
            End If

        End Set
    End Property

End Structure
