''' <summary>
''' What the tests share: a message pump with a bounded wait, and the shared engine pointed at the
''' stand-in SRCP server from stubs/ on a free loopback port.
''' </summary>
Public Module Support

    ''' <summary>
    ''' Pumps the form thread's messages until the condition holds. False after the timeout.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 10000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If sw.ElapsedMilliseconds > milliseconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Starts a stand-in server for bus 1 with the picture extension and the locs 3 and 5.
    ''' </summary>
    Public Function StartServer(Optional ByVal velvator As Boolean = True) As Stubs.SrcpServer
        Dim srv As New Stubs.SrcpServer(1, velvator, 3, 5)
        ServerPort = srv.Start(0)
        Return srv
    End Function
    Public ServerPort As Integer

    ''' <summary>
    ''' The shared engine, disconnected, on a new profile for 127.0.0.1 and the last server's port.
    ''' Its next Connect empties the locs of an earlier test.
    ''' </summary>
    Public Function FreshEngine() As Engine
        Dim eng As Engine = Engine.ActiveEngine
        eng.Disconnect()
        ' Posts of the info thread that ended are still queued: they belong to the test before, and
        ' must not add its locs after the next Connect has emptied the list.
        Application.DoEvents()
        Dim p As New CfgProfile()
        p.ServerAddress = "127.0.0.1"
        p.ServerPort = ServerPort
        p.BusNumber_GL = 1
        eng.CurrentProfile = p
        Return eng
    End Function

    ''' <summary>
    ''' Connects the shared engine, with a shown form to take the info thread's posts, and waits
    ''' for the server's two locs.
    ''' </summary>
    Public Function Connected(ByVal host As Form) As Engine
        Dim eng As Engine = FreshEngine()
        host.Show()
        Engine.ActiveForm = host
        eng.Connect()
        Assert.True(WaitFor(Function() eng.Locs.Count = 2))
        Return eng
    End Function

    Public Function FindLoc(ByVal address As Integer) As Loc
        Return Engine.ActiveEngine.Locs.First(Function(l) l.Address = address)
    End Function

    ''' <summary>
    ''' A line from another client of the server, as a user at nc would send it.
    ''' </summary>
    Public Sub ServerSide(ByVal srv As Stubs.SrcpServer, ByVal line As String)
        Assert.Equal("200 OK", srv.Command(line.Split(" "c)))
    End Sub

End Module
