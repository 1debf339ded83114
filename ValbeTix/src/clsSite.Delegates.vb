' Declares, inside the clsSite partial class, a private enum of cache-initialization states and
' the delegate signatures for the site's notifications. Most delegates name a house and room
' number and carry the changed data, such as alarms, switches, units, a menu or a status object.
' SendToAllStatusEventHandler reports a house-level result with an error message, and
' RestartMainScreenProcessEventHandler takes no arguments.
Imports System.Collections.Generic
Imports GatewayCommObjects
Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager
Imports SelveMex

Partial Class clsSite
    Implements IDisposable

#Region " Enums "

    ''' <summary>
    ''' Names cache-initialization stages from start through in-process and done, a wait for a
    ''' running cache to finish, and idle; being Private, it is visible only inside clsSite.
    ''' </summary>
    Private Enum InitCacheStates
        START_CACHE
        IN_PROCESS
        DONE_CACHE
        WAIT_FOR_CACHE_TO_FINISH
        IDLE
    End Enum

#End Region

#Region " Delegates / Events "
    Public Delegate Sub RestartMainScreenProcessEventHandler()
    Delegate Sub SystemLockedOKEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
    Delegate Sub SystemUnLockedOKEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
    Delegate Sub ISControllerLockedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
    Delegate Sub AlarmsChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Alarms As List(Of AlarmData))
    Delegate Sub MenuUpdatedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Menu As cMenu)
    Delegate Sub OverviewStatusUpdatedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsOverviewStatus)
    ''' <summary>
    ''' Carries no room number, so the eRNBLResult and ErrMsg apply to the whole house.
    ''' </summary>
    Delegate Sub SendToAllStatusEventHandler(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, ByVal ErrMsg As String)
    ''' <summary>
    ''' Adds a TokenID and an eNotificationType to the house and room, so one notification can
    ''' target a single token.
    ''' </summary>
    Delegate Sub ShowNotificationEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal NotificationMessage As String, ByVal NotificationType As eNotificationType)
    Delegate Sub SwitchesChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Switches As List(Of clsSwitchInfo))
    ''' <summary>
    ''' TokenID and TableID match the arguments of clsTablesManager's TableEditModeEnded event, with
    ''' house and room added.
    ''' </summary>
    Delegate Sub TableEditModeEndedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal TableID As Integer)
    Delegate Sub TempReminderMessageEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsTempReminderStatus)
    Delegate Sub UnitsChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Units As clsUnits)
    Delegate Sub WarningMessageEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsWarningStatus)

#End Region

End Class
