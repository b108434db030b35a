''' <summary>
''' Checks the library's list and model rules without a server. Added profiles and buses take the
''' first free name, with a numeric suffix counted from 2, so a second "DDW serwer" becomes "DDW
''' serwer2". A bus marks its engine Dirty while it is in a bus list of that engine's profile, and
''' stops doing so once removed. MoveItem(1, 4) turns ABCDE into ACDBE; moving into another list
''' renames an item on a name clash and points the item at its new Loc_List, and an index past the
''' end throws. Speed is capped at SpeedMax, so 20 becomes 14, and a negative Speed throws. Changes
''' between BeginChangesFromServer and EndChangesFromServer raise one ItemChanged and leave
''' LastUserChangeTime unchanged.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub ProfileNamesGetTheFirstFreeNumericSuffix()
        Dim eng As New Engine()
        eng.Profiles.Add(New CfgProfile())
        eng.Profiles.Add(New CfgProfile())
        Dim p As New CfgProfile()
        p.Name = "DDW serwer"
        eng.Profiles.Add(p)
        Assert.Equal({"VelvatorKolejka", "DDW serwer", "Profile", "Profile2", "DDW serwer2"}, eng.Profiles.Select(Function(x) x.Name))
    End Sub

    <Fact>
    Public Sub BusNamesAreUniqueAndChangesMarkTheEngineDirtyUntilRemoved()
        Dim eng As New Engine()
        Dim buses As New CfgBus_List(eng.Profiles(0))
        Dim b2 As New CfgBus()
        b2.Name = "Bus2"
        buses.Add(New CfgBus())
        buses.Add(b2)
        eng.Dirty = False
        buses.Add(New CfgBus())
        Assert.Equal({"Bus", "Bus2", "Bus3"}, buses.Select(Function(b) b.Name))
        Assert.True(eng.Dirty)

        eng.Dirty = False
        b2.Number = 4
        Assert.True(eng.Dirty)

        buses.Remove(b2)
        eng.Dirty = False
        b2.Number = 5
        Assert.False(eng.Dirty)
    End Sub

    <Fact>
    Public Sub MoveItemMovesWithinAListAndIntoAnother()
        Dim a As New Loc_List()
        For Each n As String In {"A", "B", "C", "D", "E"}
            Dim l As New Loc()
            l.Name = n
            a.Add(l)
        Next
        a.MoveItem(1, 4)
        Assert.Equal("ACDBE", String.Concat(a.Select(Function(l) l.Name)))

        Dim b As New Loc_List()
        Dim x As New Loc()
        x.Name = "A"
        b.Add(x)
        Dim moved As Loc = a.MoveItem(0, 1, b)
        Assert.Equal("CDBE", String.Concat(a.Select(Function(l) l.Name)))
        Assert.Equal({"A", "A2"}, b.Select(Function(l) l.Name))
        Assert.Same(b, moved.Loc_List)
        Assert.Throws(Of ArgumentException)(Function() a.MoveItem(0, 5))
    End Sub

    <Fact>
    Public Sub LocSpeedRulesAndServerChangesRaiseOneItemChanged()
        Dim list As New Loc_List()
        Dim l As New Loc()
        list.Add(l)
        l.Speed = 20
        l.SpeedMax = 14
        Assert.Equal(14, l.Speed)
        Assert.Throws(Of ArgumentException)(Sub() l.Speed = -1)

        Dim changes As Integer
        AddHandler list.ListChanged, Sub(s, e) If e.ListChangedType = ComponentModel.ListChangedType.ItemChanged Then changes += 1
        Dim userChange As DateTime = l.LastUserChangeTime
        l.BeginChangesFromServer()
        l.Speed = 3
        l.DirectionForward = False
        l(2) = True
        l.EndChangesFromServer()
        Assert.Equal(1, changes)
        Assert.Equal(userChange, l.LastUserChangeTime)
    End Sub

End Class
