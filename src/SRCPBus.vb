' Talks to an SRCP server over two TCP connections: a command channel for requests that wait for
' their answers, and an info channel that a background thread reads without end. Each info packet
' goes into InfoQueue under its SyncRoot, and a BeginInvoke on a form then drains the queue on the
' form thread, updating Engine's locs and power state there. Connect must run before any Send or
' Load method, since MainChannel stays Nothing until then. The DESCRIPTION answer decoded during
' Connect sets the Support_ flags, and SendPowerOn checks Support_POWER.
Imports PeltaDex.SRCPBus.TcpChannel
Imports System.Text

Partial Class SRCPBus
    ''' <summary>
    ''' Supplies the server address and port, the bus number used in every command, and the window
    ''' for ignoring server echoes of loc changes.
    ''' </summary>
    Public ReadOnly Profile As CfgProfile
    Public ReadOnly Engine As Engine

    ''' <summary>
    ''' Set by Descr_Decode from the groups the server lists for the bus; of these, the shown code
    ''' reads only Support_POWER.
    ''' </summary>
    Public Support_GL As Boolean
    Public Support_GA As Boolean
    Public Support_BL As Boolean
    Public Support_POWER As Boolean
    Public Support_FB As Boolean
    Public Support_SM As Boolean

    ''' <summary>
    ''' Gates LoadLocPicture: without the extension, no PICTURE request is sent.
    ''' </summary>
    Public IsVelvatorExtOn As Boolean

    Private MainChannel As TcpChannel
    Private InfoChannel As InfoClass
    Private InfoThread As System.Threading.Thread
    'do komunikacji z wątkiem InfoThread
    Private ReadOnly InfoQueue As New Queue(50, 5)
    ' Taken on the form thread, since My.Forms holds a separate StartForm for each thread.
    Private ReadOnly StartForm As Form = My.Forms.StartForm

    ''' <summary>
    ''' Only stores its arguments; no connection is opened until Connect.
    ''' </summary>
    Public Sub New(ByVal Engine As Engine, ByVal cfgProfile As CfgProfile)
        Me.Engine = Engine
        Me.Profile = cfgProfile
    End Sub

    'Metoda łączy kanał poleceń i kanał informacyjny SRCP
    Public Sub Connect()
        ' The TcpChannel constructor opens the socket and wraps any failure in an
        ' ApplicationException naming the address and port.
        MainChannel = New TcpChannel(Me, False)
        ' The greeting line names the server's extensions; VELVATOR announces the loc pictures.
        IsVelvatorExtOn = InStr(MainChannel.ReadLine(), "VELVATOR", CompareMethod.Text) > 0
        ' Any answer numbered 400 or higher makes SendAndRead throw, so Connect stops at the first
        ' step the server refuses.
        MainChannel.SendAndRead("SET PROTOCOL SRCP 0.8")
        MainChannel.SendAndRead("SET CONNECTIONMODE SRCP COMMAND")
        MainChannel.SendAndRead("GO")
        Dim ans As AnswerPacket = Nothing
        ' The answer to the DESCRIPTION request is decoded at once, so the Support_ flags are set
        ' before the info channel starts.
        MainChannel.SendAndRead("GET " & Profile.BusNumber_GL & " DESCRIPTION", ans)
        Descr_Decode(ans)

        ' The last server's locs don't belong to this one: the info channel's dump fills the list
        ' again. Loc_List refuses Clear, so they are removed one by one.
        Do While Engine.Locs.Count > 0
            Engine.Locs.RemoveAt(0)
        Loop
        ' The info channel is connected before its thread starts, because ThreadProc reads from
        ' the channel right away.
        InfoChannel = New InfoClass(Me)
        InfoChannel.Connect()
        InfoThread = New System.Threading.Thread(AddressOf InfoChannel.ThreadProc)
        ' As a background thread, it does not keep the process alive after the forms close.
        InfoThread.IsBackground = True
        InfoThread.Start()
    End Sub

    'Metoda rozłącza kanał SRCP
    Public Sub Disconnect()
        ' Each member is checked for Nothing, so calling Disconnect twice, or before Connect, does
        ' nothing.
        If Not MainChannel Is Nothing Then
            MainChannel.Disconect()
            MainChannel = Nothing
        End If
        If Not InfoChannel Is Nothing Then
            ' Closing the info socket makes the Read that ThreadProc is blocked in fail, so the
            ' thread leaves its loop.
            InfoChannel.Disconect()
            InfoChannel = Nothing
        End If
        If Not InfoThread Is Nothing Then
            InfoThread.Abort()
            InfoThread = Nothing
        End If
    End Sub

    'Wysłanie zmienionego opisu loka do bramki
    Friend Sub SendLocChanges(ByVal l As Loc)
        ' Builds "SET <bus> GL <addr> <mode> <V> <Vmax> <f0>...". For example, bus 1, address 3,
        ' forward, speed 10 of 28, with only functions 0 and 1 not Off and F0 on, gives "SET 1 GL
        ' 3 1 10 28 1 0".
        Dim Napis As New System.Text.StringBuilder
        Napis.Append("SET ")
        Napis.Append(Profile.BusNumber_GL)
        Napis.Append(" GL ")
        Napis.Append(l.Address)
        'kierunek jazdy
        If l.LocStop Then
            Napis.Append(" 2 ")
        ElseIf l.DirectionForward Then
            Napis.Append(" 1 ")
        Else
            Napis.Append(" 0 ")
        End If
        Napis.Append(l.Speed)
        Napis.Append(" ")
        Napis.Append(l.SpeedMax)
        'przyciski F3..F0
        Dim MaxFunNo As Integer
        ' Finds the highest function index whose type is not Off. If every type is Off, the loop
        ' ends with MaxFunNo at -1 and no function values are sent.
        For MaxFunNo = Loc.FunCount - 1 To 0 Step -1
            If l.FunctionType(MaxFunNo) <> Loc.FunctionTypes.Off Then Exit For
        Next

        For No As Integer = 0 To MaxFunNo
            ' The default indexed property of Loc gives the on/off state of function No.
            If l(No) Then
                Napis.Append(" 1")
            Else
                Napis.Append(" 0")
            End If
        Next
        ' The answer is discarded; only an error code of 400 or higher has an effect, by throwing.
        MainChannel.SendAndRead(Napis.ToString)
    End Sub

    'DoOn==true->włącz zasilanie, false->wyłącz zasilanie
    Public Sub SendPowerOn(ByVal DoOn As Boolean)
        ' Does nothing when the server did not list POWER for the bus or when no profile is set.
        If Not Support_POWER OrElse Profile Is Nothing Then Exit Sub
        If DoOn Then
            MainChannel.SendAndRead("SET " & Profile.BusNumber_GL & " POWER ON")
        Else
            MainChannel.SendAndRead("SET " & Profile.BusNumber_GL & " POWER OFF")
        End If
    End Sub

    'Wczytanie obrazu loka
    Friend Function LoadLocPicture(ByVal l As Loc, ByVal width As Integer, ByVal height As Integer) As Boolean
        ' Returns False without contacting the server when the extension is off or the loc already
        ' has its image.
        If Not IsVelvatorExtOn Then Return False
        If l.ImageStatus = Loc.ImageStatuses.Present Then Return False
        Dim Napis As New System.Text.StringBuilder
        Napis.Append("GET ")
        Napis.Append(Profile.BusNumber_GL)
        Napis.Append(" GL ")
        Napis.Append(l.Address)
        Napis.Append(" PICTURE ")
        Napis.Append(width)
        Napis.Append(" ")
        Napis.Append(height)
        Dim ans As TcpChannel.AnswerPacket = Nothing
        If Not MainChannel.SendAndRead(Napis.ToString(), ans) Then
            l.ImageStatus = Loc.ImageStatuses.Absent
            Return False
        End If
        Dim buf As String = ans.Buf

        'analizuj odpowiedź
        Dim slowa() As String = buf.Split(New Char() {" "c})
        'czy jest nieco słów
        If slowa.GetUpperBound(0) < 6 OrElse slowa(1) <> _
            "150" OrElse slowa(2) <> "INFO" OrElse slowa(3) <> Profile.BusNumber_GL.ToString() OrElse _
            slowa(4) <> "GL" OrElse slowa(5) <> l.Address.ToString() OrElse slowa(6) <> "PICTURE" Then
            l.ImageStatus = Loc.ImageStatuses.Absent
            Return False
        End If

        If slowa.GetUpperBound(0) < 10 OrElse Not IsNumeric(slowa(9)) Then
            l.ImageStatus = Loc.ImageStatuses.Absent
            Return False
        End If

        Dim n As Integer = CInt(slowa(9))

        ' Counts the bytes the hex words can supply (two characters per byte) before the array is
        ' allocated, so a claimed count larger than the data throws first. For example, the words
        ' "FFD8" and "FF" offer 3 bytes, so n = 3 passes.
        Dim dostepne As Long = 0
        For k As Integer = 10 To slowa.GetUpperBound(0)
            dostepne += slowa(k).Length \ 2
        Next
        If n < 0 OrElse n > dostepne Then Throw New ApplicationException("Wrong number of bytes for image")

        ' With n = 0 the bound is -1, which gives an empty array.
        Dim tab(n - 1) As Byte

        Dim cnt As Integer = 0
        For k As Integer = 10 To slowa.GetUpperBound(0)
            Dim s As String = slowa(k)
            ' A hex word of odd length cannot split into whole bytes, so it throws.
            If Len(s) Mod 2 <> 0 Then Throw New ApplicationException("Wrong number of bytes in packet: " & slowa(k))

            For j As Integer = 0 To s.Length - 1 Step 2
                ' Convert.ToInt32 with base 16 throws a FormatException for any pair that is not
                ' hex digits.
                Dim val As Integer = Convert.ToInt32(s.Substring(j, 2), 16)

                If cnt >= n Then Throw New ApplicationException("Wrong number of bytes for image")
                tab(cnt) = CByte(val)
                cnt += 1
            Next
        Next
        ' Together with the check inside the loop, this requires the hex data to hold exactly n
        ' bytes.
        If cnt <> n Then Throw New ApplicationException("Wrong number of bytes for image")

        Dim mm As New IO.MemoryStream(tab)
        ' The Bitmap constructor throws if the bytes are not an image format it can read.
        l.Image = New System.Drawing.Bitmap(mm)
        Return True
    End Function

    'dodanie obiektu do kolejki
    Friend Sub Info_DodajDoKolejki(ByVal odp As AnswerPacket)
        ' Runs on the info thread. It shares the lock with PrzetworzPakiety, which dequeues on the
        ' form thread.
        SyncLock InfoQueue.SyncRoot
            InfoQueue.Enqueue(odp)
        End SyncLock
        ' Prefers the active form and falls back to the StartForm captured when the bus was built.
        Dim Form As Form = Engine.ActiveForm
        If Form Is Nothing Then Form = StartForm

        'wywołanie przez kolejkę asynchroniczną w wątku formy
        '(InvokeRequired nie wymagane, asynch nie czeka na zakończenie wywoływanej
        'metody, tak jakby to zrobić klasyczne Invoke)
        If Not Form Is Nothing Then
            ' One BeginInvoke is posted per packet. A later call may find the queue already empty
            ' because an earlier drain took every packet, and then it does nothing.
            Form.BeginInvoke(New InvokeDelegate(AddressOf PrzetworzPakiety))
        End If
    End Sub

    Private Sub SortInLoc(ByVal l As Loc)
        ' Appends to the end of Engine.Locs.
        Engine.Locs.Add(l)
    End Sub

    'Analizuje tekst uzyskany z serwera
    Public Sub Descr_Decode(ByVal odp As AnswerPacket)
        ' Splits on single spaces, so two spaces in a row give an empty word and shift the
        ' positions after them.
        Dim slowa() As String = odp.Buf.Split(New Char() {" "c})
        Descr_Decode(slowa)
    End Sub

    'Analizuje tekst uzyskany z serwera
    Public Sub Descr_Decode(ByVal s() As String)
        'Komunikat powinien składać się z min. 5 słów
        If UBound(s) < 5 Then Exit Sub
        Select Case (s(1))
            Case "100" 'Description
                If s(4) <> "DESCRIPTION" Then Exit Sub
                ' CDbl throws if word 3 is not numeric.
                If CDbl(s(3)) <> Profile.BusNumber_GL Then Exit Sub

                ' All flags are cleared first, so a group missing from a new DESCRIPTION is turned
                ' off.
                Me.Support_GL = False
                Me.Support_GA = False
                Me.Support_BL = False
                Me.Support_POWER = False
                Me.Support_FB = False
                Me.Support_SM = False

                ' For example, "t 100 INFO 1 DESCRIPTION GL POWER" sets Support_GL and
                ' Support_POWER and leaves the other four False.
                For i As Integer = 5 To UBound(s)
                    Select Case s(i)
                        Case "GL"
                            Me.Support_GL = True
                        Case "GA"
                            Me.Support_GA = True
                        Case "BL"
                            Me.Support_BL = True
                        Case "POWER"
                            Me.Support_POWER = True
                        Case "FB"
                            Me.Support_FB = True
                        Case "SM"
                            Me.Support_SM = True
                    End Select
                Next
        End Select
    End Sub

    'Klasa do obsługi połączenia SRCP pomiędzy telefonem i serwerem
    Friend Class TcpChannel
        ''' <summary>
        ''' One TCP connection to the server, read and written line by line.
        ''' </summary>
        Public Bus As SRCPBus

        Private client As System.Net.Sockets.TcpClient
        Private stream As System.Net.Sockets.NetworkStream
        Private sr As IO.StreamReader
        Private sw As IO.StreamWriter
        'true=jeżeli jest to kanał informacyjny
        Private IsInfoCannel As Boolean

        Public Sub New(ByVal Bus As SRCPBus, ByVal IsInfoChannel As Boolean)
            Me.Bus = Bus
            Me.IsInfoCannel = IsInfoChannel
            Try
                ' Any failure to connect is turned into an ApplicationException that names the
                ' target.
                Me.client = New Net.Sockets.TcpClient(Bus.Profile.ServerAddress, Bus.Profile.ServerPort)
            Catch ex As Exception
                Throw New ApplicationException("Can't connect to: " & Bus.Profile.ServerAddress & ":" & Bus.Profile.ServerPort, ex)
            End Try
            Me.stream = Me.client.GetStream()

            ' StreamReader and StreamWriter built without an encoding use UTF-8.
            Me.sr = New IO.StreamReader(Me.stream)
            Me.sw = New IO.StreamWriter(Me.stream)
        End Sub

        'Zamknięcie połączenia
        Public Sub Disconect()
            ' Closes the writer, reader, stream and client in that order, clearing each one so a
            ' second call skips it.
            If Not Me.sw Is Nothing Then
                Me.sw.Close()
                Me.sw = Nothing
            End If
            If Not Me.sr Is Nothing Then
                Me.sr.Close()
                Me.sr = Nothing
            End If
            If Not Me.stream Is Nothing Then
                Me.stream.Close()
                Me.stream = Nothing
            End If
            If Not Me.client Is Nothing Then
                Me.client.Close()
                Me.client = Nothing
            End If
        End Sub

        Public Function ReadLine() As String
            ' At the end of the stream this returns Nothing, which Read treats as a lost
            ' connection, since Nothing equals "" in a VB string comparison.
            Return Me.sr.ReadLine()
        End Function

        ''' <summary>
        ''' Holds one answer line; Number is the code taken from the line's second word.
        ''' </summary>
        Public Class AnswerPacket
            'przerwano łącze;
            Public Const INFO_BRAKPOLACZENIA = 699
            'odpowiedź;
            Public Buf As String
            Public Number As Integer
            Public Sub New(ByVal Buf As String, ByVal Number As Integer)
                Me.Buf = Buf
                Me.Number = Number
            End Sub
        End Class

        'Czytanie z bramy, zamienia łańcuchy na obiekt
        'w przypadku nieakceptowalnego błedu throw 
        Public Function Read(ByRef BufOdp As AnswerPacket, _
        Optional ByVal AkceptowalnyBlad1 As Integer = -1, _
        Optional ByVal AkceptowalnyBlad2 As Integer = -1, _
        Optional ByVal AkceptowalnyBlad3 As Integer = -1) As Boolean
            Dim s As String = ReadLine()

            ' An empty line or a closed stream both become the 699 packet.
            If s = "" Then
                BufOdp = New AnswerPacket("No connection!", AnswerPacket.INFO_BRAKPOLACZENIA)
            Else
                Dim Ok As Boolean = False

                ' The code lies between the first and second spaces. For example, "1234.5 200 OK"
                ' gives "200".
                Dim idx As Integer = s.IndexOf(" "c)
                If idx > 0 Then
                    Dim idx2 As Integer = s.IndexOf(" "c, idx + 1)
                    Dim liczba As String = s.Substring(idx + 1, idx2 - idx - 1)
                    If IsNumeric(liczba) Then
                        BufOdp = New AnswerPacket(s, CInt(liczba))
                        Ok = True
                    End If
                End If
                If Not Ok Then
                    ' A line with no numeric second word gets code 698, with its text kept after
                    ' the prefix.
                    BufOdp = New AnswerPacket("Unknown answer: " & s, 698)
                End If
            End If

            ' Codes the caller listed as acceptable return False before the 400 check, so, for
            ' example, an accepted 699 ends the read without an exception. Both 698 and 699
            ' otherwise throw.
            If BufOdp.Number = AkceptowalnyBlad1 Then Return False
            If BufOdp.Number = AkceptowalnyBlad2 Then Return False
            If BufOdp.Number = AkceptowalnyBlad3 Then Return False

            'Błędy komunikacji
            If BufOdp.Number >= 400 Then Throw New ApplicationException( _
              BufOdp.Number & ": " & BufOdp.Buf)
            Return True
        End Function
        Public Function SendAndRead(ByVal BufOut As String, _
        ByRef BufOdp As AnswerPacket, _
        Optional ByVal AkceptowalnyBlad1 As Integer = -1, _
        Optional ByVal AkceptowalnyBlad2 As Integer = -1, _
        Optional ByVal AkceptowalnyBlad3 As Integer = -1) As Boolean
            Try
                ' The command is ended with a bare line feed and flushed, so the server has it
                ' before the blocking Read.
                Me.sw.Write(BufOut)
                Me.sw.Write(ChrW(10))
                Me.sw.Flush()
                Return Read(BufOdp, AkceptowalnyBlad1, AkceptowalnyBlad2, AkceptowalnyBlad3)
            Catch ex As ApplicationException
                ' Only ApplicationException gets the sent command added to its message; IO errors
                ' pass through unchanged.
                Throw New ApplicationException(ex.Message & " (" & BufOut & ")")
            End Try
        End Function
        'Wysłanie żądania i odczyt odpowiedzi
        Public Function SendAndRead(ByVal BufOut As String, _
            Optional ByVal AkceptowalnyBlad1 As Integer = -1, _
            Optional ByVal AkceptowalnyBlad2 As Integer = -1, _
            Optional ByVal AkceptowalnyBlad3 As Integer = -1) As Boolean
            ' Used when only success or an exception matters; the answer packet is dropped.
            Dim BufOdp As AnswerPacket = Nothing
            Return SendAndRead(BufOut, BufOdp, AkceptowalnyBlad1, AkceptowalnyBlad2, AkceptowalnyBlad3)
        End Function

    End Class 'Channel

    'Klasa obsługująca wątek kanału Info
    Private Class InfoClass
        ''' <summary>
        ''' Owns the info connection and the loop run on InfoThread.
        ''' </summary>
        Private Bus As SRCPBus
        Private Kanal As TcpChannel
        'Czy jest nakaz zakończenia / lub zrobiony Disconnect
        Private Konczymy As Boolean

        Public Sub New(ByVal Bus As SRCPBus)
            Me.Bus = Bus
        End Sub

        'Połączenie kanału SRCP i Info o ile jeszcze nie połączono
        Public Sub Connect()
            ' Closes any earlier info channel before opening a new one.
            Disconect()
            Try
                Kanal = New TcpChannel(Bus, True)
                ' The greeting line is read and ignored on this channel.
                Kanal.ReadLine()
                Kanal.SendAndRead("SET PROTOCOL SRCP 0.8")
                Kanal.SendAndRead("SET CONNECTIONMODE SRCP INFO")
                Kanal.SendAndRead("GO")
            Catch ex As Exception
                ' Closes the half-opened channel before the error goes back to the caller.
                Disconect()
                Throw
            End Try
        End Sub

        'Zamknięcie połączenia
        ' The form thread's Disconnect and this thread's Finally may both get here at once: one at a
        ' time closes the channel, and the other then finds it gone.
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub Disconect()
            Konczymy = True
            If Not Kanal Is Nothing Then
                Kanal.Disconect()
                Kanal = Nothing
            End If
        End Sub

        Public Sub ThreadProc()
            Try
                Do
                    'czytanie z bramy
                    Dim ans As TcpChannel.AnswerPacket = Nothing
                    ' 699 is accepted, so a lost link returns False and ends the loop quietly;
                    ' other codes of 400 or higher throw and end in the Catch.
                    If Not Kanal.Read(ans, TcpChannel.AnswerPacket.INFO_BRAKPOLACZENIA) Then Exit Do
                    Bus.Info_DodajDoKolejki(ans)
                Loop
            Catch ex As Exception
                ' Disconect closed the socket under the blocked Read, or the server reset the link:
                ' the thread ends quietly, as on 699.
            Finally
                ' The channel is closed however the loop ends.
                Disconect()
            End Try
        End Sub
    End Class


#Region "Asynchroniczne przetwarzanie kolejki"
    ''' <summary>
    ''' Signature for the BeginInvoke call that starts PrzetworzPakiety on the form thread.
    ''' </summary>
    Private Delegate Sub InvokeDelegate()

    'Przetwarzanie pakietów z kolejki w wątku formy
    Private Sub PrzetworzPakiety()
        ' The lock is held for the whole drain, so the info thread's Enqueue waits until every
        ' queued packet has been handled.
        SyncLock InfoQueue.SyncRoot
            Do While InfoQueue.Count > 0
                Dim odp As AnswerPacket = CType(InfoQueue.Dequeue(), AnswerPacket)
                ' Word 1 is the code, word 2 INFO, word 3 the bus and word 4 the device type.
                Dim slowa() As String = odp.Buf.Split(New Char() {" "c})
                ' Packets with fewer than six words, without INFO, or for another bus are skipped.
                If slowa.GetUpperBound(0) < 5 OrElse slowa(2) <> "INFO" OrElse slowa(3) <> Profile.BusNumber_GL.ToString() Then Continue Do
                Select Case slowa(4)
                    Case "DESCRIPTION"
                        Descr_Decode(slowa)
                    Case "POWER"
                        ' Sets the engine's field directly and then raises its change event.
                        Engine.m_PowerOn = (slowa(5) = "ON")
                        Engine.OnPowerOnChanged(Me, EventArgs.Empty)
                    Case "GL"
                        ' <time> 100 INFO <bus> GL <addr> <drivemode> <V> <V_max> <f0> ... <fn>
                        If slowa(1) <> "100" OrElse slowa.GetUpperBound(0) < 8 Then Exit Select
                        Dim l As Loc = Nothing
                        For Each q As Loc In Engine.Locs
                            ' The first loc whose address matches word 5 is used.
                            If q.Address = CInt(slowa(5)) Then l = q : Exit For
                        Next
                        ' An address the list does not hold yet gets a new loc, named after its
                        ' address, appended to the list.
                        If l Is Nothing Then
                            l = New Loc()
                            l.Address = CInt(slowa(5))
                            l.Name = "Loc " & slowa(5)
                            SortInLoc(l)
                        End If
                        ' The echo of an older state must not undo the user's own recent change.
                        If Now.Subtract(l.LastUserChangeTime).TotalSeconds < Profile.IgnoreLocGLInfoFromServer_InSeconds Then Exit Select

                        l.BeginChangesFromServer()
                        If slowa(6) = "2" Then
                            l.LocStop = True
                        Else
                            l.LocStop = False
                            l.DirectionForward = (slowa(6) = "1")
                        End If
                        l.SpeedMax = CInt(slowa(8))
                        l.Speed = CInt(slowa(7))
                        ' A function the server reports becomes OnOff, which enables its button.
                        For i As Integer = 0 To Math.Min(slowa.GetUpperBound(0) - 9, Loc.Funckje_MaxIlosc)
                            l(i) = (slowa(9 + i) = "1")
                            If l.FunctionType(i) = Loc.FunctionTypes.Off Then l.FunctionType(i) = Loc.FunctionTypes.OnOff
                        Next
                        l.EndChangesFromServer()
                End Select
            Loop
        End SyncLock
    End Sub

#End Region

End Class
