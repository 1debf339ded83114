' Tracks tables that clients open, keyed by token, along with per-table edit locks and a cache of
' tables by menu ID. InsertNewTable stores a table with a timestamp, and GetTable refreshes that
' timestamp on each read. A long-running task started by CreateCheckAliveTaskIfNeeded periodically
' drops entries idle longer than the configured keep-alive, releases any lock the expired token
' held, and raises TableEditModeEnded for it. The token and lock dictionaries are each guarded by
' their own SyncLock, while the menu cache is a ConcurrentDictionary.
Imports SolnoLio
Imports DalnoMex
Imports System.Threading

Public Class clsTablesManager

#Region "ClassParameters"
    Private m_dicTokenTable As New Dictionary(Of String, TableHolder)
    ''' <summary>
    ''' Maps a table ID to the token that locked it; the keys are strings, so integer TableIDs are
    ''' converted on each access, for example table 7 is stored under "7".
    ''' </summary>
    Private m_dicLockedTables As New Dictionary(Of String, String)
    Private m_tskCheckTablesAlive As Task
    Private m_tknCheckTablesAlive As CancellationTokenSource
    ''' <summary>
    ''' Cached tables by menu ID; as a ConcurrentDictionary it is read and written without SyncLock.
    ''' </summary>
    Private m_dicCachedTables As New Concurrent.ConcurrentDictionary(Of Integer, cTable)

#End Region

#Region "Events"

    Friend Event TableEditModeEnded(TokenID As String, TableID As Integer)

#End Region

    ''' <summary>
    ''' Pairs a token's table with its table ID and the time it was last stored or read, which the
    ''' alive check compares against.
    ''' </summary>
    Private Class TableHolder
        Public TableObject As SolnoLio.cTable
        Public TableID As Integer
        Public TimeStamp As DateTime

        Public Sub New(ByVal TableObj As cTable, ByVal TableID As Integer, ByVal TimeStamp As DateTime)
            Me.TableObject = TableObj
            Me.TableID = TableID
            Me.TimeStamp = TimeStamp
        End Sub
    End Class

#Region "Private Section"

    ''' <summary>
    ''' SyncLock Me makes the null check and the start a single step, so concurrent callers start at
    ''' most one checker task.
    ''' </summary>
    Private Sub CreateCheckAliveTaskIfNeeded()
        SyncLock Me
            If m_tskCheckTablesAlive Is Nothing Then
                m_tknCheckTablesAlive = New CancellationTokenSource
                m_tskCheckTablesAlive = Task.Factory.StartNew(Sub() CheckTablesAliveProcess(), m_tknCheckTablesAlive.Token, TaskCreationOptions.LongRunning)
            End If
        End SyncLock
    End Sub

    Private Sub CheckTablesAliveProcess()

        Try
            Do While True

                ' Sleeping before each check gives every entry at least one full interval, and a
                ' cancellation request is noticed only after the sleep ends.
                Threading.Thread.Sleep(config_set.comm_set.IntervalToCheckTablesAliveMilliseconds)

                m_tknCheckTablesAlive.Token.ThrowIfCancellationRequested()

                Dim curTime As DateTime = DateTime.Now

                Dim deleteEntriesByToken As List(Of String)
                SyncLock m_dicTokenTable
                    ' Gathers expired tokens under the lock and handles them afterwards; with a
                    ' 300-second keep-alive, an entry last touched 301 seconds ago is picked up,
                    ' but one touched exactly 300 seconds ago is not.
                    deleteEntriesByToken = (From tokenEntry In m_dicTokenTable
                                            Where (curTime - tokenEntry.Value.TimeStamp).TotalSeconds > config_set.comm_set.TimeToKeepTableAliveSeconds
                                            Select tokenEntry.Key).ToList()
                End SyncLock

                For Each TokenID As String In deleteEntriesByToken
                    Dim curTable As TableHolder = Nothing
                    SyncLock m_dicTokenTable
                        ' Skips tokens removed since the snapshot, for example by ClearAllTables.
                        If Not m_dicTokenTable.TryGetValue(TokenID, curTable) Then Continue For
                        m_dicTokenTable.Remove(TokenID)
                    End SyncLock

                    ' The event fires only for the token that holds the lock, and that lock is
                    ' released here.
                    Dim lockHolder As String = Nothing
                    Dim ownedLock As Boolean
                    SyncLock m_dicLockedTables
                        ' The lock is released only if this token holds it, so a lock on the same
                        ' table held by another token stays in place and no event fires.
                        ownedLock = m_dicLockedTables.TryGetValue(curTable.TableID, lockHolder) AndAlso lockHolder = TokenID
                        If ownedLock Then m_dicLockedTables.Remove(curTable.TableID)
                    End SyncLock
                    If ownedLock Then
                        ' Raised on the checker thread after both locks are released.
                        RaiseEvent TableEditModeEnded(TokenID, curTable.TableID)
                    End If
                Next
            Loop

        Catch ex As OperationCanceledException
            ' Only cancellation is caught here; any other exception ends the task.
            Utilities.WriteLoggerFile("clsTablesManager", "CheckTablesAliveProcess", 0, 0, "Check table alive process has been canceled.")
        End Try
    End Sub

#End Region

#Region "Public Section"

#Region "Tables Dictionary"
    Public Sub InsertNewTable(TokenID As String, TableID As Integer, TableObj As cTable)
        SyncLock m_dicTokenTable
            ' Replaces any table the token already held and restarts its idle time.
            m_dicTokenTable(TokenID) = New TableHolder(TableObj, TableID, DateTime.Now)
        End SyncLock
    End Sub
    Public Function GetTable(TokenID As String) As cTable
        SyncLock m_dicTokenTable
            If m_dicTokenTable.ContainsKey(TokenID) Then
                ' A read counts as activity, which pushes back this token's expiry.
                m_dicTokenTable(TokenID).TimeStamp = Date.Now
                Return m_dicTokenTable(TokenID).TableObject
            End If
        End SyncLock

        Return Nothing
    End Function

    Public Sub ClearAllTables()
        SyncLock m_dicTokenTable
            m_dicTokenTable.Clear()
        End SyncLock
    End Sub
#End Region

    ''' <summary>
    ''' The first token wins: this returns False while any token, including the caller's own, holds
    ''' the table.
    ''' </summary>
    Public Function LockTable(TokenID As String, TableID As Integer) As Boolean
        SyncLock m_dicLockedTables
            If m_dicLockedTables.ContainsKey(TableID) Then
                Return False
            End If

            m_dicLockedTables.Add(TableID, TokenID)
            Return True
        End SyncLock
    End Function

    Public Sub UnlockTable(TokenID As String, TableID As Integer)

        ' Any token releases the lock: a page that reconnects comes back under a new token.
        SyncLock m_dicLockedTables
            ' Unlocking a table that is not locked does nothing.
            If m_dicLockedTables.ContainsKey(TableID) Then
                m_dicLockedTables.Remove(TableID)
            End If
        End SyncLock

    End Sub


    ''' <summary>
    ''' Replaces any earlier table for the menu; the replaced one is not disposed here.
    ''' </summary>
    Public Sub SetCacheMenuTableObject(ByVal MenuID As Integer, ByVal CacheTable As cTable)
        ' set cached table
        m_dicCachedTables(MenuID) = CacheTable
    End Sub


    Public Function GetCacheMenuTableObjectIfAvailable(ByVal MenuID As Integer) As cTable
        ' check if table object exist in cache
        Dim objTable As cTable = Nothing
        If Not m_dicCachedTables.TryGetValue(MenuID, objTable) Then Return Nothing
        ' return table object
        Return objTable
    End Function

    Public Sub RemoveCachedMenu(ByVal MenuID As Integer)
        If m_dicCachedTables.ContainsKey(MenuID) Then
            ' remove cached item
            Dim objTables As cTable = Nothing
            ' TryRemove covers another thread removing the key after ContainsKey, so only the
            ' thread that removes the entry disposes it.
            If m_dicCachedTables.TryRemove(MenuID, objTables) Then
                Utilities.DisposeObject(objTables)
            End If
        End If
    End Sub

    Public Sub RemoveIrreleventCachedMenu(ByVal IrreleventMenus As IEnumerable(Of Integer))
        For Each MenuID As Integer In IrreleventMenus
            If m_dicCachedTables.ContainsKey(MenuID) Then
                ' remove cached item
                Dim objTables As cTable = Nothing
                If m_dicCachedTables.TryRemove(MenuID, objTables) Then
                    Utilities.DisposeObject(objTables)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clear all cache tables.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearCache()
        ' Unlike the Remove methods, this empties the cache without disposing the tables.
        m_dicCachedTables.Clear()
    End Sub

    Public ReadOnly Property CachedTables As Concurrent.ConcurrentDictionary(Of Integer, cTable)
        Get
            ' Returns the live dictionary rather than a copy, so changes made by callers affect
            ' the cache directly.
            Return m_dicCachedTables
        End Get
    End Property

#End Region

End Class
