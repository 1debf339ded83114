' Base controller logic for exchanging command tables with one controller, identified by
' m_intControllerNumber. Each table is initialized from the shared
' m_objTablesPreferencesInitiator, then read, then copied in a read or write direction, and
' sometimes transmitted, in that order. Table objects are created by reflection from the
' referenced assembly named by TablesAssemblyName, with CreateBaseTableObject as the fallback.
' Many overridable members here do nothing, return a fixed value or throw, so each concrete
' controller type supplies the real behaviour.
#Region "Imports"

Imports Communication.CommonSharedMemory
Imports DalnoMex
Imports SolnoLio
Imports PlatinumPro

Imports System.Reflection
Imports SolnoLio.Utilities
Imports Utilities = DalnoMex.Utilities
Imports System.Xml.Serialization

#End Region

Partial Public MustInherit Class cController

#Region "Variables"

#Region "Index"

#End Region 'Index

#Region "Preferences"

    ''' <summary>
    ''' hold grow mode type from controller (Broiler/Turkey, bratch/continues)
    ''' </summary>
    ''' <remarks></remarks>
#End Region 'Preferences

#End Region 'Variables

#Region "Read Switches"
    ''' <summary>
    ''' Returns the filled switches table and sets IsChanged only when ReadData succeeds, and the
    ''' caller then owns the returned object. On a failed read or an exception, the table is
    ''' disposed, Nothing is returned and IsChanged keeps the value the caller passed in.
    ''' </summary>
    Friend Function ReadControllerSwitchChange(ByRef IsChanged As Boolean) As cSwitchesStatus

        'clsControllerAlarmsStatusTable
        Dim objControllerSwitchesStatusTable As New cSwitchesStatus

        Try
            Utilities.WriteLoggerFile("cController", "ReadControllerSwitchChange", Me.m_intControllerNumber, 0, "Read Controller " & m_intControllerNumber & " Read Controller SwitchChange")


            objControllerSwitchesStatusTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
            ' Runs after InitializeTable and before ReadData, so it works on the initialized table
            ' before any data is requested.
            GetCommandSize(objControllerSwitchesStatusTable)

            If objControllerSwitchesStatusTable.ReadData(Me.m_intControllerNumber) Then

                ' SwitchChanged is read only after this Read-direction copy, so it reflects the
                ' reply just received.
                objControllerSwitchesStatusTable.CopyData(DataDirection.Read)

                IsChanged = objControllerSwitchesStatusTable.SwitchChanged

                Return objControllerSwitchesStatusTable

            End If

        Catch ex As Exception
            ' The exception path disposes the table itself and returns early, so the dispose after
            ' the Try block is not reached.
            Utilities.WriteErrorToFile("cController", "ReadControllerSwitchChange", Me.m_intControllerNumber, 0, ex.ToString, 0, False)
            Utilities.DisposeObject(objControllerSwitchesStatusTable)

            Return Nothing

        End Try

        Utilities.DisposeObject(objControllerSwitchesStatusTable)

        Return Nothing

    End Function

#End Region 'Read Switches

#Region "Write Switches"
    ''' <summary>
    ''' Nothing is transmitted unless the confirm table is read first. Its data is then copied in
    ''' the Write direction and sent back to the same controller number. The Finally block disposes
    ''' the table on success, on a failed read and on an exception.
    ''' </summary>
    Friend Sub SetConfirmSwitchesChange()

        Dim objConfirmSwitchesChangeTable As New cSwitchesConfirm

        Try
            Utilities.WriteLoggerFile("cController", "SetConfirmSwitchesChange", Me.m_intControllerNumber, 0, "Read Controller " & m_intControllerNumber & " Set Confirm Switches Change")


            objConfirmSwitchesChangeTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
            If objConfirmSwitchesChangeTable.ReadData(Me.m_intControllerNumber) Then

                objConfirmSwitchesChangeTable.CopyData(DataDirection.Write)

                objConfirmSwitchesChangeTable.TransmitData(Me.m_intControllerNumber)

            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "Set Confirm Switches Change", Me.m_intControllerNumber, 0, ex.ToString)
        Finally
            Utilities.DisposeObject(objConfirmSwitchesChangeTable)
        End Try

    End Sub

#End Region 'Write Switches

#Region "User Buttons"
    ''' <summary>
    ''' These overridables are empty in the base class, so calling them on a controller type that
    ''' doesn't override them has no effect.
    ''' </summary>
    Friend Overridable Sub BoomButtonClick()

    End Sub

#End Region 'User Buttons

#Region "Confirm temp reminder"
    Friend Overridable Sub ConfirmTempReminder()
    End Sub

#End Region 'Confirm temp reminder

#Region "Confirm warning"

    Friend Overridable Sub ConfirmWarning()

    End Sub
#End Region 'Confirm warning

    ''' <summary>
    ''' In the base class every login attempt fails and the system never reports as locked.
    ''' </summary>
    Friend Overridable Function LogIn(ByVal userName As String, password As String) As Boolean
        Return False
    End Function

    Friend Overridable Function SystemLocked() As Boolean
        Return False
    End Function

#Region "Signatures"

    ''' <summary>
    ''' Return True if the SigntureChange flag has been turned on.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overridable Function GetSignatureChangeFromStatusBar() As Boolean
        ' The base class never reports a signature change. ReadControllerSignatureInSettingMode
        ' relies on this method.
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the signature table is read without an exception. The four signatures
    ''' are passed to UpdateAllSignatures in the order System, Program, IOMap, FactoryDefaults.
    ''' UpdateAllSignatures is empty in the base class.
    ''' </summary>
    Friend Overridable Function ReadControllerSignature() As Boolean
        Dim objSignatureTable As New cSignature

        Try
            Utilities.WriteLoggerFile("cController", "CheckControllerSignatureAfterTransmitTable", Me.m_intControllerNumber, 0, "Read Controller " & m_intControllerNumber & " Signature Data After Transmit table. ")
            ' This sets TableSize on the shared initiator object, not on a copy, so the value
            ' stays set for tables initialized after this call.
            m_objTablesPreferencesInitiator.TableSize = objSignatureTable.TableSize

            objSignatureTable.InitializeTable(Me.m_objTablesPreferencesInitiator)

            Utilities.WriteLoggerFile("cController", "CheckControllerSignatureAfterTransmitTable", Me.m_intControllerNumber, 0, "Get Controller " & m_intControllerNumber & " Signature Data.", 0, config_set.DebugSet.LogScanProcess)

            If objSignatureTable.ReadData(Me.m_intControllerNumber) Then
                objSignatureTable.CopyData(DataDirection.Read)
                Me.UpdateAllSignatures(objSignatureTable.GetSignature(DalnoMex.SignatureType.System), objSignatureTable.GetSignature(DalnoMex.SignatureType.Program), objSignatureTable.GetSignature(DalnoMex.SignatureType.IOMap), objSignatureTable.GetSignature(DalnoMex.SignatureType.FactoryDefaults))
                ' The Return on the next line skips the dispose at the end of the method, so the
                ' table must be disposed here.
                Utilities.DisposeObject(objSignatureTable)
                Return True

            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CheckControllerSignatureAfterTransmitTable", Me.m_intControllerNumber, 0, ex.ToString)
        End Try

        Utilities.DisposeObject(objSignatureTable)

        Return False
    End Function
    ''' <summary>
    ''' Platinum-family controllers read signatures only when the status-bar flag is on. Other
    ''' controller types always read. Because the base GetSignatureChangeFromStatusBar returns
    ''' False, a Platinum controller that doesn't override it never reads its signature here.
    ''' </summary>
    Friend Function ReadControllerSignatureInSettingMode() As Boolean
        If Utilities.IsPLatinumFamily(Me.ControlType) Then
            If GetSignatureChangeFromStatusBar() Then
                Return ReadControllerSignature()
            Else
                Return False
            End If
        Else
            Return ReadControllerSignature()
        End If

    End Function

    Public Overridable Sub SetControllerSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String, ByVal factoryDefaults As String)
    End Sub

    Public Overridable Sub UpdateAllSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String, ByVal factoryDefaults As String)
    End Sub
#End Region 'Signatures

#Region "Parameters For Rsw"

    ''' <summary>
    ''' These base implementations report success without loading anything.
    ''' </summary>
    Public Overridable Function LoadDevicesGroupDefinition() As Boolean
        Return True
    End Function

    Public Overridable Function LoadControllerHardwareMap() As Boolean
        Return True
    End Function

    Public Overridable Function LoadIOMap() As Boolean
        Return True
    End Function

    Public Overridable Function LoadOutputDevicesMap(ByRef IOMap As IOMap) As Boolean
        Return True
    End Function

    Public Overridable Function LoadInputDevicesMap(ByRef IOMap As IOMap) As Boolean
        Return True

    End Function

    Public Overridable Function LoadOutputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Return True
    End Function

    Public Overridable Function LoadInputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Return True
    End Function


#End Region 'Parameters For Rsw

    ''' <summary>
    ''' The base class reports that the configuration load process did not start.
    ''' </summary>
    Public Overridable Function StartConfigurationLoadProcess() As Boolean

        Return False
    End Function

    ''' <summary>
    ''' VersionObject is typed Object, so ReadDataAndControlType and CopyData are resolved by late
    ''' binding at run time. If the factory returns Nothing, the method still returns True and
    ''' leaves VersionObject as Nothing, so callers must check it. It returns False only when the
    ''' read fails or an exception is thrown.
    ''' </summary>
    Public Overridable Function ReadVersion(ByRef VersionObject As Object) As Boolean
        Try
            VersionObject = CreateVersionCommandObjectByControllerType()
            If VersionObject IsNot Nothing Then
                If VersionObject.ReadDataAndControlType(Me.ControlNumber, 0) Then
                    VersionObject.CopyData(DataDirection.Read)
                Else
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "ReadVersion", 0, 0, ex.ToString)
            Return False
        End Try
    End Function

    Friend Overridable Sub InitMainScreenTableData()
        Me.m_objMainScreen.InitializeTable(Me.m_objTablesPreferencesInitiator)
    End Sub

    ''' <summary>
    ''' The base class marks the configuration load as succeeded without receiving anything.
    ''' </summary>
    Public Overridable Sub ReceiveOnce()

        Me.m_boolLoadConfigProcessSucceded = True
    End Sub

    ''' <summary>
    ''' The caller's TableDataBeforeChange is changed by AcceptChanges first, so all of its rows
    ''' become unchanged. In offline mode nothing is validated and the new value is simply placed
    ''' into a copy. Otherwise the table object decides. When no change table comes back, the result
    ''' keeps its default error fields. On an exception, the error code is EC_Program and the
    ''' message holds the full exception text.
    ''' </summary>
    Friend Function CheckValidation(ByVal MenuID As Integer, ByVal Value As Object, ByVal RowNumber As Short, ByVal ColumnNumber As Short, ByVal TableDataBeforeChange As DataTable, ByVal TableObj As cTable, Optional ByVal HouseNumber As Integer = 1) As clsCheckValidationResult

        Dim objReturnedResult As New clsCheckValidationResult
        Dim objTableResult As DalnoMex.CheckValidationResult = Nothing

        Try
            TableDataBeforeChange.AcceptChanges()
            If Me.IsOfflineMode Then
                objTableResult = New DalnoMex.CheckValidationResult
                objTableResult.CheckValidationChanges = TableDataBeforeChange.Copy
                ' For example, RowNumber 2 and ColumnNumber 3 set cell (2,3) of the copy to Value,
                ' and the caller's table keeps its old value.
                objTableResult.CheckValidationChanges(RowNumber)(ColumnNumber) = Value
            Else
                objTableResult = TableObj.CheckValidation(Value, RowNumber, ColumnNumber, TableDataBeforeChange)
            End If


            If objTableResult.CheckValidationChanges Is Nothing Then
                Return objReturnedResult
            Else
                ' The table is copied because objTableResult is disposed right after this block.
                objReturnedResult.CheckValidationChanges = objTableResult.CheckValidationChanges.Copy
                objReturnedResult.ErrorCode = objTableResult.ErrorCode
                objReturnedResult.ErrorMsg = objTableResult.ErrorMsg
            End If

            Utilities.DisposeObject(objTableResult)

        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CheckValidation", 0, 0, ex.ToString)

            objReturnedResult.ErrorCode = eCheckValidErrorCodes.EC_Program
            objReturnedResult.ErrorMsg = ex.ToString
        End Try

        Return objReturnedResult

    End Function

    ''' <summary>
    ''' A null TableObj gives a result whose Message is "Error" and whose limits keep their
    ''' defaults. On an exception only ex.Message is logged, and the object is returned with the
    ''' fields assigned before the failure.
    ''' </summary>
    Friend Function GetMinMaxValue(ByVal TableObj As cTable, ByVal MenuID As Integer, ByVal RowNumber As Short, ByVal ColumnNumber As Short, ByVal TableData As DataTable, ByVal UserUnitSettings As Object) As clsNumricMinMaxValueObject
        Dim objReturn As New clsNumricMinMaxValueObject
        Try
            If TableObj Is Nothing Then
                objReturn.Message = "Error"
                Return objReturn
            End If

            Dim dtResult As NumricMinMaxValueObject = TableObj.GetMinMaxValue(RowNumber, ColumnNumber, TableData, UserUnitSettings)
            objReturn.MaxValue = dtResult.MaxValue
            objReturn.MinValue = dtResult.MinValue
            objReturn.Message = dtResult.Message
            objReturn.IsPreventUnitConversion = dtResult.IsPreventUnitConversion
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "GetMinMaxValue", 0, 0, ex.Message)
        End Try
        Return objReturn

    End Function

    ''' <summary>
    ''' Is reminder active
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckReminder() As TempReminder
        ' The base class reports no active reminder, warning or alarms.
        Return Nothing
    End Function

    Public Overridable Function CheckWarning() As WarningReminder
        Return Nothing
    End Function


    Public Overridable Function ReadActiveAlarms() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' The stored flock number is replaced by whatever the controller reports. With the base
    ''' ReadFlocknumberFromController, that value is always 1.
    ''' </summary>
    Protected Sub CheckFlockNumber()

        Dim intController_FlockNumber As Integer = ReadFlocknumberFromController()

        If Me.m_intFlockNumber <> intController_FlockNumber Then
            Me.m_intFlockNumber = intController_FlockNumber
        End If

    End Sub

    Public Overridable Function ReadFlocknumberFromController() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' The controller is queried only while the mode is still None. Because the base read returns
    ''' None, the query repeats on every call until a derived class returns another mode.
    ''' </summary>
    Protected Sub CheckScaleMode()

        If _ScaleMode = ScaleMode.None Then
            _ScaleMode = ReadScaleModeFromController()
        End If
    End Sub

    Public Overridable Function ReadScaleModeFromController() As ScaleMode
        Return ScaleMode.None
    End Function

    Protected Overridable Function EnableDisableTablesSetpointBtn(Optional ByVal SetPointTableName As String = "") As Boolean
        Return False
    End Function

    ''' <summary>
    ''' All three Fill methods throw in the base class, so every controller type that is used for
    ''' overview or dashboard rows must override them.
    ''' </summary>
    Public Overridable Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As System.Data.DataRow, ByRef alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        Throw New NotImplementedException("Every inherited controller must implement function 'FillOverviewInfoInRow'")
    End Sub

    Public Overridable Sub FillOverviewInfoInRow(ByRef dataRow As System.Data.DataRow, ByRef alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        Throw New NotImplementedException("Every inherited controller must implement function 'FillOverviewInfoInRow'")
    End Sub

    Public Overridable Sub FillDashboardInfoInRow(ByRef dataRow As System.Data.DataRow, ByRef alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        Throw New NotImplementedException("Every inherited controller must implement function 'FillDashboardInfoInRow'")
    End Sub

    ''' <summary>
    ''' The base class logs through the error file and reports failure.
    ''' </summary>
    Public Overridable Function StopSiren() As Boolean
        Utilities.WriteErrorToFile("cController", "StopSiren", Me.m_intControllerNumber, 0, "Stop siren function isn't implemented in this controller type.")
        Return False
    End Function

    ''' <summary>
    ''' An error code of 127 from Ping overrides the ping's own result. For example, a ping that
    ''' returns True with code 127 makes this method return False.
    ''' </summary>
    Public Overridable Function PingController() As Boolean

        Dim isSuccess As Boolean
        Dim intErrorCode As Integer = 0

        isSuccess = Me.m_objCommincationMessageAssembly.Ping(Me.m_intControllerNumber, 0, intErrorCode, 0)

        If intErrorCode.Equals(127) Then
            isSuccess = False
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' The initialized flag is set before the units are assigned. All seven unit settings are
    ''' written to the shared initiator, replacing any earlier choices.
    ''' </summary>
    Public Overridable Sub SetDefaultUnits()


        '' Set the default Capacity unit (LIT)
        Me.m_boolIsDefaultUnitsWasInitialized = True
        m_objTablesPreferencesInitiator.CapacityUnit = CapcityUnits.Liter
        m_objTablesPreferencesInitiator.LengthUnit = LengthUnits.M
        m_objTablesPreferencesInitiator.PressureUnit = PressureUnits.Kpa
        m_objTablesPreferencesInitiator.TemperatureUnit = TempUnits.C
        m_objTablesPreferencesInitiator.WeightUnit = WeightUnits.K
        m_objTablesPreferencesInitiator.SpeedUnit = SpeedUnits.Kph
        m_objTablesPreferencesInitiator.VolumeUnit = VolumeUnits.Liter
    End Sub

    ''' <summary>
    ''' TableObj is passed ByRef and is set from the menu ID even when the method then reports
    ''' failure. It returns TransmitSuccess only when CreateMenuFromTableObj returns True. That is
    ''' never the case in the base class, whose version returns False. An unknown menu ID and any
    ''' exception both map to TransmitFailWrongInputData.
    ''' </summary>
    Public Function SetReferenceToRequestedControllerMenu(ByRef TableObj As cTable, ByVal MenuID As Integer) As DalnoMex.ReadWriteTablesStates

        Try


            TableObj = CreateTableObject(MenuID)

            If TableObj Is Nothing Then
                Utilities.WriteErrorToFile("cController", "SetReferenceToRequestedControllerMenu", 0, 0, "TableObj is NULL. The MenuId " & MenuID & " does not exist.")
                Return ReadWriteTablesStates.TransmitFailWrongInputData
            End If


            If CreateMenuFromTableObj(TableObj, MenuID) = True Then
                '  ok
                Return ReadWriteTablesStates.TransmitSuccess
            Else
                ' can not create object by name class from menu manager
                Return ReadWriteTablesStates.TransmitFailWrongInputData
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "SetReferenceToRequestedControllerMenu", 0, 0, ex.ToString)
            Return ReadWriteTablesStates.TransmitFailWrongInputData
        End Try
    End Function

    Protected Overridable Function CreateMenuFromTableObj(ByRef TableObj As cTable, ByVal MenuID As Integer) As Boolean
        Return False
    End Function

    Protected Overridable Function SoftCopyToTableObj(ByRef TableObj As cTable) As Boolean
        Return False
    End Function


    ''' <summary>
    ''' If CreateTableObject returns Nothing, the InitializeTable call throws. The catch block then
    ''' logs the error and returns Nothing.
    ''' </summary>
    Protected Function BoxesNumber() As Dictionary(Of Integer, String)
        Try
            Dim objRelayTestTable As cTable = CreateTableObject("RelaysTest")
            objRelayTestTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
            Return objRelayTestTable.ExtensionNumber
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "BoxesNumber", 0, 0, ex.ToString)

            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the table's display answer as a string, or an empty string when the table can't be
    ''' created or initialized.
    ''' </summary>
    Protected Function IsTablesCanBeDispaly(ByVal TableClassName As String) As String
        Try
            Dim objTable = CreateTableObject(TableClassName)
            objTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
            Return objTable.TableMenuCanBeDisplay()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "IsTablesCanBeDispaly", 0, 0, ex.ToString)
            Return ""
        End Try
    End Function


#Region "Create Table"

    ''' <summary>
    ''' Looks for a referenced assembly whose name matches TablesAssemblyName and loads the class
    ''' "&lt;assemblyName&gt;.&lt;TableClassName&gt;" from it, so the namespace must match the
    ''' assembly name. If the class isn't found, the base table factory is used. Nothing is returned
    ''' when no referenced assembly matches, or when an exception is thrown, including a failed cast
    ''' to cTable.
    ''' </summary>
    Protected Function CreateTableObject(ByVal TableClassName As String) As cTable

        Dim strTableAssemblyName As String = Me.TablesAssemblyName()
        Dim objTable As cTable = Nothing

        Try

            For Each objAssembly As AssemblyName In Assembly.GetExecutingAssembly.GetReferencedAssemblies
                If objAssembly.Name = strTableAssemblyName Then

                    objTable = CType(Assembly.Load(objAssembly).CreateInstance(strTableAssemblyName & "." & TableClassName), cTable)
                    If objTable Is Nothing Then
                        objTable = CreateBaseTableObject(Me, TableClassName)
                    End If

                    Return objTable

                End If
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CreateTableObject", 0, 0, ex.ToString)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' An empty class name from the menu manager returns Nothing before the requested key and
    ''' multi-language names are recorded. Otherwise both names are stored on the controller as side
    ''' effects, even if creation fails later.
    ''' </summary>
    Protected Overridable Function CreateTableObject(ByVal MenuID As Integer) As cTable

        Dim strMenuTableMainClassName As String
        Dim strNamespace As String
        Dim TableObj As cTable = Nothing

        Try

            strMenuTableMainClassName = Me.m_objMenuManager.MenuMainClassName(MenuID)
            If strMenuTableMainClassName = "" Then
                Return TableObj
            Else
                'account for platinum metadata and table factory
                Me.m_strRequestedTableKeyName = strMenuTableMainClassName
                Me.m_strRequestedTableMultiLanguageName = strMenuTableMainClassName
                strNamespace = Me.TablesAssemblyName()
            End If


        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CreateTableObject", 0, 0, ex.ToString)

            Return Nothing
        End Try


        Try
            For Each objAssembly As AssemblyName In Assembly.GetExecutingAssembly.GetReferencedAssemblies
                If objAssembly.Name = strNamespace Then
                    ' With XML metadata, a cXMLTable is built directly from the menu and command
                    ' IDs. The assembly's class is not used in that case.
                    If Me.MetadataType = DataLoadingType.xml Then
                        TableObj = New cXMLTable(MenuID, Me.m_objMenuManager.GetCommandID(MenuID), strMenuTableMainClassName, Me.m_objTablesPreferencesInitiator.IsOfflineMode)
                    Else

                        TableObj = CType(Assembly.Load(objAssembly).CreateInstance(strNamespace & "." & strMenuTableMainClassName), cTable)

                        'if there is assembly on premis but the table not exist - take it from default
                        If TableObj Is Nothing Then
                            TableObj = CreateBaseTableObject(Me, strMenuTableMainClassName)
                        End If


                        ' A factory wrapper is not itself the table: it is replaced by the table
                        ' it builds from the shared initiator.
                        If Utilities.IsVelvonoTableObject(TableObj, "cPlatinumTableFactoryWrapper") Then
                            TableObj = CType(TableObj, cPlatinumTableFactoryWrapper).CreateTable(Me.m_objTablesPreferencesInitiator)

                        End If

                    End If
                    ' If both reflection and the base fallback return Nothing, this line throws.
                    ' The catch block logs it, and the method returns TableObj, which is Nothing
                    ' at that point.
                    TableObj.TableDelayTime = config_set.comm_set.SpecialTableDelayTime
                    Return TableObj
                End If
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CreateTableObject", 0, 0, ex.ToString)
        End Try

        Return TableObj

    End Function

#End Region 'Create Table

#Region "Flock Properties"
#End Region 'Flock Properties

End Class
