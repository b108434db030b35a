' Mirrors the engine's loc list in a list view and drives the selected loc's speed, direction,
' stop state and nine function buttons. Engine ListChanged events keep the rows in step through
' Loc_Update, and UpdateCurrLoc fills the control panel for whichever row is selected. User
' actions change the Loc object and call SendToServer. While UpdateCurrLoc writes to controls it
' sets m_InfoFromServer, so the control events it fires are not sent back as user changes. Load
' draws the initial state before subscribing to engine events, Closed unsubscribes, and Closing
' disconnects the engine and shows the start form.
Imports System.ComponentModel

Public Class LocsForm
    ''' <summary>
    ''' True only while UpdateCurrLoc is running; every user handler that sends to the server
    ''' returns early while it is set, so setting TrackBar.Value or button states from loc data
    ''' sends nothing back.
    ''' </summary>
    Private m_InfoFromServer As Boolean

    Public Sub New()
        InitializeComponent()
        ' ProcessDialogKey raises OnKeyDown, and this handler is how that reaches
        ' LocsForm_KeyDown.
        AddHandler MyBase.KeyDown, AddressOf LocsForm_KeyDown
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
        ' The engine's slot is cleared only if it still points here, so a form activated in the
        ' meantime keeps it.
        If Engine.ActiveForm Is Me Then Engine.ActiveForm = Nothing
    End Sub

    Private Sub LocsForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' If Disconnect throws, the start form is not shown and only the message appears.
            Engine.ActiveEngine.Disconnect()
            My.Forms.StartForm.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocsForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Unsubscribing stops the engine from calling into this form after it has closed.
        RemoveHandler Engine.ActiveEngine.Locs.ListChanged, AddressOf Loc_ListChanged
        RemoveHandler Engine.ActiveEngine.OnPowerOnChangedEvent, AddressOf OnPowerOnChanged
    End Sub

    Private Sub LocsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Rows and the power colour are drawn before the handlers are attached; OnPowerOnChanged
        ' ignores its arguments, so Nothing is fine here.
        Loc_Reset()
        OnPowerOnChanged(Nothing, Nothing)
        AddHandler Engine.ActiveEngine.Locs.ListChanged, AddressOf Loc_ListChanged
        AddHandler Engine.ActiveEngine.OnPowerOnChangedEvent, AddressOf OnPowerOnChanged
    End Sub

    Private Sub Loc_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Dim l As Loc

        ' Rows are kept index-aligned with Engine.ActiveEngine.Locs, so e.NewIndex addresses both
        ' the loc and its row.
        Select Case e.ListChangedType
            Case ListChangedType.ItemAdded
                l = Engine.ActiveEngine.Locs(e.NewIndex)
                ' Three empty cells give Loc_Update the name, address and speed columns to compare
                ' and fill.
                Dim lv As ListViewItem = New ListViewItem(New String() {"", "", ""})

                Loc_Update(l, lv)
                Me.LocListView.Items.Insert(e.NewIndex, lv)

                ' Selecting the first added loc fires SelectedIndexChanged, which fills the panel.
                If Me.LocListView.SelectedIndices.Count = 0 Then lv.Selected = True

            Case ListChangedType.ItemDeleted
                ' Selection moves to the next row, or to the previous one when the last row is
                ' removed; deleting row 2 of 3 selects row 1, and deleting the only row leaves
                ' nothing selected.
                If Me.LocListView.Items(e.NewIndex).Selected Then
                    If e.NewIndex + 1 < Me.LocListView.Items.Count Then
                        Me.LocListView.Items(e.NewIndex + 1).Selected = True
                    ElseIf e.NewIndex > 0 Then
                        Me.LocListView.Items(e.NewIndex - 1).Selected = True
                    End If
                End If
                Me.LocListView.Items.RemoveAt(e.NewIndex)

            Case ListChangedType.ItemMoved
                ' Moves are ignored, so rows are not reordered here.
                Exit Select

            Case ListChangedType.Reset
                Loc_Reset()

            Case ListChangedType.ItemChanged
                l = Engine.ActiveEngine.Locs(e.NewIndex)

                Loc_Update(l, Me.LocListView.Items(e.NewIndex))
                ' UpdateCurrLoc redraws the panel only if this loc is the selected one.
                UpdateCurrLoc(l)
        End Select
    End Sub

    Private Sub Loc_Reset()
        ' The selection is remembered by reference before Clear, so the same loc is selected again
        ' if it is still in the list.
        Dim locLast As Loc = GetCurrLoc()
        Dim locFound As Boolean = False
        Me.LocListView.BeginUpdate()

        Me.LocListView.Items.Clear()
        For Each l As Loc In Engine.ActiveEngine.Locs
            Dim lv As ListViewItem = New ListViewItem(New String() {"", "", ""})

            Loc_Update(l, lv)
            Me.LocListView.Items.Add(lv)

            If l Is locLast Then
                lv.Selected = True
                locFound = True
            End If
        Next

        ' With no match the first row is selected; with an empty list the panel is blanked,
        ' because GetCurrLoc then returns Nothing.
        If Not locFound Then
            If Engine.ActiveEngine.Locs.Count > 0 Then
                Me.LocListView.Items(0).Selected = True
            Else
                UpdateCurrLoc(Nothing)
            End If
        End If

        Me.LocListView.EndUpdate()
    End Sub

    Private Sub Loc_Update(ByVal l As Loc, ByVal lv As ListViewItem)
        Dim s As String

        ' Each cell is assigned only when its text differs, so an unchanged loc causes no writes.
        If lv.SubItems(0).Text <> l.Name Then lv.SubItems(0).Text = l.Name
        s = CStr(l.Address)
        If lv.SubItems(1).Text <> s Then lv.SubItems(1).Text = s
        s = GetLocSpeedText(l)
        If lv.SubItems(2).Text <> s Then lv.SubItems(2).Text = s

        ' Row colour: red when stopped, highlighted when moving with speed above 0, white at speed
        ' 0.
        If l.LocStop Then
            If lv.BackColor <> Color.Red Then lv.BackColor = Color.Red
        ElseIf l.Speed > 0 Then
            If lv.BackColor <> Color.Yellow Then lv.BackColor = Color.Gold
        Else
            If lv.BackColor <> Color.White Then lv.BackColor = Color.White
        End If

        ' Tag holds the Loc so GetCurrLoc can map a selected row back to its object.
        If lv.Tag Is l Then
        Else
            lv.Tag = l
        End If
    End Sub

    ''' <summary>
    ''' The speed is prefixed with "=" when stopped, "&gt;" forward and "&lt;" backward; speed 12 in
    ''' reverse gives "&lt; 12".
    ''' </summary>
    Private Function GetLocSpeedText(ByVal l As Loc) As String
        If l.LocStop Then
            Return "= " & l.Speed
        Else
            If l.DirectionForward Then
                Return "> " & l.Speed
            Else
                Return "< " & l.Speed
            End If
        End If
    End Function

    Private Sub LocListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocListView.SelectedIndexChanged
        Try
            ' Nothing means the panel is redrawn for whatever row is now selected, with no loc
            ' filter.
            UpdateCurrLoc(Nothing)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub UpdateCurrLoc(ByVal LocToCheck As Loc)
        Try
            m_InfoFromServer = True

            Dim l As Loc = GetCurrLoc()
            If l IsNot Nothing Then
                ' When a specific loc is given and it is not the selected one, the panel is left
                ' alone; Finally still clears the flag on this early exit.
                If LocToCheck IsNot Nothing And LocToCheck IsNot l Then Exit Sub
                ' The controls are enabled on the first selection; nothing in this method disables
                ' them again.
                If Not Me.LocSpeed0Button.Enabled Then
                    Me.LocBackButton.Enabled = True
                    Me.LocForwButton.Enabled = True
                    Me.LocSpeed0Button.Enabled = True
                    Me.LocStopButton.Enabled = True
                    Me.TrackBar.Enabled = True
                End If

                SetFunc(0, Me.Loc0Button, l)
                SetFunc(1, Me.Loc1Button, l)
                SetFunc(2, Me.Loc2Button, l)
                SetFunc(3, Me.Loc3Button, l)
                SetFunc(4, Me.Loc4Button, l)
                SetFunc(5, Me.Loc5Button, l)
                SetFunc(6, Me.Loc6Button, l)
                SetFunc(7, Me.Loc7Button, l)
                SetFunc(8, Me.Loc8Button, l)

                If l.LocStop Then
                    Me.LocStopButton.BackColor = Color.Red
                Else
                    Me.LocStopButton.BackColor = Color.Yellow
                End If

                If l.DirectionForward Then
                    Me.LocBackButton.BackColor = SystemColors.Control
                    Me.LocForwButton.BackColor = Color.GreenYellow
                Else
                    Me.LocBackButton.BackColor = Color.GreenYellow
                    Me.LocForwButton.BackColor = SystemColors.Control
                End If

                ' Maximum is set before Value, so the value is checked against this loc's range
                ' rather than the previous loc's.
                Me.TrackBar.Maximum = l.SpeedMax
                Me.TrackBar.Value = l.Speed
                Me.LocLabel.Text = l.Name & " (" & CStr(l.Address) & ")"
                Me.LocSpeedLabel.Text = CStr(l.Speed)

                ' A failed image load marks the image absent and shows the message, then the rest
                ' of the panel is still filled.
                Try
                    l.ImageLoad(Me.PictureBox.Width, Me.PictureBox.Height)
                Catch ex As Exception
                    l.ImageStatus = Loc.ImageStatuses.Absent
                    MessageBox.Show(ex.Message)
                End Try

                If l.ImageStatus = Loc.ImageStatuses.Present Then
                    Me.PictureBox.Image = l.Image
                Else
                    Me.PictureBox.Image = Nothing
                End If

            Else
                Me.PictureBox.Image = Nothing
                Me.LocLabel.Text = ""
                Me.LocSpeedLabel.Text = ""
            End If
        Finally
            ' Runs on every exit, including the early Exit Sub and any exception.
            m_InfoFromServer = False
        End Try
    End Sub

    Private Sub SetFunc(ByVal nr As Int32, ByVal b As Button, ByVal l As Loc)
        ' A function of type Off gets a disabled button; otherwise the button is red when function
        ' nr is on and yellow when it is off.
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

    Private Function GetCurrLoc() As Loc
        If Me.LocListView.SelectedIndices.Count > 0 Then
            ' Only the first selected row counts; its Tag was set by Loc_Update.
            Return CType(Me.LocListView.Items(Me.LocListView.SelectedIndices(0)).Tag, Loc)
        Else
            Return Nothing
        End If
    End Function

    Private Function GetCurrNr() As Int32
        ' As a side effect, the first row is selected when nothing is, so -1 is returned only for
        ' an empty list.
        If Me.LocListView.SelectedIndices.Count = 0 AndAlso Me.LocListView.Items.Count > 0 Then _
            Me.LocListView.Items(0).Selected = True

        If Me.LocListView.SelectedIndices.Count > 0 Then
            Return Me.LocListView.SelectedIndices(0)
        Else
            Return -1
        End If
    End Function

    Private Sub LocStopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocStopButton.Click
        If m_InfoFromServer Then Exit Sub

        Try
            Dim l As Loc = GetCurrLoc()
            If l IsNot Nothing Then
                ' The local state is toggled first, then the whole loc is sent.
                l.LocStop = Not l.LocStop
                l.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocForwButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocForwButton.Click
        If m_InfoFromServer Then Exit Sub

        Try
            Dim l As Loc = GetCurrLoc()
            ' Sends only when the direction actually changes; the back button mirrors this check.
            If l IsNot Nothing AndAlso Not l.DirectionForward Then
                l.DirectionForward = True
                l.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LocBackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocBackButton.Click
        If m_InfoFromServer Then Exit Sub

        Try
            Dim l As Loc = GetCurrLoc()
            If l IsNot Nothing AndAlso l.DirectionForward Then
                l.DirectionForward = False
                l.SendToServer()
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
    ''' Toggles function nr of the selected loc. The button colour follows through SetFunc.
    ''' </summary>
    Private Sub SwitchFunction(ByVal nr As Int32)
        If m_InfoFromServer Then Exit Sub

        Try
            Dim l As Loc = GetCurrLoc()
            If l IsNot Nothing Then
                ' Uses the loc's default indexer for function nr, toggling its current state.
                l(nr) = Not l(nr)
                l.SendToServer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Up and Down move the selection, Left and Right move the speed bar by one step.
    ''' </summary>
    Private Sub LocsForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim i As Int32
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down
                ' A focused list moves its own selection.
                If Me.LocListView.ContainsFocus Then Exit Sub
                i = GetCurrNr()
                ' With no selection, GetCurrNr first selects row 0, so Down then moves to row 1; a
                ' step past either end is ignored.
                If e.KeyCode = Keys.Up Then i -= 1 Else i += 1
                If i >= 0 AndAlso i < Me.LocListView.Items.Count Then
                    ' Clearing first leaves exactly the new row selected.
                    Me.LocListView.SelectedItems.Clear()
                    Me.LocListView.Items(i).Selected = True
                End If
            Case Keys.Left
                ' Steps are clamped to the bar's range; the change raises TrackBar_ValueChanged,
                ' which sends the new speed.
                If TrackBar.Value > TrackBar.Minimum Then TrackBar.Value -= 1
            Case Keys.Right
                If TrackBar.Value < TrackBar.Maximum Then TrackBar.Value += 1
            Case Else
                ' Other keys leave Handled False, so ProcessDialogKey passes them to the base
                ' handling.
                Exit Sub
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' An arrow key on a focused button would only move the focus, so it goes to KeyDown first.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        Dim e As New KeyEventArgs(keyData)
        ' OnKeyDown raises the KeyDown event, which reaches LocsForm_KeyDown through the handler
        ' added in the constructor.
        OnKeyDown(e)
        ' Base processing runs only for keys KeyDown did not handle.
        Return e.Handled OrElse MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub LocSpeed0Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocSpeed0Button.Click
        ' Goes through TrackBar_ValueChanged to send the speed; if the bar is already at 0 no
        ' event fires and nothing is sent.
        TrackBar.Value = 0
    End Sub

    Private Sub TrackBar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar.ValueChanged
        If m_InfoFromServer Then Exit Sub

        Try
            Dim l As Loc = GetCurrLoc()
            If l IsNot Nothing Then
                ' Speed and maximum are sent together, and only when either differs from the loc,
                ' so a value that already matches sends nothing.
                If l.Speed <> TrackBar.Value OrElse l.SpeedMax <> TrackBar.Maximum Then
                    l.Speed = TrackBar.Value
                    l.SpeedMax = TrackBar.Maximum
                    l.SendToServer()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub OnPowerOnChanged(ByVal caller As Object, ByVal arg As System.EventArgs)
        ' The whole form turns red while power is off.
        If Engine.ActiveEngine.PowerOn Then
            Me.BackColor = SystemColors.Window
        Else
            Me.BackColor = Color.Red
        End If
    End Sub

    Private Sub StopAll_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopAll_Button.Click
        Try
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
            ' Close runs Closing, which disconnects, and then Closed, which unsubscribes.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
