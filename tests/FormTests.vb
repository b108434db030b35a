''' <summary>
''' The program's windows, shown under Xvfb, against the stand-in server. Paths that show a
''' MessageBox are tested below the forms, since it would block the run.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly srv As Stubs.SrcpServer = StartServer()

    Public Sub New()
        IO.File.Delete(Engine.GetConfigurationFileName())
        FreshEngine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied first because closing a form removes it from that collection while
        ' it is being walked. Setting the My.Forms default StartForm to Nothing disposes it, so
        ' the next test gets a new one.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If TypeOf f Is LocsForm OrElse TypeOf f Is LocsForm2 Then f.Close()
        Next
        Global.PeltaDex.My.MyProject.Forms.StartForm = Nothing
        Engine.ActiveEngine.Disconnect()
        Engine.ActiveForm = Nothing
        srv.Stop()
    End Sub

    ''' <summary>
    ''' The profiles window as Sub Main shows it.
    ''' </summary>
    Private Shared Function ShowStartForm() As StartForm
        ' Engine.ActiveForm is set so the info thread's posts have a shown form to go through.
        Dim sf As StartForm = Global.PeltaDex.My.MyProject.Forms.StartForm
        sf.Show()
        Engine.ActiveForm = sf
        Return sf
    End Function

    ''' <summary>
    ''' Types the server into the selected profile, sets Big Buttons and connects, as a user does.
    ''' </summary>
    Private Shared Function OpenLocWindow(ByVal bigButtons As Boolean) As Form
        Dim sf As StartForm = ShowStartForm()
        ' The server fields are on the second tab. ValidateChildren commits their text into the
        ' selected profile, as test ParameterEditsAreStoredInTheSelectedProfile shows. The Big
        ' Buttons check box and the Connect button are on the first tab.
        sf.TabControl1.SelectedIndex = 1
        sf.ServerTextBox.Text = "127.0.0.1"
        sf.PortTextBox.Text = CStr(ServerPort)
        sf.GLTextBox.Text = "1"
        sf.ValidateChildren()
        sf.TabControl1.SelectedIndex = 0
        sf.BigButtons_CheckBox.Checked = bigButtons
        sf.ConnectButton.PerformClick()
        ' Exactly one loc window may be open. Its type depends on the Big Buttons check box, and
        ' it becomes ActiveForm in place of the hidden profiles window.
        Dim f As Form = Application.OpenForms.Cast(Of Form)().Single(Function(x) TypeOf x Is LocsForm OrElse TypeOf x Is LocsForm2)
        Engine.ActiveForm = f
        Assert.True(WaitFor(Function() Engine.ActiveEngine.Locs.Count = 2))
        Return f
    End Function

    ''' <summary>
    ''' A key that reaches a focused button, as the message loop hands it on.
    ''' </summary>
    Private Shared Sub PressKey(ByVal c As Control, ByVal key As Keys)
        ' &H100 is WM_KEYDOWN. PreProcessMessage takes the key through the same control and form
        ' key handling as the message loop, so arrow keys reach the form's handlers.
        Dim m As Message = Message.Create(c.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        c.PreProcessMessage(m)
    End Sub

    <Fact>
    Public Sub TheProfilesWindowShowsTheFilesProfilesAndCurrentOneAndTheSelectedOneBecomesCurrent()
        Dim eng As New Engine()
        eng.Profiles(1).ServerAddress = "layout-pc"
        eng.CurrentProfile = eng.Profiles(1)
        eng.SaveConfiguration()
        Dim sf As StartForm = ShowStartForm()
        Assert.Equal({"VelvatorKolejka", "DDW serwer"}, sf.ProfilesListBox.Items.Cast(Of CfgProfile)().Select(Function(p) p.Name))
        Assert.Equal(1, sf.ProfilesListBox.SelectedIndex)
        Assert.Same(Engine.ActiveEngine.Profiles(1), Engine.ActiveEngine.CurrentProfile)
        ' The saved file makes profile 1 current and selected. Its port 12345 and bus 3 are that
        ' profile's defaults, since only the server address was changed.
        Assert.Equal("DDW serwer layout-pc 12345 3", String.Join(" ", sf.NameTextBox.Text, sf.ServerTextBox.Text, sf.PortTextBox.Text, sf.GLTextBox.Text))
        sf.ProfilesListBox.SelectedIndex = 0
        ' Selecting a row makes its profile current at once, with no further action.
        Assert.Same(Engine.ActiveEngine.Profiles(0), Engine.ActiveEngine.CurrentProfile)
        Assert.Equal("VelvatorKolejka", sf.NameTextBox.Text)
    End Sub

    <Fact>
    Public Sub ParameterEditsAreStoredInTheSelectedProfile()
        Dim sf As StartForm = ShowStartForm()
        sf.TabControl1.SelectedIndex = 1
        sf.NameTextBox.Text = "Layout"
        sf.ServerTextBox.Text = "layout-pc"
        sf.PortTextBox.Text = "4303"
        sf.GLTextBox.Text = "2"
        sf.ValidateChildren()
        sf.TabControl1.SelectedIndex = 0
        sf.BigButtons_CheckBox.Checked = False
        ' A second ValidateChildren commits the cleared check box, which stores Form_List in the
        ' profile.
        sf.ValidateChildren()
        Dim p As CfgProfile = Engine.ActiveEngine.CurrentProfile
        Assert.Equal("Layout layout-pc 4303 2 Form_List", String.Join(" ", p.Name, p.ServerAddress, p.ServerPort, p.BusNumber_GL, p.UIForm))
    End Sub

    <Fact>
    Public Sub ConnectOpensTheWindowThatBigButtonsChooses()
        Dim f As Form = OpenLocWindow(True)
        Assert.IsType(Of LocsForm2)(f)
        ' The profiles window is hidden while a loc window is open.
        Assert.False(Global.PeltaDex.My.MyProject.Forms.StartForm.Visible)
        f.Close()
        f = OpenLocWindow(False)
        Assert.IsType(Of LocsForm)(f)
        Assert.Equal(2, CType(f, LocsForm).LocListView.Items.Count)
    End Sub

    <Fact>
    Public Sub ExitClosesTheLocWindowDisconnectsAndShowsTheProfilesAgain()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        f.Exit_Button.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal(Engine.ConnectStatuses.Disconnected, Engine.ActiveEngine.ConnectStatus)
        Assert.True(Global.PeltaDex.My.MyProject.Forms.StartForm.Visible)
        ' Pumps for 300 ms so the ended info thread's posts are handled before Dispose.
        WaitFor(Function() False, 300)
    End Sub

    <Fact>
    Public Sub MenuExitSavesTheConfiguration()
        Dim sf As StartForm = ShowStartForm()
        sf.ProfilesListBox.SelectedIndex = 1
        ' Exit saves the configuration with profile 1 selected, and a new engine reads it back
        ' from the file.
        sf.MenuItem_Exit.PerformClick()
        Assert.True(sf.IsDisposed)
        Dim loaded As New Engine()
        loaded.LoadConfiguration()
        Assert.Equal("DDW serwer", loaded.CurrentProfile.Name)
    End Sub

    <Fact>
    Public Sub WithNoWindowActiveTheProfilesWindowTakesTheServersChanges()
        ShowStartForm()
        Using host As New Form()
            Connected(host)
            ' With no ActiveForm set, the loc update still has to arrive, carried through the
            ' profiles window shown above.
            Engine.ActiveForm = Nothing
            ServerSide(srv, "SET 1 GL 5 1 6 28 0 0 0 0 0")
            Assert.True(WaitFor(Function() FindLoc(5).Speed = 6))
        End Using
    End Sub

    <Fact>
    Public Sub TheBigButtonsDriveTheShownLoc()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        ' Loc 3 is the shown loc. The two speed buttons together leave V at 7 in drivemode 1.
        f.SpeedUp2_Button.PerformClick()
        f.SpeedDown_Button.PerformClick()
        Assert.Equal("1 7 28 0 0 0 0 0", srv.Locs(3))
        f.LocBackButton.PerformClick()
        Assert.Equal("0 7 28 0 0 0 0 0", srv.Locs(3))
        f.LocStopButton.PerformClick()
        ' Back sets drivemode 0, and the first Stop press sets drivemode 2.
        Assert.Equal("2 7 28 0 0 0 0 0", srv.Locs(3))
        f.LocStopButton.PerformClick()
        f.LocSpeed0Button.PerformClick()
        ' The second Stop press and Speed0 leave the loc backward at V 0.
        Assert.Equal("0 0 28 0 0 0 0 0", srv.Locs(3))
    End Sub

    <Fact>
    Public Sub AFunctionButtonTogglesItsFunctionAtTheServer()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        f.Loc1Button.PerformClick()
        Assert.Equal("1 0 28 0 1 0 0 0", srv.Locs(3))
        ' Loc1Button toggles f1, the fifth number. Red shows it on and yellow shows it off.
        Assert.Equal(Color.Red, f.Loc1Button.BackColor)
        f.Loc1Button.PerformClick()
        Assert.Equal("1 0 28 0 0 0 0 0", srv.Locs(3))
        Assert.Equal(Color.Yellow, f.Loc1Button.BackColor)
        ' Loc 3's line carries only f0 to f4, so there is no f5 for this button to drive.
        Assert.False(f.Loc5Button.Enabled)
    End Sub

    <Fact>
    Public Sub StopAllAndGoSwitchThePowerAndTheWindowsColour()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        f.Go_Button.PerformClick()
        Assert.True(srv.PowerOn)
        ' The colour follows the power state reported back over the info channel, not the click,
        ' so it is awaited.
        Assert.True(WaitFor(Function() f.BackColor = SystemColors.Window))
        f.StopAll_Button.PerformClick()
        Assert.False(srv.PowerOn)
        Assert.True(WaitFor(Function() f.BackColor = Color.Red))
    End Sub

    <Fact>
    Public Sub TheShownLocsPictureComesFromTheServer()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        Assert.True(WaitFor(Function() f.PictureBox.Image IsNot Nothing))
        ' The picture is requested at the PictureBox's size and arrives asynchronously.
        Assert.Equal(f.PictureBox.Size, f.PictureBox.Image.Size)
    End Sub

    <Fact>
    Public Sub RightThenUpShowTheNextLocAndRaiseItsSpeed()
        Dim f As LocsForm2 = CType(OpenLocWindow(True), LocsForm2)
        ' Right moves from loc 3 to the next loc, 5. Up then raises that loc's V from 0 to 1.
        PressKey(f.Loc0Button, Keys.Right)
        Assert.Equal("5", f.Address_Label.Text)
        PressKey(f.Loc0Button, Keys.Up)
        Assert.Equal("1 1 28 0 0 0 0 0", srv.Locs(5))
    End Sub

    <Fact>
    Public Sub DownSelectsTheNextRowAndRightRaisesItsSpeed()
        Dim f As LocsForm = CType(OpenLocWindow(False), LocsForm)
        PressKey(f.Go_Button, Keys.Down)
        ' In the list window, Down selects the row of loc 5, and the label shows its name and
        ' address.
        Assert.Equal("Loc 5 (5)", f.LocLabel.Text)
        PressKey(f.Go_Button, Keys.Right)
        Assert.Equal("1 1 28 0 0 0 0 0", srv.Locs(5))
    End Sub

End Class
