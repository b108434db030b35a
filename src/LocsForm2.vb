' Shows one entry of the active engine's Locs list at a time (address, name, speed, nine function
' buttons, stop state, direction and an image) and turns button clicks and arrow keys into changes
' on that entry, each followed by SendToServer. CurrLoc holds the shown entry by reference, and
' UpdateCurrLoc is the one place that copies its state into the controls. Load picks an entry,
' sets the power colour and then subscribes to the list's ListChanged and the engine's power
' event; Closed removes both subscriptions, and Closing disconnects the engine and shows
' StartForm. While UpdateCurrLoc runs, m_InfoFromServer is set, and every handler that changes an
' entry or the selection returns at once.
Partial Public Class LocsForm2

    Public Sub New()
        InitializeComponent()
        ' KeyDown and the nine function buttons are wired here by hand instead of with Handles;
        ' each LocN button routes to SwitchFunction with its own index N.
        AddHandler Me.KeyDown, AddressOf LocsForm_KeyDown
        AddHandler Loc0Button.Click, AddressOf Loc0Button_Click
        AddHandler Loc1Button.Click, AddressOf Loc1Button_Click
        AddHandler Loc2Button.Click, AddressOf Loc2Button_Click
        AddHandler Loc3Button.Click, AddressOf Loc3Button_Click
        AddHandler Loc4Button.Click, AddressOf Loc4Button_Click
        AddHandler Loc8Button.Click, AddressOf Loc8Button_Click
        AddHandler Loc7Button.Click, AddressOf Loc7Button_Click
        AddHandler Loc6Button.Click, AddressOf Loc6Button_Click
        AddHandler Loc5Button.Click, AddressOf Loc5Button_Click
    End Sub

    Private Sub LocsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Engine.ActiveForm = Me
    End Sub

    Private Sub LocsForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Only clears the slot if it still points at this form, so a form that has already taken
        ' Engine.ActiveForm keeps it.
        If Engine.ActiveForm Is Me Then
            Engine.ActiveForm = Nothing
        End If
    End Sub

    Private Sub LocsForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is never cancelled: e.Cancel is not set, so a failed Disconnect is only reported
        ' and the form still closes.
        Try
            Engine.ActiveEngine.Disconnect()
            StartForm.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocsForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Undoes the two subscriptions made in Load; otherwise the engine's list and power event
        ' would keep calling into the closed form.
        RemoveHandler Engine.ActiveEngine.Locs.ListChanged, AddressOf Loc_ListChanged
        RemoveHandler Engine.ActiveEngine.OnPowerOnChangedEvent, AddressOf OnPowerOnChanged
    End Sub

    Private Sub LocsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters: an entry is chosen and shown first, the background is set to the current
        ' power state, and only then do list and power notifications start arriving.
        Loc_Reset()
        OnPowerOnChanged(Nothing, Nothing)
        AddHandler Engine.ActiveEngine.Locs.ListChanged, AddressOf Loc_ListChanged
        AddHandler Engine.ActiveEngine.OnPowerOnChangedEvent, AddressOf OnPowerOnChanged
    End Sub

    Private Sub Loc_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Select Case e.ListChangedType
            ' A new item only changes the display when nothing was shown, and then the first entry
            ' is picked, not necessarily the one just added.
            Case System.ComponentModel.ListChangedType.ItemAdded
                If CurrLoc Is Nothing AndAlso Engine.ActiveEngine.Locs.Count > 0 Then
                    CurrLoc = Engine.ActiveEngine.Locs.Item(0)
                    UpdateCurrLoc()
                End If
            Case System.ComponentModel.ListChangedType.ItemDeleted
                ' Acts only if the shown entry itself is gone. It then shows the entry that slid
                ' into the deleted slot, or the last one if the slot was at the end. Example: 3
                ' entries, index 2 (shown) deleted: NewIndex 2 is not below the new Count of 2, so
                ' i becomes 1. Emptying the list gives 0 - 1 = -1 and nothing is shown.
                If CurrLoc IsNot Nothing Then
                    If Engine.ActiveEngine.Locs.IndexOf(CurrLoc) < 0 Then
                        Dim i As Integer = e.NewIndex
                        If i >= Engine.ActiveEngine.Locs.Count Then
                            i -= 1
                        End If
                        If i < 0 Then
                            CurrLoc = Nothing
                        Else
                            CurrLoc = Engine.ActiveEngine.Locs.Item(i)
                        End If
                        UpdateCurrLoc()
                    End If
                End If
            ' Nothing to do on a move: CurrLoc is held by reference, not by index, so the same
            ' entry stays shown.
            Case System.ComponentModel.ListChangedType.ItemMoved
            Case System.ComponentModel.ListChangedType.Reset
                Loc_Reset()
            Case System.ComponentModel.ListChangedType.ItemChanged
                ' NewIndex identifies the changed item; the display refreshes only if that item is
                ' the one shown.
                Dim myloc As Loc = Engine.ActiveEngine.Locs.Item(e.NewIndex)
                If CurrLoc Is myloc Then
                    UpdateCurrLoc()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Keeps CurrLoc if it is still in the list, comparing by reference. Otherwise it falls back to
    ''' the first entry, or to Nothing on an empty list. The controls are refreshed in every case.
    ''' </summary>
    Private Sub Loc_Reset()
        Dim found As Boolean = False
        If CurrLoc IsNot Nothing Then
            For i As Integer = 0 To Engine.ActiveEngine.Locs.Count - 1
                If Engine.ActiveEngine.Locs.Item(i) Is CurrLoc Then
                    found = True
                End If
            Next
        End If
        If Not found Then
            If Engine.ActiveEngine.Locs.Count > 0 Then
                CurrLoc = Engine.ActiveEngine.Locs.Item(0)
            Else
                CurrLoc = Nothing
            End If
        End If
        UpdateCurrLoc()
    End Sub

    ''' <summary>
    ''' True only while UpdateCurrLoc runs. The Prev/Next, speed, stop, direction, function and
    ''' zero-speed handlers check it and do nothing while it is set. StopAll, Go and Exit don't
    ''' check it.
    ''' </summary>
    Private m_InfoFromServer As Boolean
    ''' <summary>
    ''' The entry on display, or Nothing when the list is empty.
    ''' </summary>
    Private CurrLoc As Loc


    Private Sub UpdateCurrLoc()
        ' Finally clears m_InfoFromServer even if filling a control throws, so the user handlers
        ' are not left blocked.
        Try
            m_InfoFromServer = True
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing Then
                Address_Label.Text = myLoc.Address
                Name_Label.Text = myLoc.Name
                ' The speed is shown as the caption of the button that, when clicked, sets the
                ' speed to 0.
                LocSpeed0Button.Text = myLoc.Speed
                SetFunc(0, Loc0Button, myLoc)
                SetFunc(1, Loc1Button, myLoc)
                SetFunc(2, Loc2Button, myLoc)
                SetFunc(3, Loc3Button, myLoc)
                SetFunc(4, Loc4Button, myLoc)
                SetFunc(5, Loc5Button, myLoc)
                SetFunc(6, Loc6Button, myLoc)
                SetFunc(7, Loc7Button, myLoc)
                SetFunc(8, Loc8Button, myLoc)
                ' Colour rules: stop is red when stopped and yellow otherwise. The active
                ' direction button is green-yellow and the other keeps the system colour.
                If myLoc.LocStop Then
                    LocStopButton.BackColor = Color.Red
                Else
                    LocStopButton.BackColor = Color.Yellow
                End If
                If myLoc.DirectionForward Then
                    LocBackButton.BackColor = SystemColors.Control
                    LocForwButton.BackColor = Color.GreenYellow
                Else
                    LocBackButton.BackColor = Color.GreenYellow
                    LocForwButton.BackColor = SystemColors.Control
                End If
                ' A failed image load is reported and the status is set to Absent. The check below
                ' then clears the PictureBox instead of showing an old image.
                Try
                    myLoc.ImageLoad(PictureBox.Width, PictureBox.Height)
                Catch ex As Exception
                    myLoc.ImageStatus = Loc.ImageStatuses.Absent
                    MessageBox.Show(ex.Message)
                End Try
                If myLoc.ImageStatus = Loc.ImageStatuses.Present Then
                    PictureBox.Image = myLoc.Image
                Else
                    PictureBox.Image = Nothing
                End If
            Else
                ' With nothing shown, only the labels, speed caption and picture are reset; the
                ' function, stop and direction buttons keep their last colours and enabled state.
                Address_Label.Text = "-"
                Name_Label.Text = "-"
                LocSpeed0Button.Text = "0"
                PictureBox.Image = Nothing
            End If
        Finally
            m_InfoFromServer = False
        End Try
    End Sub

    ''' <summary>
    ''' Three states per button: function type Off gives a disabled grey button, an active function
    ''' red, an inactive one yellow. l(nr) reads the function's state through Loc's default indexed
    ''' property.
    ''' </summary>
    Private Sub SetFunc(ByVal nr As Integer, ByVal b As Button, ByVal l As Loc)
        If l.FunctionType(nr) = Loc.FunctionTypes.Off Then
            b.Enabled = False
            b.BackColor = SystemColors.Control
        ElseIf l(nr) Then
            b.Enabled = True
            b.BackColor = Color.Red
        Else
            b.Enabled = True
            b.BackColor = Color.Yellow
        End If
    End Sub

    Private Function GetCurrNr() As Integer
        ' By reference; -1 when CurrLoc is Nothing or no longer in the list.
        Return Engine.ActiveEngine.Locs.IndexOf(CurrLoc)
    End Function


    Private Sub LocPrev_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocPrev_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim i As Integer = GetCurrNr()
            ' At the first entry, or with i = -1, there is no previous entry and nothing changes.
            If i > 0 Then
                CurrLoc = Engine.ActiveEngine.Locs.Item(i - 1)
                UpdateCurrLoc()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocNext_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocNext_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim i As Integer = GetCurrNr()
            ' With i = -1 this selects index 0, so Next also recovers a display showing nothing,
            ' as long as the list has any entry.
            If i + 1 < Engine.ActiveEngine.Locs.Count Then
                CurrLoc = Engine.ActiveEngine.Locs.Item(i + 1)
                UpdateCurrLoc()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub SpeedDown_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedDown_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            ' The handler changes the entry and sends it, but does not call UpdateCurrLoc; the
            ' speed caption only changes when a list notification leads to UpdateCurrLoc.
            If myLoc IsNot Nothing AndAlso myLoc.Speed > 0 Then
                myLoc.Speed -= 1
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub SpeedDown2_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedDown2_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing AndAlso myLoc.Speed > 0 Then
                ' Steps down by 8 and clamps at 0: speed 20 gives 12, speed 5 gives -3, which
                ' becomes 0.
                Dim i As Integer = myLoc.Speed - 8
                If i < 0 Then
                    i = 0
                End If
                myLoc.Speed = i
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub SpeedUp_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedUp_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing AndAlso myLoc.Speed < myLoc.SpeedMax Then
                myLoc.Speed += 1
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub SpeedUp2_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedUp2_Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing AndAlso myLoc.Speed < myLoc.SpeedMax Then
                ' Steps up by 8 and clamps at SpeedMax: with SpeedMax 28, speed 25 gives 33, which
                ' becomes 28.
                Dim i As Integer = myLoc.Speed + 8
                If i > myLoc.SpeedMax Then
                    i = myLoc.SpeedMax
                End If
                myLoc.Speed = i
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocStopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocStopButton.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing Then
                ' Stop toggles, so the same button both stops and releases the entry.
                myLoc.LocStop = Not myLoc.LocStop
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub LocForwButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocForwButton.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            ' Sends only when the direction actually changes; clicking the already active
            ' direction sends nothing.
            If myLoc IsNot Nothing AndAlso Not myLoc.DirectionForward Then
                myLoc.DirectionForward = True
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocBackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocBackButton.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing AndAlso myLoc.DirectionForward Then
                myLoc.DirectionForward = False
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub Loc0Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(0)
    End Sub

    Private Sub Loc1Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(1)
    End Sub

    Private Sub Loc2Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(2)
    End Sub

    Private Sub Loc3Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(3)
    End Sub

    Private Sub Loc4Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(4)
    End Sub

    Private Sub Loc5Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(5)
    End Sub

    Private Sub Loc6Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(6)
    End Sub

    Private Sub Loc7Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(7)
    End Sub

    Private Sub Loc8Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SwitchFunction(8)
    End Sub

    ''' <summary>
    ''' Toggles function nr of the loc on display. The button colour follows through SetFunc.
    ''' </summary>
    Private Sub SwitchFunction(ByVal nr As Integer)
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing Then
                ' Function types that are Off have their buttons disabled by SetFunc, so clicks
                ' for them don't reach this point from the buttons.
                myLoc(nr) = Not myLoc(nr)
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Left and Right show the previous and next loc, Up and Down change the speed by one step.
    ''' </summary>
    Private Sub LocsForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Keys reuse the button handlers, so they obey the same m_InfoFromServer guard and limits.
        ' Other keys leave before e.Handled is set.
        Select Case e.KeyCode
            Case Keys.Left
                LocPrev_Button_Click(sender, e)
            Case Keys.Right
                LocNext_Button_Click(sender, e)
            Case Keys.Up
                SpeedUp_Button_Click(sender, e)
            Case Keys.Down
                SpeedDown_Button_Click(sender, e)
            Case Else
                Exit Sub
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' An arrow key on a focused button would only move the focus, so it goes to KeyDown first.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' OnKeyDown raises KeyDown and so runs LocsForm_KeyDown. If that marks the key handled,
        ' True is returned and the base class never moves the focus; other keys go on to the base
        ' handling.
        Dim e As New KeyEventArgs(keyData)
        OnKeyDown(e)
        Return e.Handled OrElse MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub LocSpeed0Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocSpeed0Button.Click
        If m_InfoFromServer Then Exit Sub
        Try
            Dim myLoc As Loc = CurrLoc
            If myLoc IsNot Nothing Then
                myLoc.Speed = 0
                myLoc.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The arguments are not read, which is why Load can call it with Nothing. The background is
    ''' the window colour while power is on and red while it is off.
    ''' </summary>
    Private Sub OnPowerOnChanged(ByVal caller As Object, ByVal arg As System.EventArgs)
        If Engine.ActiveEngine.PowerOn Then
            Me.BackColor = SystemColors.Window
        Else
            Me.BackColor = Color.Red
        End If
    End Sub


    Private Sub StopAll_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopAll_Button.Click
        Try
            ' The background is not changed here; it follows through OnPowerOnChangedEvent if the
            ' engine raises it.
            Engine.ActiveEngine.PowerOn = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Go_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Go_Button.Click
        Try
            Engine.ActiveEngine.PowerOn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Exit_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exit_Button.Click
        Try
            ' Close runs the Closing handler (disconnect, StartForm) and then the Closed handler
            ' (unsubscribe).
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
