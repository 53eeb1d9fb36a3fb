''' <summary>
''' The dictionary's indexer returns the type default instead of throwing when a key is missing, so
''' a missing reference-type key reads as Nothing and a missing Integer key reads as 0. Its setter
''' adds or overwrites. LimitedSizeStack keeps the newest item first. Push removes the oldest item
''' once Count exceeds the limit, so with a limit of 3, pushing A, B, C, D leaves D, C, B.
''' OverrideLast replaces the newest item, or adds one if the stack is empty. Pop returns the
''' default when the stack is empty. A lowered limit trims only one item per later Push or
''' OverrideLast.
''' </summary>
Public Class clsMacroDictionary(Of TKey, TValue)
    Inherits Dictionary(Of TKey, TValue)

    Default Public Shadows Property Item(ByVal key As TKey) As TValue
        Get
            ' Return the value associated with the key if it exists, otherwise return nothing
            Dim value As TValue
            If Not MyBase.TryGetValue(key, value) Then
                Return Nothing
            End If
            Return value
        End Get
        Set(ByVal value As TValue)
            ' Call the base class implementation to set the value
            MyBase.Item(key) = value
        End Set
    End Property

End Class

Public Class LimitedSizeStack(Of T)
    Inherits LinkedList(Of T)

    Public _maxSize As Integer
    Private ReadOnly _LockObject As New Object

    Public Sub New(ByVal maxSize As Integer)
        MyBase.New()
        Me._maxSize = maxSize

    End Sub

    Public Sub Resetmaxsize(ByVal maxSize As Integer)
        Me._maxSize = maxSize
    End Sub

    Public Sub Push(ByVal item As T)
        SyncLock _LockObject
            MyBase.AddFirst(item)
            If MyBase.Count > Me._maxSize Then
                MyBase.RemoveLast()
            End If
        End SyncLock
    End Sub

    Public Sub OverrideLast(ByVal item As T)
        SyncLock _LockObject
            If MyBase.Count > 0 Then
                MyBase.RemoveFirst()
            End If
            MyBase.AddFirst(item)
            If MyBase.Count > Me._maxSize Then
                MyBase.RemoveLast()
            End If
        End SyncLock
    End Sub

    Public Function Pop() As T
        SyncLock _LockObject
            If MyBase.Count > 0 Then
                Dim item As T = MyBase.First.Value
                MyBase.RemoveFirst()
                Return item
            End If
        End SyncLock
        Return Nothing
    End Function

    Public Function ReturnCopyedList() As List(Of T)
        ReturnCopyedList = New List(Of T)
        Try
            SyncLock _LockObject
                For Each item As T In Me
                    ReturnCopyedList.Add(item)
                Next
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try

    End Function

End Class
