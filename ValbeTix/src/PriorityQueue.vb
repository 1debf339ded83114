Namespace Global.CSharpLibraries

    ''' <summary>
    ''' Items queued by priority (the lowest value first: Realtime before Low), first in first out
    ''' within one priority. Pop and Peek return Nothing on an empty queue.
    ''' </summary>
    Public Class PriorityQueue(Of T As Class)
        Implements IDisposable

        Private ReadOnly m_objLock As New Object
        Private ReadOnly m_dicQueues As New SortedDictionary(Of Integer, LinkedList(Of T))

        Public ReadOnly Property Count As Integer
            Get
                SyncLock m_objLock
                    Return m_dicQueues.Values.Sum(Function(q) q.Count)
                End SyncLock
            End Get
        End Property

        Public Sub Push(ByVal Priority As Integer, ByVal Item As T)
            SyncLock m_objLock
                Dim objList As LinkedList(Of T) = Nothing
                If Not m_dicQueues.TryGetValue(Priority, objList) Then
                    objList = New LinkedList(Of T)
                    m_dicQueues.Add(Priority, objList)
                End If
                objList.AddLast(Item)
            End SyncLock
        End Sub

        Public Function Pop() As T
            SyncLock m_objLock
                For Each objList In m_dicQueues.Values
                    If objList.Count > 0 Then
                        Dim objItem = objList.First.Value
                        objList.RemoveFirst()
                        Return objItem
                    End If
                Next
                Return Nothing
            End SyncLock
        End Function

        Public Function Peek() As T
            SyncLock m_objLock
                Dim objList = m_dicQueues.Values.FirstOrDefault(Function(q) q.Count > 0)
                Return If(objList Is Nothing, Nothing, objList.First.Value)
            End SyncLock
        End Function

        Public Sub PopAll()
            SyncLock m_objLock
                m_dicQueues.Clear()
            End SyncLock
        End Sub

        Public Function GetItemCount(ByVal Item As T, ByVal Comparer As IEqualityComparer(Of T)) As Integer
            SyncLock m_objLock
                Return m_dicQueues.Values.Sum(Function(q) Enumerable.Count(q, Function(x) Comparer.Equals(x, Item)))
            End SyncLock
        End Function

        ''' <summary>Removes every queued item equal to Item; False when none was found.</summary>
        Public Function Remove(ByVal Item As T, ByVal Comparer As IEqualityComparer(Of T)) As Boolean
            SyncLock m_objLock
                Dim boolFound As Boolean = False
                For Each objList In m_dicQueues.Values
                    For Each objItem In objList.Where(Function(x) Comparer.Equals(x, Item)).ToList()
                        objList.Remove(objItem)
                        boolFound = True
                    Next
                Next
                Return boolFound
            End SyncLock
        End Function

        ''' <summary>Takes out and returns the items of one priority that equal Item.</summary>
        Public Function PopAllEquals(ByVal Item As T, ByVal Priority As Integer, ByVal Comparer As IEqualityComparer(Of T)) As IEnumerable(Of T)
            SyncLock m_objLock
                Dim objList As LinkedList(Of T) = Nothing
                If Not m_dicQueues.TryGetValue(Priority, objList) Then Return New List(Of T)
                Dim listFound = objList.Where(Function(x) Comparer.Equals(x, Item)).ToList()
                For Each objItem In listFound
                    objList.Remove(objItem)
                Next
                Return listFound
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            PopAll()
        End Sub
    End Class
End Namespace
