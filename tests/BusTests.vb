''' <summary>
''' The engine's SRCP bus against the stand-in server, with a shown form taking the info thread's
''' posts as a loc window would.
''' </summary>
Public Class BusTests
    Implements IDisposable

    Private ReadOnly srv As Stubs.SrcpServer = StartServer()
    Private ReadOnly host As New Form()

    ''' <summary>
    ''' The engine disconnects while the server is still listening. ActiveForm is cleared before the
    ''' host form is closed, so the engine no longer points at a form that is about to be disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Engine.ActiveEngine.Disconnect()
        Engine.ActiveForm = Nothing
        host.Close()
        srv.Stop()
    End Sub

    <Fact>
    Public Sub TheServersLocsAppearWithTheirStateAndLaterOnesFollow()
        ' The GL line after the address is drivemode 0, V 12, V_max 14, then f0 to f4 as 1 0 1 0
        ' 0. That gives Speed 12, SpeedMax 14, backward, not stopped, and only f0 and f2 on. f5
        ' does not appear in the line, so l(5) is False and its FunctionType is Off.
        ServerSide(srv, "SET 1 GL 5 0 12 14 1 0 1 0 0")
        ServerSide(srv, "SET 1 GL 3 2 4 28 0 0 0 0 0")
        Connected(host)
        Dim l As Loc = FindLoc(5)
        Assert.Equal("Loc 5", l.Name)
        Assert.Equal("12 14 False False", String.Join(" ", l.Speed, l.SpeedMax, l.DirectionForward, l.LocStop))
        Assert.Equal({True, False, True, False, False, False}, Enumerable.Range(0, 6).Select(Function(i) l(i)))
        Assert.Equal(Loc.FunctionTypes.OnOff, l.FunctionType(4))
        Assert.Equal(Loc.FunctionTypes.Off, l.FunctionType(5))
        ' Loc 3 was set with drivemode 2, which the engine reads as LocStop.
        Assert.True(FindLoc(3).LocStop)

        ServerSide(srv, "INIT 1 GL 7 N 1 14 2")
        Assert.True(WaitFor(Function() Engine.ActiveEngine.Locs.Count = 3))
        Assert.Equal(14, FindLoc(7).SpeedMax)
    End Sub

    <Fact>
    Public Sub AUserChangeReachesTheServerAndHoldsOffServerLinesForAWhile()
        Dim eng As Engine = Connected(host)
        ' For one second after a user change, GL lines from the server for that loc are to be
        ' dropped.
        eng.CurrentProfile.IgnoreLocGLInfoFromServer_InSeconds = 1
        Dim l As Loc = FindLoc(3)
        l.Speed = 7
        l(1) = True
        l.SendToServer()
        ' The assertion runs right after SendToServer, so the SET must be answered before
        ' SendToServer returns. The result is drivemode 1, V 7, V_max 28, f0 off and f1 on.
        Assert.Equal("1 7 28 0 1 0 0 0", srv.Locs(3))

        ServerSide(srv, "SET 1 GL 3 1 9 28 0 0 0 0 0")
        ' Pumping for 500 ms must leave Speed at 7 because the line at V 9 falls inside the ignore
        ' window. The 600 ms sleep that follows moves the next line past the one-second mark.
        Assert.False(WaitFor(Function() l.Speed <> 7, 500))
        Threading.Thread.Sleep(600)
        ServerSide(srv, "SET 1 GL 3 0 11 28 0 0 0 0 0")
        Assert.True(WaitFor(Function() l.Speed = 11))
        ' That later line is applied in full: drivemode 0 turns the loc backward, and f1 goes back
        ' to off.
        Assert.False(l.DirectionForward)
        Assert.False(l(1))
    End Sub

    <Fact>
    Public Sub PowerReachesTheServerAndTheEventFollowsWithPowerOnSet()
        Dim eng As Engine = Connected(host)
        Dim seen As New List(Of Boolean)
        ' The handler records eng.PowerOn at the moment the event fires, which shows whether the
        ' property already holds the new value when the event is raised.
        Dim h As Engine.OnPowerOnChangedEventEventHandler = Sub(c, a) seen.Add(eng.PowerOn)
        AddHandler eng.OnPowerOnChangedEvent, h
        Try
            eng.PowerOn = True
            ' srv.PowerOn is checked at once because the SET is answered synchronously. The event
            ' reaches the form thread later, hence the WaitFor.
            Assert.True(srv.PowerOn)
            Assert.True(WaitFor(Function() seen.Count = 1))
            eng.PowerOn = False
            Assert.False(srv.PowerOn)
            Assert.True(WaitFor(Function() seen.Count = 2))
            Assert.Equal({True, False}, seen)
            eng.Disconnect()
            eng.PowerOn = True
            ' Once disconnected, setting PowerOn must not reach the server.
            Assert.False(srv.PowerOn)
        Finally
            RemoveHandler eng.OnPowerOnChangedEvent, h
        End Try
    End Sub

    <Fact>
    Public Sub PicturesComeOnlyFromAServerThatAnnouncesTheExtension()
        Dim eng As Engine = Connected(host)
        Dim l As Loc = FindLoc(3)
        Dim userChange As DateTime = l.LastUserChangeTime
        Dim changes As Integer
        Dim h As ComponentModel.ListChangedEventHandler = Sub(s, e) changes += 1
        AddHandler eng.Locs.ListChanged, h
        l.ImageLoad(40, 20)
        Assert.Equal(Loc.ImageStatuses.Present, l.ImageStatus)
        Assert.Equal(New Size(40, 20), l.Image.Size)
        Assert.Equal(1, changes)
        ' Loading a picture counts neither as a user change nor as more than one list change.
        ' Clearing the image adds exactly one more change.
        Assert.Equal(userChange, l.LastUserChangeTime)
        l.Image = Nothing
        Assert.Equal(Loc.ImageStatuses.Absent, l.ImageStatus)
        Assert.Equal(2, changes)
        RemoveHandler eng.Locs.ListChanged, h

        Dim plain As Stubs.SrcpServer = StartServer(False)
        Try
            Connected(host)
            l = FindLoc(3)
            l.ImageLoad(40, 20)
            Assert.Equal(Loc.ImageStatuses.Unknown, l.ImageStatus)
        Finally
            plain.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectEndsTheInfoThreadQuietlyAndASecondConnectWorks()
        Dim eng As Engine = Connected(host)
        eng.Disconnect()
        Assert.Equal(Engine.ConnectStatuses.Disconnected, eng.ConnectStatus)
        ' The result is ignored: this only pumps messages for 300 ms so that posts from the ended
        ' info thread are handled before reconnecting.
        WaitFor(Function() False, 300)

        eng.Connect()
        Assert.Equal(Engine.ConnectStatuses.Connected, eng.ConnectStatus)
        Assert.True(WaitFor(Function() eng.Locs.Count = 2))
        ServerSide(srv, "SET 1 GL 5 1 4 28 0 0 0 0 0")
        Assert.True(WaitFor(Function() FindLoc(5).Speed = 4))
    End Sub

    <Fact>
    Public Sub ConnectingToAnotherServerListsOnlyItsLocs()
        Dim eng As Engine = Connected(host)
        eng.Disconnect()
        Dim other As New Stubs.SrcpServer(1, False, 1, 2)
        Try
            eng.CurrentProfile.ServerPort = other.Start(0)
            eng.Connect()
            ' Only addresses 1 and 2 may be listed, so the locs of the first server must be gone
            ' after Connect.
            Assert.True(WaitFor(Function() String.Join(" ", eng.Locs.Select(Function(l) l.Address)) = "1 2"))
        Finally
            other.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AServerThatResetsTheInfoChannelLeavesTheProgramRunning()
        ' Answers each line of the command and then the info handshake, and resets the info channel
        ' while the info thread reads.
        Dim fake As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        fake.Start()
        Dim t As New Threading.Thread(
            Sub()
                ' The first accepted connection answers 4 lines and the second answers 3, each
                ' line with "0 200 OK", whatever the engine sends on it.
                For Each lines As Integer In {4, 3}
                    Dim c As Net.Sockets.TcpClient = fake.AcceptTcpClient()
                    Dim r As New IO.StreamReader(c.GetStream())
                    Dim w As New IO.StreamWriter(c.GetStream()) With {.AutoFlush = True}
                    w.WriteLine("fake")
                    For i As Integer = 1 To lines
                        r.ReadLine()
                        w.WriteLine("0 200 OK")
                    Next
                    Threading.Thread.Sleep(200)
                    ' A linger time of 0 makes Close send a TCP reset instead of an orderly
                    ' shutdown, which hits the info thread while it is reading.
                    If lines = 3 Then c.Client.LingerState = New Net.Sockets.LingerOption(True, 0) : c.Client.Close()
                Next
            End Sub)
        t.Start()
        Dim eng As Engine = FreshEngine()
        eng.CurrentProfile.ServerPort = CType(fake.LocalEndpoint, Net.IPEndPoint).Port
        eng.Connect()
        t.Join()
        WaitFor(Function() False, 300)
        ' After the reset has been handled and messages pumped, the engine must still report
        ' Connected without having thrown on the form thread.
        Assert.Equal(Engine.ConnectStatuses.Connected, eng.ConnectStatus)
        fake.Stop()
    End Sub

    <Fact>
    Public Sub APortWithNoServerCantBeConnected()
        srv.Stop()
        Dim eng As Engine = FreshEngine()
        Dim ex As ApplicationException = Assert.Throws(Of ApplicationException)(Sub() eng.Connect())
        Assert.Equal("Can't connect to: 127.0.0.1:" & ServerPort, ex.Message)
        Assert.Equal(Engine.ConnectStatuses.Disconnected, eng.ConnectStatus)
    End Sub

End Class
