''' <summary>
''' SortedList that keeps its keys as an array, rebuilt only after Add or Remove.
''' </summary>
Public Class FixedupSortedList(Of TKey, TValue)
    Inherits SortedList(Of TKey, TValue)

    Private m_keys() As TKey
    Private m_dirty As Boolean

    Sub New()

        MyBase.New()
        Me.m_dirty = True

    End Sub

    ''' <summary>
    ''' Only this Add and Remove mark the array stale. Calls through a SortedList reference, Clear
    ''' or the indexer leave it as it was.
    ''' </summary>
    Public Overloads Sub Add(ByVal key As TKey, ByVal value As TValue)

        MyBase.Add(key, value)
        Me.m_dirty = True

    End Sub

    Public Overloads Function Remove(ByVal key As TKey) As Boolean

        Me.m_dirty = True
        Return MyBase.Remove(key)

    End Function

    Public Function KeyArray() As TKey()

        If Me.m_dirty Then
            ' VB sizes by upper bound, so an upper bound of Count - 1 gives one slot per key.
            ReDim Me.m_keys(Me.Count - 1)
            Dim key As TKey
            For Each key In Me.Keys
                ' Keys are enumerated in sorted order, so each key lands at its sorted
                ' position.
                Me.m_keys(Me.Keys.IndexOf(key)) = key
            Next
            Me.m_dirty = False
        End If
        ' The same array instance is returned until the next Add or Remove through this class.
        Return Me.m_keys

    End Function

End Class
