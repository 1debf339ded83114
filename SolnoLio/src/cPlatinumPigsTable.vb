Imports System.Collections.Generic
Imports DalnoMex

''' <summary>
''' Table model for Platinum pig controllers. Its members and conversion code are the same as in
''' cPlatinumLayersTable, so a change to a conversion here usually needs the same change there.
''' </summary>
Public Class cPlatinumPigsTable : Inherits cTable


    Protected m_objDtForDownGrid As DataTable

    Protected m_enumVentMode As VentMode

    Protected m_intSetTemperature As Short

    Protected m_enumPressureCardFailed As YES_NO

    Protected m_snlZeroPressure As System.Single

    Protected m_snlTargetPressure As System.Single

    ''' <summary>
    ''' Starts as an empty list, and the setter never stores Nothing, so the getter never
    ''' returns Nothing.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)

    Protected m_snlArrayFeedInventory() As Single

    Protected m_enumArrayRelayStatus() As RelayStatus

    Protected m_arrayAnalogOutputs() As Object


    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)

    Protected m_boolPlatinumVersion301AndUp As Boolean

    Protected m_boolArmControllerType As Boolean
    ''' <summary>
    ''' per Humidity sensor slot a EXIST_STATUS value telling if humidity sensor exists in slot.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _HumiditySensorsStatus() As EXIST_STATUS
    ''' <summary>
    ''' Number of analog input/output cards present in controller.
    ''' This applies to old Platinum models (not VPTR Box).
    ''' For instance, this number can not exceed 8.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NofAnalogInputCards As Integer
    ''' <summary>
    ''' A list taking place of Global Relays_Cards_Info_Array array variable
    ''' </summary>
    ''' <remarks></remarks>
    Protected _RelaysCardInfo As List(Of Object)
    ''' <summary>
    ''' A nested type, separate from the same-named delegates in the other table classes.
    ''' Delegate instances do not convert between them, though one method can be bound to each
    ''' with AddressOf.
    ''' </summary>
    Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate


    Protected m_boolFeedCycleInCycle As Boolean

    Protected m_enumCurveSelector As Integer

    Protected m_enumMinimumVentilation As YES_NO

    Protected m_enumNaturalVentilation As YES_NO

    Protected m_enumTunnelVentilation As YES_NO

    Protected m_enumLevelControl As Int32

    Protected m_intGrowingZone As Byte
    Protected m_intNumberOfSilos As Byte

    Protected m_boolSiloSelected As Boolean

    ''' <summary>
    ''' Nothing until a non-empty list is first assigned, so callers must check before use.
    ''' </summary>
    Protected m_enumListRelaySwitchCardType As List(Of DalnoMex.SWITCHED_CARD_TYPE)

    ''' <summary>
    ''' Since after executing frmMain.DisplayGridCells() we still want to display text in the table.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_boolRePaint As Boolean
    ''' <summary>
    ''' Factors values used to convert a pressure value from Pa to one of the known options of "imperial unit" or "m Bar" or "Pa"... That is, if measuring unit is set to pa the factor will be 1 and there will be no conversion, otherwise pressure value is to be devided by the factor. use SngPressureFactor(PressureUnitArrayIndex) to convert.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_arraySngPressureFactor() As Single = {9.99E-03F, 0.0040147F, 1.0F, 0.010197F, 0.10197F, 0.0F}
    ''' <summary>
    ''' A format string for display purpose of pressure depends of the selected "unit".
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_arrayStrPressureDisplayFormat() As String = {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
    ''' <summary>
    ''' Unformatted result of the most recent PressureToView or PressureToTransmit call,
    ''' replaced on every call.
    ''' </summary>
    Protected m_objConvertedValue As Object
#Region " Properties "
    Public Property RePaint() As Boolean
        Get
            Return Me.m_boolRePaint
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolRePaint = value
        End Set
    End Property

    Public Property ListRelaySwitchCardType() As List(Of DalnoMex.SWITCHED_CARD_TYPE)
        Get
            Return Me.m_enumListRelaySwitchCardType
        End Get
        Set(ByVal value As List(Of DalnoMex.SWITCHED_CARD_TYPE))
            ' An assignment of Nothing or an empty list is ignored, so the list cannot be
            ' cleared through this setter. Otherwise the items are copied, so the caller's
            ' list stays separate, while the getter returns the internal list itself.
            If value Is Nothing OrElse value.Count = 0 Then
                Exit Property
            Else
                If Me.m_enumListRelaySwitchCardType Is Nothing Then Me.m_enumListRelaySwitchCardType = New List(Of DalnoMex.SWITCHED_CARD_TYPE)
                Me.m_enumListRelaySwitchCardType.Clear()
                Dim Ind As Integer
                For Ind = 0 To value.Count - 1
                    Me.m_enumListRelaySwitchCardType.Add(value.Item(Ind))
                Next Ind
            End If
        End Set
    End Property
    Public Property SiloSelected() As Boolean
        Get
            Return Me.m_boolSiloSelected
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolSiloSelected = value
        End Set
    End Property

    Public Property NumberOfSilos() As Byte
        Get
            Return Me.m_intNumberOfSilos
        End Get
        Set(ByVal value As Byte)
            Me.m_intNumberOfSilos = value
        End Set
    End Property

    Public Property GrowingZone() As Byte
        Get
            Return Me.m_intGrowingZone
        End Get
        Set(ByVal value As Byte)
            Me.m_intGrowingZone = value
        End Set
    End Property
    Public Property LevelControl() As Integer
        Get
            Return Me.m_enumLevelControl
        End Get
        Set(ByVal value As Integer)
            Me.m_enumLevelControl = value
        End Set
    End Property
    Public Property MinimumVentilation() As YES_NO
        Get
            Return Me.m_enumMinimumVentilation
        End Get
        Set(ByVal value As YES_NO)
            Me.m_enumMinimumVentilation = value
        End Set
    End Property
    Public Property NaturalVentilation() As YES_NO
        Get
            Return Me.m_enumNaturalVentilation
        End Get
        Set(ByVal value As YES_NO)
            Me.m_enumNaturalVentilation = value
        End Set
    End Property
    Public Property TunnelVentilation() As YES_NO
        Get
            Return Me.m_enumTunnelVentilation
        End Get
        Set(ByVal value As YES_NO)
            Me.m_enumTunnelVentilation = value
        End Set
    End Property
    Public Property FeedCycleInCycle() As Boolean
        Get
            Return Me.m_boolFeedCycleInCycle
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolFeedCycleInCycle = value
        End Set
    End Property
    Public Property CurveSelector() As Integer
        Get
            Return Me.m_enumCurveSelector
        End Get
        Set(ByVal value As Integer)
            Me.m_enumCurveSelector = value
        End Set
    End Property
    ''' <summary>
    ''' Throws NullReferenceException unless SetRelayLanguageGetStringFunction has been
    ''' assigned.
    ''' </summary>
    Public ReadOnly Property GetRelayLanguageString(ByVal RelayCode As Integer) As String
        Get
            Return Me._SetRelayLanguageGetStringFunction.Invoke(RelayCode)
        End Get
    End Property
    ''' <summary>
    ''' Use this property to assign the function to a property. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SetRelayLanguageGetStringFunction() As GetRelayLanguageStringDelegate
        Get
            Return Me._SetRelayLanguageGetStringFunction
        End Get
        Set(ByVal value As GetRelayLanguageStringDelegate)
            Me._SetRelayLanguageGetStringFunction = value
        End Set
    End Property

    Public Property ArmControllerType() As Boolean
        Get
            Return Me.m_boolArmControllerType
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolArmControllerType = value
        End Set
    End Property
    ''' <summary>
    ''' The VentMode field is read and written as a Byte, so values that are not defined
    ''' VentMode members are stored as well.
    ''' </summary>
    Public Property VentMode() As Byte
        Get
            Return Me.m_enumVentMode
        End Get
        Set(ByVal value As Byte)
            Me.m_enumVentMode = value
        End Set
    End Property

    Public Property SetTemperature() As Short
        Get
            Return Me.m_intSetTemperature
        End Get
        Set(ByVal value As Short)
            Me.m_intSetTemperature = value
        End Set
    End Property

    Public Property PressureCardFailed() As YES_NO
        Get
            Return Me.m_enumPressureCardFailed
        End Get
        Set(ByVal value As YES_NO)
            Me.m_enumPressureCardFailed = value
        End Set
    End Property

    Public Property ZeroPressure() As System.Single
        Get
            Return Me.m_snlZeroPressure
        End Get
        Set(ByVal value As System.Single)
            Me.m_snlZeroPressure = value
        End Set
    End Property


    Public Overridable Property TargetPressure() As System.Single
        Get
            Return Me.m_snlTargetPressure
        End Get
        Set(ByVal value As System.Single)
            Me.m_snlTargetPressure = value
        End Set
    End Property

    Public Property TemperatureSensors() As List(Of Short)
        Get
            Return Me.m_intArrayTemperatureSensors
        End Get
        Set(ByVal value As List(Of Short))

            ' Nothing or an empty list keeps the current sensors; otherwise they are replaced
            ' by a copy.
            If value Is Nothing OrElse value.Count = 0 Then
                Exit Property
            Else
                If Me.m_intArrayTemperatureSensors Is Nothing Then Me.m_intArrayTemperatureSensors = New List(Of Short)
                Me.m_intArrayTemperatureSensors.Clear()
                Dim Ind As Integer
                For Ind = 0 To value.Count - 1
                    Me.m_intArrayTemperatureSensors.Add(value.Item(Ind))
                Next Ind
            End If

        End Set
    End Property

    Public Overridable Property FeedInventory() As Single()
        Get
            Return Me.m_snlArrayFeedInventory
        End Get
        Set(ByVal value As Single())
            ' Rejects only Nothing and accepts an empty array. The array is kept by reference,
            ' so edits through either side are seen by both.
            If value Is Nothing Then
                Exit Property
            Else
                Me.m_snlArrayFeedInventory = value
            End If
        End Set
    End Property

    Public Property RelayStatus() As RelayStatus()
        Get
            Return Me.m_enumArrayRelayStatus
        End Get
        Set(ByVal value As RelayStatus())
            ' Keeps the caller's array reference unchanged and accepts Nothing.
            Me.m_enumArrayRelayStatus = value
        End Set
    End Property

    Public Property AnalogOutputs() As Object()
        Get
            Return Me.m_arrayAnalogOutputs
        End Get
        Set(ByVal value As Object())
            Me.m_arrayAnalogOutputs = value
        End Set
    End Property

    Public Overridable Property EmergencyCardSlotLocation() As List(Of Integer)
        Get
            Return Me.m_intArrayEmergencyCardSlotLocation
        End Get
        Set(ByVal value As List(Of Integer))

            ' Nothing or an empty list leaves the slot list as it was; otherwise its items
            ' replace the old ones by copy.
            If value Is Nothing OrElse value.Count = 0 Then
                Exit Property
            Else
                If Me.m_intArrayEmergencyCardSlotLocation Is Nothing Then Me.m_intArrayEmergencyCardSlotLocation = New List(Of Integer)
                Me.m_intArrayEmergencyCardSlotLocation.Clear()
                Dim Ind As Integer
                For Ind = 0 To value.Count - 1
                    Me.m_intArrayEmergencyCardSlotLocation.Add(value.Item(Ind))
                Next Ind
            End If
        End Set
    End Property

    ''' <summary>
    ''' Untyped property holding Object values. The setter runs CBool, so Nothing gives False
    ''' and an unconvertible value throws InvalidCastException.
    ''' </summary>
    Public Property PlatinumVersion301AndUp()
        Get
            Return Me.m_boolPlatinumVersion301AndUp
        End Get
        Set(ByVal value)
            Me.m_boolPlatinumVersion301AndUp = CBool(value)
        End Set
    End Property
    ''' <summary>
    ''' Get/Set a humidity sensors status value at each slot that is present in the controller.
    ''' This applies to old Platinum models (not VPTR Box)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HumiditySensorsStatus() As DalnoMex.EXIST_STATUS()
        Get
            Return Me._HumiditySensorsStatus
        End Get
        Set(ByVal value As DalnoMex.EXIST_STATUS())
            Me._HumiditySensorsStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Number of analog input/output cards present in controller.
    ''' This applies to old Platinum models (not VPTR Box).
    ''' For instance, this number can not exceed 8.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NofAnalogInputCards() As Integer
        Get
            Return Me._NofAnalogInputCards
        End Get
        Set(ByVal value As Integer)
            Me._NofAnalogInputCards = value
        End Set
    End Property
    ''' <summary>
    ''' A list taking place of Global Relays_Cards_Info_Array array variable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RelaysCardInfo() As List(Of Object)
        Get
            Return Me._RelaysCardInfo
        End Get
        Set(ByVal value As List(Of Object))
            ' Nothing until the first non-empty list; later Nothing or empty assignments do
            ' not clear it.
            If value Is Nothing OrElse value.Count = 0 Then
                Exit Property
            End If

            If Me._RelaysCardInfo Is Nothing Then Me._RelaysCardInfo = New List(Of Object)
            Me._RelaysCardInfo.Clear()
            Dim Ind As Integer
            For Ind = 0 To value.Count - 1
                Me._RelaysCardInfo.Add(value.Item(Ind))
            Next Ind
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Converts a weight with CapacityToView or CapacityToTransmit, then to or from kg when
    ''' weight_unit is Kg. The value is rounded by formatting with FractionFormat and parsing
    ''' with CSng. Both follow the current culture, so the decimal separator round-trips. For
    ''' any other weight_unit or direction, the function returns 0.
    ''' </summary>
    Protected Function AirWeightConvertor(ByVal value As Single, ByVal dataDirection As DataDirection, Optional ByVal FractionFormat As String = "{0:0.00}") As Single
        ' Use CapacityToView and CapacityToTransmit functions to get the ConvertedValue and the overridden ConvertWeightForScale
        ' function will do the convertion (according to platform table type: Platinum, PWS tablets  and so forth overrides)

        Dim work As Single

        Select Case dataDirection
            Case DataDirection.ConvertForTablet
                work = CapacityToView(value)
                Select Case weight_unit
                    Case WeightUnits.lbs
                        AirWeightConvertor = CSng(String.Format(FractionFormat, work))
                    Case WeightUnits.Kg
                        ' For example, 100 lbs / 2.2026 = 45.4009, which becomes "45.40" and
                        ' is returned as 45.4.
                        AirWeightConvertor = CSng(String.Format(FractionFormat, (work / 2.2026)))
                End Select
            Case DataDirection.ConvertForTransmit
                work = CapacityToTransmit(value)
                Select Case weight_unit
                    Case WeightUnits.lbs
                        AirWeightConvertor = CSng(String.Format(FractionFormat, work))
                    Case WeightUnits.Kg
                        ' The reverse of the tablet path: 45.4 * 2.2026 = 99.998, which
                        ' becomes "100.00" and is returned as 100.
                        AirWeightConvertor = CSng(String.Format(FractionFormat, (work * 2.2026)))
                End Select
        End Select
    End Function

    ''' <summary>
    ''' convert = 1 maps a raw reading to the display unit, convert = 2 passes the value
    ''' through, and any other value maps a display value back to a raw reading. The return
    ''' value is always a String in the unit's format and the current culture.
    ''' </summary>
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single)
        Dim RetVal
        Dim factor As Single

        Dim FractionFormat As String = "{0:0}"
        Dim zeroFormat As String = "0"
        Dim full_scale As Integer
        ' The raw reading that matches the 0.41 ceiling: 679 on ARM controllers and 890 on the
        ' others.
        If Me.m_boolArmControllerType Then
            full_scale = 679
        Else
            full_scale = 890
        End If
        ' For a unit missing from this list, factor remains 0 and the format remains "{0:0}",
        ' so the display branch returns "0".
        Select Case _PressureUnit
            Case PressureUnits.iwg
                factor = 2.49
                FractionFormat = "{0:0.000}"
            Case PressureUnits.kpa
                factor = 1
                FractionFormat = "{0:0.000}"
            Case PressureUnits.pa
                factor = 249.08
                FractionFormat = "{0:0}"
            Case PressureUnits.MBar
                factor = 2.54
                FractionFormat = "{0:0.000}"
            Case PressureUnits.mmHg
                factor = 25.4
                FractionFormat = "{0:0.00}"
        End Select
        ' The reading is kept between 0 and 1023 - Zero_Press. That limit may be above
        ' full_scale, so the reverse branch cannot reproduce every value shown here.
        If convert = 1 Then
            'Display to table
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure > 1023 - Zero_Press Then
                ' in case of transducer failure
                Pressure = 1023 - Zero_Press
            End If

            ' For example, ARM and iwg: 679 * 0.41 / 679 * 2.49 = 1.0209, shown as "1.021".
            RetVal = Pressure * 0.41 / full_scale * factor
        ElseIf convert = 2 Then
            'Transmit to panel
            RetVal = Pressure
        Else
            'Update variables Press_To_view and Press_To_transmit 
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure / factor > 0.41 Then
                Pressure = 0.41 * factor
            End If
            ' Input above 0.41 * factor is capped, so the raw result is at most full_scale.
            ' For example, ARM and iwg: 1.0209 / 2.49 * 679 / 0.41 = 679.
            RetVal = Pressure / factor * full_scale / 0.41
        End If
        ' Formats every branch, so even the pass-through value of convert = 2 is rounded to
        ' the unit's precision.
        RetVal = String.Format(FractionFormat, RetVal)
        Return RetVal

    End Function


    ''' <summary>
    ''' Convert pressure value from PA to one of known units.
    ''' </summary>
    ''' <param name="Pressure"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function PressureToView(ByVal Pressure As Single)
        ' Use Pressure_Convert function to get the ConvertedValue on the overridden PressureToView function
        ' will do the convertion (according to platform table type: Platinum, PWS tablets  and so forth overrides)
        Me.m_objConvertedValue = Pressure * Me.m_arraySngPressureFactor(Me._PressureUnit)
        ' _PressureUnit indexes both arrays, so their entries must keep PressureUnits order,
        ' one per unit. A larger index throws IndexOutOfRangeException. For example, at index
        ' 2: 50 * 1.0 = 50, shown as "50".
        Return String.Format(Me.m_arrayStrPressureDisplayFormat(Me._PressureUnit), Me.m_objConvertedValue)
    End Function
    ''' <summary>
    ''' Convert presure value from known unit to PA.
    ''' </summary>
    ''' <param name="Pressure"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function PressureToTransmit(ByVal Pressure As Single)
        ' Use Pressure_Convert function to get the ConvertedValue on the overridden PressureToTransmit function
        ' will do the convertion (according to platform table type: Platinum, PWS tablets  and so forth overrides)
        Me.m_objConvertedValue = Pressure / Me.m_arraySngPressureFactor(Me._PressureUnit)
        ' In Single arithmetic, the zero factor at the last index yields infinity (NaN for an
        ' input of 0) instead of an exception.
        Return String.Format(Me.m_arrayStrPressureDisplayFormat(Me._PressureUnit), Me.m_objConvertedValue)

    End Function
    ''' <summary>
    ''' Initialize Platnum Pigs table data structures, initial values.
    ''' </summary>
    ''' <param name="TablePreferncesSet">Recognized values: 1-light 2-dark. If not set, 1 is assumed by default</param>
    ''' <param name="RelatedObjects">Ignored at this time</param>
    ''' <remarks>Overrides cTable.InitializeTable</remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Only runs the base initialization.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' Copy data to structure or from structure.
    ''' </summary>
    ''' <param name="data_direction">Enum DataDirection value: ConvertForTablet  or  ConvertForTransmit</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

    End Sub
    ''' <summary>
    ''' Set rows number and  columns number for Platinum Pigs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    ''' <summary>
    ''' Initialize Platinum Pigs datagrid with data from data structures
    ''' </summary>
    ''' <param name="dg_table">Platinum Pigs datagrid</param>
    ''' <param name="SelectedLanguage">Lang enum value, selected language</param>
    ''' <remarks>Overrides cTable.ConvertDataFromStructureToDataTable method.</remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

    End Sub
    ''' <summary>
    ''' Update data structures with data from Platinum Pigs datagrid
    ''' </summary>
    ''' <param name="dg_table">Platinum Pigs datagrid</param>
    ''' <param name="AbortTransmit">Optional parameter, Boolean, when True, transmit aborted</param>
    ''' <remarks>Overrides cTable.UpdateStruct</remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

End Class
