''' <summary>
''' Checks the order of AppointmentCollection's events. Setting an index reports the old item as
''' removed and the new one as added. A failed Remove raises nothing, and so does a second Dispose.
''' Dispose raises Cleared before it empties the list, so the handler still sees "dcb".
''' </summary>
Public Class AppointmentCollectionTests

    <Fact>
    Public Sub ChangesRaiseAddedRemovedAndClearedInOrder()
        Dim events As New List(Of String)
        Dim collection As New AppointmentCollection(Of String)
        AddHandler collection.Added, Sub(sender, e) events.Add("Added " & e.Item)
        AddHandler collection.Removed, Sub(sender, e) events.Add("Removed " & e.Item)
        AddHandler collection.Cleared, Sub(sender, e) events.Add("Cleared " & String.Join("", collection.Cast(Of String)()))

        collection.Add("a")
        collection.Add("b")
        collection(0) = "c"
        Assert.False(collection.Remove("x"))
        collection.Insert(0, "d")
        collection.Dispose()
        collection.Dispose()

        Assert.Equal({"Added a", "Added b", "Removed a", "Added c", "Added d", "Cleared dcb"}, events)
        Assert.Equal(0, collection.Count)
    End Sub

End Class
