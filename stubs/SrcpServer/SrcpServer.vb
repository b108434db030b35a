' Stand-in for an SRCP 0.8 server (srcpd or the like), which drives a real model-railway layout.
' It keeps the track power and the locs (GL) of one bus in memory, answers the commands the
' program sends, and reports every change to its INFO sessions. With VELVATOR it also draws loc
' pictures. Start: SrcpServer.exe PORT BUS [VELVATOR] [ADDRESS ...]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class SrcpServer
    Public ReadOnly Bus As Integer
    Public ReadOnly Velvator As Boolean
    Public PowerOn As Boolean
    ' Loc address -> "<drivemode> <V> <V_max> <f0> ... <fn>", as its GL line carries it.
    Public ReadOnly Locs As New SortedDictionary(Of Integer, String)
    Private ReadOnly InfoSessions As New List(Of StreamWriter)
    Private ReadOnly Clients As New List(Of TcpClient)
    Private Listener As TcpListener
    Private SessionCount As Integer

    Public Sub New(ByVal Bus As Integer, ByVal Velvator As Boolean, ByVal ParamArray Addresses() As Integer)
        Me.Bus = Bus
        Me.Velvator = Velvator
        For Each a As Integer In Addresses
            Locs(a) = "1 0 28 0 0 0 0 0"
        Next
    End Sub

    Shared Sub Main(ByVal args() As String)
        Dim first As Integer = 2
        Dim velv As Boolean = args.Length > 2 AndAlso args(2).ToUpper() = "VELVATOR"
        If velv Then first = 3
        Dim addresses As New List(Of Integer)
        For i As Integer = first To args.Length - 1
            addresses.Add(CInt(args(i)))
        Next
        Dim server As New SrcpServer(CInt(args(1)), velv, addresses.ToArray())
        Console.WriteLine("SRCP stand-in on 127.0.0.1:" & server.Start(CInt(args(0))) & ", bus " & args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Listens on 127.0.0.1; port 0 takes a free one. Returns the port.
    Public Function Start(ByVal Port As Integer) As Integer
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop)
        t.IsBackground = True
        t.Start()
        Return CType(Listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Public Sub [Stop]()
        Listener.Stop()
        SyncLock Locs
            For Each c As TcpClient In Clients
                c.Close()
            Next
            Clients.Clear()
        End SyncLock
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim c As TcpClient = Listener.AcceptTcpClient()
                SyncLock Locs
                    Clients.Add(c)
                End SyncLock
                Dim t As New Thread(AddressOf Serve)
                t.IsBackground = True
                t.Start(c)
            Loop
        Catch ex As SocketException
            ' Stop closed the listener.
        End Try
    End Sub

    Private Shared Function Reply(ByVal text As String) As String
        Dim t As Double = (DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds
        Return t.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " " & text
    End Function

    Private Sub Serve(ByVal o As Object)
        Dim c As TcpClient = CType(o, TcpClient)
        Dim w As StreamWriter = Nothing
        Try
            Dim r As New StreamReader(c.GetStream())
            w = New StreamWriter(c.GetStream())
            w.AutoFlush = True
            w.WriteLine("srcpd stand-in; SRCP 0.8.3" & If(Velvator, "; VELVATOR", ""))
            Dim mode As String = ""
            Dim line As String = r.ReadLine()
            Do While line IsNot Nothing
                Dim words() As String = line.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim cmd As String = String.Join(" ", words).ToUpper()
                If cmd = "SET PROTOCOL SRCP 0.8" Then
                    w.WriteLine(Reply("201 OK PROTOCOL SRCP"))
                ElseIf cmd = "SET CONNECTIONMODE SRCP COMMAND" OrElse cmd = "SET CONNECTIONMODE SRCP INFO" Then
                    mode = words(3).ToUpper()
                    w.WriteLine(Reply("202 OK CONNECTIONMODE"))
                ElseIf cmd = "GO" AndAlso mode <> "" Then
                    w.WriteLine(Reply("200 OK GO " & Interlocked.Increment(SessionCount)))
                    If mode = "INFO" Then
                        SyncLock Locs
                            w.WriteLine(Reply("100 INFO " & Bus & " POWER " & If(PowerOn, "ON", "OFF")))
                            For Each addr As Integer In Locs.Keys
                                w.WriteLine(Reply(GLInfo(addr)))
                            Next
                            InfoSessions.Add(w)
                        End SyncLock
                    Else
                        Commands(r, w)
                    End If
                    Exit Do
                Else
                    w.WriteLine(Reply("410 ERROR unknown command"))
                End If
                line = r.ReadLine()
            Loop
            ' An INFO session only listens; reading ends when the client closes.
            Do While r.ReadLine() IsNot Nothing
            Loop
        Catch ex As Exception
            ' A dropped client ends only its own session.
        Finally
            SyncLock Locs
                InfoSessions.Remove(w)
                Clients.Remove(c)
            End SyncLock
            c.Close()
        End Try
    End Sub

    ' A COMMAND session after GO.
    Private Sub Commands(ByVal r As StreamReader, ByVal w As StreamWriter)
        Dim line As String = r.ReadLine()
        Do While line IsNot Nothing
            Dim answer As String
            Try
                answer = Command(line.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                answer = "412 ERROR wrong value"
            End Try
            w.WriteLine(Reply(answer))
            line = r.ReadLine()
        Loop
    End Sub

    ' The reply to one line of a COMMAND session; tests call it as another client would.
    Public Function Command(ByVal s() As String) As String
        ' Only the GL and POWER devices of one bus are served here. A real SRCP server also
        ' answers other device groups, such as GA and FB, and GET POWER. Here those lines, like
        ' any other line that matches no branch below, get 410 once the bus number matches.
        If s.Length < 3 Then Return "410 ERROR unknown command"
        Dim verb As String = s(0).ToUpper()
        Dim what As String = s(2).ToUpper()
        If CInt(s(1)) <> Bus Then Return "412 ERROR wrong value"
        SyncLock Locs
            ' This description is fixed and always names only GL and POWER. A real server lists
            ' the device groups that its bus is actually set up with.
            If verb = "GET" AndAlso what = "DESCRIPTION" AndAlso s.Length = 3 Then
                Return "100 INFO " & Bus & " DESCRIPTION GL POWER"
            ElseIf verb = "SET" AndAlso what = "POWER" AndAlso s.Length = 4 AndAlso (s(3).ToUpper() = "ON" OrElse s(3).ToUpper() = "OFF") Then
                PowerOn = (s(3).ToUpper() = "ON")
                Broadcast("100 INFO " & Bus & " POWER " & s(3).ToUpper())
                Return "200 OK"
            ElseIf verb = "SET" AndAlso what = "GL" AndAlso s.Length >= 7 Then
                Dim addr As Integer = CInt(s(3))
                If Not Locs.ContainsKey(addr) Then Return "412 ERROR wrong value"
                For i As Integer = 4 To s.Length - 1
                    s(i) = CInt(s(i)).ToString()
                Next
                Locs(addr) = String.Join(" ", s, 4, s.Length - 4)
                Broadcast(GLInfo(addr))
                Return "200 OK"
            ElseIf verb = "INIT" AndAlso what = "GL" AndAlso s.Length = 8 Then
                Dim addr As Integer = CInt(s(3))
                ' The protocol and protocol-version arguments s(4) and s(5) are ignored here,
                ' where a real server checks the protocol. The loc is reset to drive mode 1 and
                ' speed 0 with every function off, even if it was already initialised. s(6)
                ' becomes the V_max field, and s(7) gives the count of function values.
                Locs(addr) = "1 0 " & CInt(s(6)) & String.Concat(Enumerable.Repeat(" 0", CInt(s(7))))
                Broadcast(GLInfo(addr))
                Return "200 OK"
            ElseIf Velvator AndAlso verb = "GET" AndAlso what = "GL" AndAlso s.Length = 7 AndAlso s(4).ToUpper() = "PICTURE" Then
                Dim addr As Integer = CInt(s(3))
                Return "150 INFO " & Bus & " GL " & addr & " PICTURE " & CInt(s(5)) & " " & CInt(s(6)) & " " & Picture(addr, CInt(s(5)), CInt(s(6)))
            End If
        End SyncLock
        Return "410 ERROR unknown command"
    End Function

    ' A w x h picture in a plain colour made from the address, as a 32-bit PNG: its byte count,
    ' then the bytes as upper-case hex pairs in words of at most 32 digits.
    Private Shared Function Picture(ByVal addr As Integer, ByVal w As Integer, ByVal h As Integer) As String
        Dim bytes() As Byte
        Using bmp As New Drawing.Bitmap(w, h, Drawing.Imaging.PixelFormat.Format32bppArgb)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                g.Clear(Drawing.Color.FromArgb(255, (addr * 70) Mod 256, (addr * 150) Mod 256, (addr * 230) Mod 256))
            End Using
            Using m As New MemoryStream()
                bmp.Save(m, Drawing.Imaging.ImageFormat.Png)
                bytes = m.ToArray()
            End Using
        End Using
        Dim hex As String = BitConverter.ToString(bytes).Replace("-", "")
        Dim sb As New Text.StringBuilder(bytes.Length.ToString())
        For i As Integer = 0 To hex.Length - 1 Step 32
            sb.Append(" ").Append(hex.Substring(i, Math.Min(32, hex.Length - i)))
        Next
        Return sb.ToString()
    End Function

    ' The INFO line that reports a loc's state.
    Private Function GLInfo(ByVal addr As Integer) As String
        Return "100 INFO " & Bus & " GL " & addr & " " & Locs(addr)
    End Function

    Private Sub Broadcast(ByVal text As String)
        For Each w As StreamWriter In InfoSessions.ToArray()
            Try
                w.WriteLine(Reply(text))
            Catch ex As Exception
                InfoSessions.Remove(w)
            End Try
        Next
    End Sub
End Class
