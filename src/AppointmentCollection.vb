''' <summary>
''' Wraps a List and raises Added, Removed or Cleared after each change. Replacing an item raises
''' Removed then Added. Clear raises only Cleared, never Removed for each item.
''' </summary>
<Serializable()> Public Class AppointmentCollection(Of T)
    Implements System.Collections.Generic.IList(Of T), IEvented(Of T), IDisposable

#Region "Declarations"

    ''' <summary>
    ''' The inner storage list for storing our items in this collection..
    ''' </summary>
    Protected Inner As System.Collections.Generic.List(Of T)

    ''' <summary>
    ''' The event to raise when our collection changes.
    ''' </summary>
    Public Event Added As EventHandler(Of AppointmentCollection(Of T).EventArgs(Of T))
    Public Event Cleared As EventHandler
    Public Event Removed As EventHandler(Of AppointmentCollection(Of T).EventArgs(Of T))

    ''' <summary>
    ''' Carries the one item that was added or removed. TT is always T where this class raises it.
    ''' </summary>
    Public Class EventArgs(Of TT)
        Inherits System.EventArgs
        Sub New(ByVal Item As TT)
            m_value = Item
        End Sub

        Private m_value As TT
        Public ReadOnly Property Item As TT
            Get
                Return m_value
            End Get
        End Property
    End Class

#End Region

    ''' <summary>
    ''' Creates a new instance of our ItemCollection object.
    ''' </summary>
    Sub New()
        Inner = New System.Collections.Generic.List(Of T)
    End Sub

    ''' <summary>
    ''' Adds an item to our collection.
    ''' </summary>
    ''' <param name="item">The item you wish to add to our list</param>
    Public Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        ' Stored before the event so Added handlers already find the item in the list and in
        ' Count.
        Inner.Add(item) 'Add it to the item storage list..
        OnAdded(item) 'Raise the OnAdded event..
    End Sub

    ''' <summary>
    ''' Clears the current collection. 
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        'Don't bother clearing it if it's already clear..
        If Inner.Count = 0 Then Exit Sub
        ' Emptying happens inside OnClear, so an override that skips the base call leaves the
        ' items in place.
        OnClear() 'Raise the OnClear event..
    End Sub

    ''' <summary>
    ''' Returns whether the current collection contains a given item.
    ''' </summary>
    ''' <param name="item">The item you wish to check against our collection.</param>
    ''' <returns>Returns true or false depending on whether our collection contained the item you passed in.</returns>
    Public Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return Inner.Contains(item)
    End Function

    ''' <summary>
    ''' Copies the current collection to an array, starting at a particular index.
    ''' </summary>
    ''' <param name="array">The array that is the destination of the elements copied from the current collection. The Array must have zero-based indexing.</param>
    ''' <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        Inner.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Get the current count of items in our list
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of T).Count
        Get
            Return Inner.Count
        End Get
    End Property

    ''' <summary>
    ''' Is this collection read only?
    ''' </summary>
    Private ReadOnly Property System_Collections_Generic_ICollection_T_IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Removes the first occurrence of a specific object from the current collection.
    ''' </summary>
    ''' <param name="item">The object to remove from the current collection.</param>
    ''' <returns>True if the item was successfully removed from the current collection; otherwise, false. This method also returns false if item is not found in the current collection.</returns>
    Public Function Remove(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        ' Only the first equal item is removed, and Removed is raised only when one was found.
        If Inner.Remove(item) Then
            OnRemoved(item)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Enumerates the elements of the current collection.
    ''' </summary>
    ''' <returns>An enumerator that can be used to iterate through the current collection.</returns>
    Public Function GetEnumeratorOf() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        ' Both enumerators come from the inner list, so changing the collection while iterating,
        ' including from an event handler, invalidates them.
        Return Inner.GetEnumerator
    End Function

    ''' <summary>
    ''' Determines the index of a specific item in the current collection.
    ''' </summary>
    ''' <param name="item">The object to locate in the current collection.</param>
    ''' <returns> The index of item if it is found in the current collection; otherwise, -1.</returns>
    Public Function IndexOf(ByVal item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf
        Return Inner.IndexOf(item)
    End Function

    ''' <summary>
    ''' Inserts an item to the current collection at the specified index.
    ''' </summary>
    ''' <param name="index">The zero-based index at which item should be inserted.</param>
    ''' <param name="item">The object to insert into the current collection</param>
    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        ' An out-of-range index throws here, before any Added event.
        Inner.Insert(index, item)
        OnAdded(item)
    End Sub

    ''' <summary>
    ''' Gets or sets the element at the specified index.
    ''' </summary>
    ''' <returns>The element at the specified index.</returns>
    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item
        Get
            Return Inner.Item(index)
        End Get
        Set(ByVal value As T)
            ' Reading first makes a bad index throw before the list changes, and keeps the old
            ' item to report in Removed.
            Dim oldValue As T = Me.Item(index)
            Inner.Item(index) = value
            ' Removed always comes before Added, and both fire even when the new value equals the
            ' old one.
            OnRemoved(oldValue)
            OnAdded(value)
        End Set
    End Property

    ''' <summary>
    ''' Removes the element at the specified index.
    ''' </summary>
    ''' <param name="index">The zero-based index of the element to remove.</param>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        ' Taken before removal so Removed can report it. A bad index throws here with no event and
        ' no change.
        Dim item As T = Me.Item(index)
        Inner.RemoveAt(index)
        OnRemoved(item)
    End Sub

    ''' <summary>
    ''' Returns an enumerator that iterates through a collection.
    ''' </summary>
    ''' <returns>An IEnumerator object that can be used to iterate through the collection.</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Inner.GetEnumerator
    End Function

    ''' <summary>
    ''' Raises the Add event. 
    ''' </summary>
    ''' <param name="item">The object added to the list</param>
    Protected Overridable Sub OnAdded(ByVal item As T)
        RaiseEvent Added(Me, New EventArgs(Of T)(item))
    End Sub

    ''' <summary>
    ''' Raises the Removed event. 
    ''' </summary>
    ''' <param name="item">The object removed from the list</param>
    Protected Overridable Sub OnRemoved(ByVal item As T)
        RaiseEvent Removed(Me, New EventArgs(Of T)(item))
    End Sub

    ''' <summary>
    ''' Raises the Clear event. 
    ''' </summary>
    Protected Overridable Sub OnClear()
        Try
            ' Raised before the list is emptied so handlers can still read the items.
            RaiseEvent Cleared(Me, New System.EventArgs)
        Catch ex As Exception
            ' The handler's exception is shown and swallowed. Handlers after the failing one in
            ' the invocation list do not run.
            MsgBox(ex.Message)
        End Try
        ' Runs even when a Cleared handler threw.
        Inner.Clear() 'Clear the storage array.
    End Sub

    ''' <summary>
    ''' IDisposable related settings..
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Dispose our list object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' IDisposable stuff.
    ''' </summary>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Runs on the first call only, and an already empty list raises no Cleared.
            Clear()
        End If
        ' Later calls to Dispose do nothing.
        Me.disposedValue = True
    End Sub

End Class
