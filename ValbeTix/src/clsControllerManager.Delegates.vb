' Declares the delegate signatures that clsControllerManager uses for its events and completion
' callbacks, along with two private state enums. Nearly every delegate takes a house or controller
' number first and most take a room number second, so one handler can tell which controller and
' room a notification concerns. The Public delegates can be used outside the assembly, while the
' Friend ones stay inside it.
Imports System.Collections.Concurrent
Imports Communication
Imports ControllerConfiguration
Imports CsBL
Imports DataLayer.DBLogicHandler
Imports GatewayCommObjects
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json
Imports SelveMex
Imports ValbeTix.clsRNBLEngine
Imports ValbeTix.RNBLConfFiles
Imports VelvonoEvents
Imports DalnoMex
Imports SolnoLio
Imports RSW2_Tables
Imports Smart_Tables

Partial Public Class clsControllerManager
    Implements IDisposable

    Public Delegate Sub AlarmsChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Alarms As List(Of AlarmData))
    Friend Delegate Sub CheckSignatureAfterSendToAllEventHandler(HouseNumber As Integer, Request As clsRNBLEngine.RNBLRequest)
    Friend Delegate Sub ClearTableFromCacheEventHandler(HouseNumber As Integer, TokenID As String, MenuID As Integer, SavedDataSet As DataSet)
    ''' <summary>
    ''' Called when controller initialization finishes; the manager instance itself is passed back
    ''' with a success flag, so one callback can serve several managers.
    ''' </summary>
    Public Delegate Sub ControllerInitializeDoneCallBack(ControllerManager As clsControllerManager, ControllerLoadedSuccessfuly As Boolean)
    Friend Delegate Sub ControllerLockedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Result As Boolean)
    ''' <summary>
    ''' Unlike most delegates here it takes a ControllerNumber first, returns its data as a DataRow
    ''' plus a list of clsAlarm, and reports the outcome through IsSuccessful.
    ''' </summary>
    Friend Delegate Sub DashboardLoadCallback(ControllerNumber As Integer, RoomNumber As Integer, drResult As DataRow, Alarms As List(Of clsAlarm), IsSuccessful As Boolean)
    Public Delegate Sub MenuUpdatedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Menu As cMenu)
    Public Delegate Sub OverviewStatusUpdatedEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsOverviewStatus)
    Friend Delegate Sub SendToAllStatusEventHandler(HouseNumber As Integer, Result As eRNBLResult, ErrMsg As String)
    Friend Delegate Sub ShowNotificationEventHandler(HouseNumber As Integer, RoomNumber As Integer, TokenID As String, NotificationMessage As String, NotificationType As eNotificationType)
    Friend Delegate Sub SwitchesChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Switches As List(Of clsSwitchInfo))
    Friend Delegate Sub SystemLockedOKEventHandler(HouseNumber As Integer, RoomNumber As Integer, Result As Boolean)
    Friend Delegate Sub SystemUnLockedOKEventHandler(HouseNumber As Integer, RoomNumber As Integer, Result As Boolean)
    Friend Delegate Sub TableEditModeEndedEventHandler(ControllerNumber As Integer, RoomNumber As Integer, TokenID As String, TableID As Integer)
    Public Delegate Sub TempReminderMessageEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsTempReminderStatus)
    Public Delegate Sub UnitsChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Units As clsUnits)
    Public Delegate Sub WarningMessageEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsWarningStatus)

    ''' <summary>
    ''' Private states for a setting mode; being Private, they can be used only inside
    ''' clsControllerManager.
    ''' </summary>
    Private Enum SettingModeState
        IDLE
        READ_ALARM
        READ_ALARM_OK
        IN_PROCESS
    End Enum

    ''' <summary>
    ''' Private tag for what started a reload, separating the main screen and its fast variant from
    ''' any other source.
    ''' </summary>
    Private Enum eReloadInitiator
        MAIN_SCREEN
        FAST_MAIN_SCREEN
        OTHER
    End Enum
End Class
