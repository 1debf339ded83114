' Builds a table that pairs dashboard house and global fields with unit types, fills a global
' dashboard row with localized unit labels, runs the menu-cache start-up, and moves old
' single-file XML history into per-house folders. StartMenusCache steps m_enumCacheState through a
' small state machine. It resets m_intListCachedControllers, lets InitControllersCache add each
' connected controller's number and hand that shared list to the controller's manager, then waits
' in WaitForControllerToFinishCacheLoad until the list is empty. ConvertHistoryFilesIfRequired
' looks for H*.xml files and starts ConvertFromOldFileFormatToNewFormat on its own thread through
' RunThread. StopMenusCache cancels the background menu read task, if one exists, and waits for it
' to end.
#Region "Class Site Imports"
Imports System.IO
Imports System.Threading
Imports GatewayCommObjects
Imports Newtonsoft.Json
Imports DalnoMex
Imports SelveMex
Imports SelveMex.Classes.Core
#End Region

Partial Friend Class clsSite

#Region "Constants/ Fields"

  '#2016-0311# - Back Menu Init As Real Background Process tasks [START]
#End Region '/Constants/ Fields

#Region "Methods"
  ''' <summary>
  ''' Creates m_dtUnitTypes with one column per DashboardUnitTypesFields name, then adds one row per
  ''' house field and one per global field. Rows are filled by position (0 = table name constant, 1
  ''' = field name, 2 = unit type), so the order of the DashboardUnitTypesFields members decides
  ''' which column gets which value.
  ''' </summary>
  Private Sub InitializeUnitTypesTable()
    m_dtUnitTypes = New DataTable()
    For Each strColName In [Enum].GetNames(GetType(DashboardUnitTypesFields))
      m_dtUnitTypes.Columns.Add(strColName)
    Next

    Dim lstHouseFields As List(Of String) = [Enum].GetNames(GetType(DashboardHouseFields)).ToList
    Dim lstGlobalFields As List(Of String) = [Enum].GetNames(GetType(DashboardGlobalFields)).ToList

    For Each strLine As String In lstHouseFields
      ' Percent is the fallback. A field with no matching case keeps it and still gets a row, so a
      ' new enum member is logged but never left out of the table.
      Dim intFormat As MDT_UnitTypes = MDT_UnitTypes.Percent 'myFormat

      ' Enum.Parse turns the name back into the enum value for the Select. For example,
      ' "MinVentilation" matches the MinVentilation case and yields the row
      ' (WEBDASH_TABLENAME_HOUSES, "MinVentilation", AirFlow).
      Select Case [Enum].Parse(GetType(DashboardHouseFields), strLine)
        Case DashboardHouseFields.OutsideTemperatureDisplay
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.OutsideTemperature1
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.OutsideTemperature2
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.MinVentilation
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.MinVentilationDisplay
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.MinVentilationReturn
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.Static_Pressure
          intFormat = MDT_UnitTypes.BulletCounter

        Case DashboardHouseFields.Static_Pressure_Set
          intFormat = MDT_UnitTypes.BulletCounter

        Case DashboardHouseFields.Static_Pressure_Delta
          intFormat = MDT_UnitTypes.BulletCounter

        Case DashboardHouseFields.WaterMeterAccumulated
          intFormat = MDT_UnitTypes.BulletCounter

        Case DashboardHouseFields.ReturnTemperature
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.SupplyTemperature
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.Moisture
          intFormat = MDT_UnitTypes.Temperature

        Case DashboardHouseFields.WaterConsumption
          intFormat = MDT_UnitTypes.Volumes

        Case DashboardHouseFields.TempControllSenserAve
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.ExtendedReturnTemperature
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.csLayer1Temperature
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer2Temperature
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer3Temperature
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer4Temperature
          intFormat = MDT_UnitTypes.Temperature

        Case DashboardHouseFields.ActualTemperatureSet_1
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.ActualTemperatureSet_2
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.ActualTemperatureSet_3
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.ActualTemperatureSet_4
          intFormat = MDT_UnitTypes.Temperature

        Case DashboardHouseFields.csLayer1TemperatureDelta
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer2TemperatureDelta
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer3TemperatureDelta
          intFormat = MDT_UnitTypes.Temperature
        Case DashboardHouseFields.csLayer4TemperatureDelta
          intFormat = MDT_UnitTypes.Temperature

        Case DashboardHouseFields.CO2
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.AMMONIA
          intFormat = MDT_UnitTypes.PPM

        Case DashboardHouseFields.SET_AMMONIA
          intFormat = MDT_UnitTypes.PPM

        Case DashboardHouseFields.AMMONIA_2
          intFormat = MDT_UnitTypes.PPM

        Case DashboardHouseFields.SET_AMMONIA_2
          intFormat = MDT_UnitTypes.PPM

        Case DashboardHouseFields.ActualPressureDeltaSet
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.ControllerCO2_Binded
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.MaxVentilation
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.MaxVentilationDisplay
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.WaterTurbulence
          intFormat = MDT_UnitTypes.Percent

        Case DashboardHouseFields.PitTemperature
          intFormat = MDT_UnitTypes.Temperature

        Case DashboardHouseFields.WindSpeedDelta
          intFormat = MDT_UnitTypes.Speed

        Case DashboardHouseFields.CurrentVentilation
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardHouseFields.AH_External_Temperature
          intFormat = MDT_UnitTypes.Percent

        ' An unhandled field is only written to the logger with its name. Nothing is thrown, so
        ' the loop goes on and the row is added with the Percent fallback.
        Case Else
          WriteLoggerFile("clsSite", "InitializeUnitTypesTable", 0, 0, String.Format("[WEB] Site is missing case for dashboard house MDT field '{0}'.", strLine),, False)
      End Select

      ' Each house field gets exactly one row, whether or not a case matched it.
      Dim rowUnit As DataRow = m_dtUnitTypes.NewRow
      rowUnit(0) = WEBDASH_TABLENAME_HOUSES
      rowUnit(1) = strLine
      rowUnit(2) = intFormat
      m_dtUnitTypes.Rows.Add(rowUnit)
    Next

    '======================================================================================================
    For Each strLine As String In lstGlobalFields
      Dim intFormat As MDT_UnitTypes = MDT_UnitTypes.Percent 'myFormat

      ' Global fields follow the same scheme and fallback, but their rows are tagged with
      ' WEBDASH_TABLENAME_GLOBAL instead of the houses table name.
      Select Case [Enum].Parse(GetType(DashboardGlobalFields), strLine)
        Case DashboardGlobalFields.GlobalTemperatureAverageOutside
          intFormat = MDT_UnitTypes.Percent

        Case DashboardGlobalFields.SumVolume
          intFormat = MDT_UnitTypes.AirFlow

        Case DashboardGlobalFields.AccumulatedVolume
          intFormat = MDT_UnitTypes.Percent

        Case Else
          WriteLoggerFile("clsSite", "InitializeUnitTypesTable", 0, 0, String.Format("[WEB] Site is missing case for dashboard global MDT field '{0}'.", strLine),, False)
      End Select

      Dim rowUnit As DataRow = m_dtUnitTypes.NewRow
      rowUnit(0) = WEBDASH_TABLENAME_GLOBAL
      rowUnit(1) = strLine
      rowUnit(2) = intFormat
      m_dtUnitTypes.Rows.Add(rowUnit)
    Next
  End Sub

  '--------------------------------------------------------------------------------------------------------------
  Private Sub AddGlobalUnitsToDashboard(ByRef GlobalRow As DataRow)
    ' Writes to the GlobalRow column that has the same name as each ControllerMainScreenUnits
    ' member, so the row's table must already contain a column for every member name. Each value
    ' is the UnitsHolder setting, cast to its ControllerConfiguration enum and passed through the
    ' matching Utilities LANG_KEY_ member.
    For Each strColName In [Enum].GetNames(GetType(ControllerMainScreenUnits))
      Select Case [Enum].Parse(GetType(ControllerMainScreenUnits), strColName)

        Case ControllerMainScreenUnits.CAPACITY_UNIT
          Dim enumCapacityUnit = CType(m_objWebAppsDataHandler.UnitsHolder.CapacityUnit, ControllerConfiguration.CAPACITY_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_CAPACITY_UNITS(enumCapacityUnit)
          Exit Select

        Case ControllerMainScreenUnits.LENGTH_UNIT '- METRIC 
          Dim enumThisLengthUnit = CType(m_objWebAppsDataHandler.UnitsHolder.LengthUnit, ControllerConfiguration.LENGTH_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_METRIC_NONE_METRIC(enumThisLengthUnit)
          Exit Select
        Case ControllerMainScreenUnits.PRESSURE_UNIT '- PRESSURE
          Dim enumThisPressureUnit = CType(m_objWebAppsDataHandler.UnitsHolder.PressureUnit, ControllerConfiguration.PRESSURE_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_PRESSURE_UNIT(enumThisPressureUnit)
          Exit Select

        Case ControllerMainScreenUnits.TEMPERATURE_UNIT
          Dim enumThisTempUnit = CType(m_objWebAppsDataHandler.UnitsHolder.TemperatureUnit, ControllerConfiguration.TEMPERATURE_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_TEMP_UNITS(enumThisTempUnit)
          Exit Select

        Case ControllerMainScreenUnits.VOLUME_RESULT_UNIT

          Dim enumThisVolumeUnit = CType(m_objWebAppsDataHandler.UnitsHolder.VolumeUnit, ControllerConfiguration.VOLUME_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_VOLUME_UNIT(enumThisVolumeUnit)
          Exit Select

        Case ControllerMainScreenUnits.WEIGHT_UNIT
          Dim enumThisWeightUnit = CType(m_objWebAppsDataHandler.UnitsHolder.WeightUnit, ControllerConfiguration.WEIGHT_UNITS)

          GlobalRow.Item(strColName) = Utilities.LANG_KEY_WEIGHT_UNIT(enumThisWeightUnit)
          Exit Select

        Case Else
          ' An unknown unit name is logged as an error and its column is left unchanged. The
          ' remaining names are still processed.
          WriteErrorToFile("clsSite", "AddGlobalUnitsToDashboard", 0, 0, String.Format("Controller unit '{0}' case is not implemented.", strColName))
      End Select
    Next
  End Sub

#Region "Cache Init Methods"

  '#2016-0311# - Back Menu Init As Real Background Process tasks [END]

  '#2016-0511# - CACHE This Init Method Starts As A New Thread [START]
  Public Sub StartMenusCache()
    ' The start time is kept so the performance log gets an entry on both the success path and the
    ' exception path.
    Dim cacheStartTime As Date = Date.Now
    m_enumCacheState = InitCacheStates.START_CACHE

    'clears the list in case that when the previos init didn't complete on time
    'and some housess didn't load the cache
    If IsFullReScan Then
      m_intListCachedControllers.Clear()
    Else
      For Each ocontrollerNumByte In m_objSearchList
        If m_intListCachedControllers.Contains(ocontrollerNumByte) Then
          m_intListCachedControllers.Remove(ocontrollerNumByte)
        End If
      Next
    End If

    Try
      'To Prevent Careatin a new thread for menu cache since it will
      'be done on the one thread of the scan
      While (m_enumCacheState <> InitCacheStates.IDLE)

        Select Case (m_enumCacheState)
          Case InitCacheStates.START_CACHE
            ' The state reads IN_PROCESS for as long as the managers are being initialized. It
            ' moves to the waiting state only after InitControllersCache returns.
            m_enumCacheState = InitCacheStates.IN_PROCESS
            'this will initialize the cache for every controller.
            'The loading of the cache will occur in commands listeners.
            InitControllersCache()
            m_enumCacheState = InitCacheStates.WAIT_FOR_CACHE_TO_FINISH
          Case InitCacheStates.WAIT_FOR_CACHE_TO_FINISH
            ' Blocks until the shared list is empty and then sets DONE_CACHE, so the next pass of
            ' the loop logs the timing and ends.
            WaitForControllerToFinishCacheLoad()
          Case InitCacheStates.DONE_CACHE
            'All Comamnd queus are clean and all controllers are loading cache
            Dim cacheEndTime As Date = Date.Now
            Utilities.WriteSystemLoadingActionToPerformanceLog("MenusCache", cacheStartTime, cacheEndTime)
            m_enumCacheState = InitCacheStates.IDLE
        End Select
      End While
      ' The completion message is written only when the state machine reaches IDLE without an
      ' exception.
      WriteLoggerFile("clsSite", "StartMenusCache", 0,,
                      "D O N E      L O A D I N G      M E N U      C A C H E      F O R      A L L      H O U S E S",,, True,,, True)
    Catch ex As Exception
      ' On an exception the error and the elapsed time are logged. m_enumCacheState keeps whatever
      ' value it had when the exception was thrown.
      WriteErrorToFile("clsSite", "StartMenusCache", 0, 0, ex.ToString)
      Dim cacheEndTime As Date = Date.Now
      Utilities.WriteSystemLoadingActionToPerformanceLog("MenusCache", cacheStartTime, cacheEndTime)
    End Try

  End Sub

  ''' <summary>
  ''' Spins with no pause until other code has removed every number from m_intListCachedControllers.
  ''' When no controller was added, it returns at once. It then marks the cache done and clears the
  ''' shared clsControllerManager.IsColdStart flag.
  ''' </summary>
  Private Sub WaitForControllerToFinishCacheLoad()
    While (m_intListCachedControllers.Count > 0)
      m_enumCacheState = InitCacheStates.IN_PROCESS
    End While
    m_enumCacheState = InitCacheStates.DONE_CACHE

    clsControllerManager.IsColdStart = False
    WriteLoggerFile("Site", "WaitForControllerToFinishCacheLoad", 0, 0, "IsColdStart = False")
  End Sub

#End Region 'Cache Init Methods

  ''' <summary>
  ''' Cancel asks the task to stop and Wait blocks until it has finished. The Using block then
  ''' disposes the token source. Both fields are set to Nothing, so a second call does nothing and a
  ''' new task can be created later.
  ''' </summary>
  Private Sub StopMenusCache()
    If m_objBackMenuReadTask IsNot Nothing Then
      Using m_objBackMenuReadCancelToken
        m_objBackMenuReadCancelToken.Cancel()
        m_objBackMenuReadTask.Wait()
      End Using
      m_objBackMenuReadCancelToken = Nothing
      m_objBackMenuReadTask = Nothing
    End If
  End Sub

  '#2016-0511# - CACHE This Init Method Starts As A New Thread [END]

  Friend Sub CheckIfSwitchesChanged()
    ' Passes the check on to every manager in dicControllerManagers.LstManagers, in list order.
    For Each oMngIns As clsControllerManager In dicControllerManagers.LstManagers
      oMngIns.CheckIfSwitchesChanged()
    Next
  End Sub

  '#2016-0511# - CACHE This Init Method Starts As A New Thread [START]
  Private Sub InitControllersCache()
    ' Only connected managers are handled. Disconnected controllers are never added to the shared
    ' list, so the wait loop does not depend on them.
    For Each oMngIns As clsControllerManager In dicControllerManagers.LstManagers
      If oMngIns.Status.ConnectionStatus = eConnectionStatus.Connected Then
        WriteLoggerFile("clsSite", "InitMenusCache", oMngIns.Controller.ControlNumber, 0, "Start Load Cache For House:" & oMngIns.Controller.ControlNumber.ToString,,, True,,, True)
        Try
          ' In both branches the controller number goes into the shared list before
          ' InitControllerCache is called, so the list already holds that number when the manager
          ' receives it.
          If IsFullReScan Then
            'Adding the house number to all houses chached and calling the init cache in the controller manager
            'for each of the houses, no matter if they are in the list of houses to do the cache for
            If m_intListCachedControllers.Contains(oMngIns.Controller.ControlNumber) = False Then
              m_intListCachedControllers.Add(oMngIns.Controller.ControlNumber)
            End If
            oMngIns.InitControllerCache(m_intListCachedControllers)
          Else
            ' In a partial rescan only controllers in m_objSearchList are cached. StartMenusCache
            ' has already removed those numbers, so adding them here does not create duplicates.
            If m_objSearchList.Contains(oMngIns.Controller.ControlNumber) Then
              'Adding the house number to all houses chached before calling the init cache in the controller manager
              'just for the houses that in the list of houses to do the cache for
              m_intListCachedControllers.Add(oMngIns.Controller.ControlNumber)
              oMngIns.InitControllerCache(m_intListCachedControllers)
            End If

          End If
        Catch ex As Exception
          ' Removing the number after a failure keeps WaitForControllerToFinishCacheLoad from
          ' waiting on a controller whose initialization threw.
          m_intListCachedControllers.Remove(oMngIns.Controller.ControlNumber)
          WriteErrorToFile("clsSite", "InitMenusCache", oMngIns.Controller.ControlNumber, 0,
                           $"Failed initializing controller's cache")
        End Try
      End If
    Next
  End Sub

#End Region 'Methods

  ''' <summary>
  ''' Sets prmLstFiles to the H*.xml files in the product folder, which is HistoryFolder plus the
  ''' connection-type subfolder, or in HistoryFolder itself when that subfolder does not exist.
  ''' Returns True only if at least one file is found. If neither folder exists, prmLstFiles stays
  ''' Nothing and the result is False.
  ''' </summary>
  Private Function IsConversionFromOneFileIsRequired(ByRef prmLstFiles As List(Of String)) As Boolean
    Dim boolIsConversionRequired As Boolean = False
    'file format done per product
    Dim strFolderPath As String = Path.Combine(modConsts.HistoryFolder, modGlobals.config_set.global_set(modGlobals.config_set.comm_set.conn_type))
    prmLstFiles = Nothing
    If IO.Directory.Exists(strFolderPath) = False Then
      strFolderPath = HistoryFolder
    End If
    If IO.Directory.Exists(strFolderPath) Then
      ' Only the top level of the folder is searched. Every name returned starts with H, so the
      ' house key built from it later is never empty.
      prmLstFiles = IO.Directory.GetFiles(strFolderPath, "H*.xml").ToList()
      If prmLstFiles.Count > 0 Then
        boolIsConversionRequired = True
      End If

    End If
    Return boolIsConversionRequired
  End Function

  Private Sub ConvertHistoryFilesIfRequired()
    Dim lstFiles As New List(Of String)
    ' The empty list created above is replaced through the ByRef argument with either Nothing or
    ' the list of found files.
    Dim boolIsConvertingFileFormatRequired As Boolean = IsConversionFromOneFileIsRequired(lstFiles)
    If boolIsConvertingFileFormatRequired Then

      'Put in a Thread 
      RunThread(New ParameterizedThreadStart(AddressOf ConvertFromOldFileFormatToNewFormat), lstFiles)
    End If
  End Sub

  ''' <summary>
  ''' Runs on its own thread. For each house it takes the newest old-format file, saves each listed
  ''' history table into the new per-house folder layout, keeps a copy of the data set under
  ''' OldFormatFiles and deletes the source file.
  ''' </summary>
  Private Sub ConvertFromOldFileFormatToNewFormat(prmLstFilesNames As List(Of String))
    Dim histFilesDic As New Dictionary(Of String, FileInfo)
    Dim newTableFolder As String = ""
    Dim conTypeFolder As String = modGlobals.config_set.global_set(modGlobals.config_set.comm_set.conn_type)

    Dim HistDs As DataSet = New DataSet


    Dim fileCurrentHistoryFile As FileInfo = Nothing
    Dim strFolderPath As String = Path.Combine(modConsts.HistoryFolder, conTypeFolder)
    Dim strHouseFileName As String
    Dim strHouseNum As String
    Dim strHouseFolderName As String = ""

    If IO.Directory.Exists(strFolderPath) = False Then
      strFolderPath = modConsts.HistoryFolder
    End If
    ' Groups files by the text before the first underscore and keeps only the most recently
    ' created file for each house. For example, of H3_A.xml and H3_B.xml only the newer stays
    ' under key "H3". Files whose names contain no underscore are skipped.
    For Each strHistoryFilePath In prmLstFilesNames
      fileCurrentHistoryFile = New FileInfo(strHistoryFilePath)

      If fileCurrentHistoryFile.Name.Contains("_") Then
        strHouseNum = fileCurrentHistoryFile.Name.Split("_")(0)

        If histFilesDic.ContainsKey(strHouseNum) Then
          If fileCurrentHistoryFile.CreationTime > histFilesDic(strHouseNum).CreationTime Then
            histFilesDic(strHouseNum) = fileCurrentHistoryFile
          End If
        Else
          histFilesDic.Add(strHouseNum, fileCurrentHistoryFile)
        End If
      End If
    Next

    For Each strHistoryFileNameKVP In histFilesDic
      ' Reset empties the data set of the previous house's tables before ReadXml loads the next
      ' file.
      HistDs.Reset()
      strHouseFileName = strHistoryFileNameKVP.Value.Name
      strHouseNum = strHistoryFileNameKVP.Key
      ' Removes the "house_" prefix and the extension to get the table folder name, so
      ' "H3_Main.xml" becomes "Main".
      newTableFolder = strHouseFileName.Replace($"{strHouseNum}_", "").Replace(fileCurrentHistoryFile.Extension, "")

      ' Strips the leading character of the key, so "H3" gives a folder named House_3 under the
      ' writable folder's History\<connection type> path.
      strHouseFolderName = Path.Combine(config_set.global_set.GlobalFolderAvailbleForWritingFiles, "History", conTypeFolder, $"House_{strHouseNum.Remove(0, 1)}")
      Dim houseFolderPath As String = Path.Combine(strHouseFolderName, newTableFolder)
      ' CreateDirectory also creates any missing parent folders and does nothing if the folder
      ' already exists.
      Directory.CreateDirectory(houseFolderPath)
      Call CreateControllerMasterSignatureFile(strHouseFolderName, newTableFolder)

      HistDs.ReadXml(strHistoryFileNameKVP.Value.FullName)
      Dim tempDictTypes As New Dictionary(Of String, String)
      ' The HistoryTablesProperties table maps table names to signatures. Rows with a blank name
      ' are skipped, and only the first row for each name is kept.
      If HistDs.Tables.Contains("HistoryTablesProperties") Then
        Dim HistTypesDT As DataTable = HistDs.Tables("HistoryTablesProperties")
        For Each oRow In HistTypesDT.Rows
          If String.IsNullOrWhiteSpace(clsHelperMngStat_Convert.ChkNullStr(oRow("Name"))) = False Then
            Dim typeName As String = oRow("Name").ToString()
            If Not tempDictTypes.ContainsKey(typeName) Then
              Dim signature As String = clsHelperMngStat_Convert.ChkNullStr(oRow("Signature"))
              tempDictTypes.Add(typeName, signature)
            End If
          End If
        Next
      End If
      Dim currentHistoryDt As DataTable = Nothing
      For Each strMasterType As KeyValuePair(Of String, String) In tempDictTypes
        Dim strMasterTypeName As String = strMasterType.Key
        Dim strMasterTypeSignature As String = strMasterType.Value


        ' A listed name is converted only if the data set also holds a table with that name. A
        ' table that fails validation is not saved, but its source file is still archived and
        ' deleted below.
        If HistDs.Tables.Contains(strMasterTypeName) Then
          currentHistoryDt = HistDs.Tables(strMasterTypeName)
          Dim loadedFile As New clsMngIns_LoadedTableFilesData(strMasterTypeName)
          loadedFile.FilePath = houseFolderPath
          If loadedFile.ValidateHistoryTableDataLoaded(currentHistoryDt, False, True) Then
            loadedFile.LastTimeLoaded = Now()
            loadedFile.SavedSignature = strMasterTypeSignature
            loadedFile.SaveDataToFile(,, True)
          End If
        End If
      Next
      ' The loaded data set is written to OldFormatFiles under the original file name before the
      ' source is deleted. If the write throws, the delete is not reached and the original file
      ' stays. The error is logged and the next house is processed.
      Try
        Directory.CreateDirectory(Path.Combine(houseFolderPath, "OldFormatFiles"))
        HistDs.WriteXml(Path.Combine(houseFolderPath, "OldFormatFiles", strHistoryFileNameKVP.Value.Name))
        File.Delete(strHistoryFileNameKVP.Value.FullName)
      Catch ex As Exception
        WriteErrorToFile("clsSite", "ConvertFromOldFileFormatToNewFormat", 0, 0, ex.ToString())
      End Try
    Next
  End Sub

End Class
