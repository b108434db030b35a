''' <summary>
''' The startup form loads the saved configuration into the shared Engine, binds its profiles to a
''' list box and shows the selected profile's fields for editing. Each edited control writes back to
''' the selected profile when it is validated, and selecting a profile also sets
''' Engine.ActiveEngine.CurrentProfile. The connect step checks that profile, saves the
''' configuration, connects, opens LocsForm2 or LocsForm and hides itself. m_DontCloseApp links that
''' hand-off to the close handler, which otherwise disconnects and exits.
''' </summary>
Public Class StartForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Set only after the next form has been shown in ConnectButton_Click, so that StartForm_Closed
    ''' keeps the connection and the application running.
    ''' </summary>
    Private m_DontCloseApp As Boolean

    Shared Sub Main()
        ' StartForm here is the form's default instance, and the message loop ends when that form
        ' closes, not when it is hidden.
        Application.Run(StartForm)
    End Sub

#Region " Form behaviour "

    'When starting app is closing, because it starts second form, which covers StartForm.
    'Closing or deactivating is called then. But in such situation, nothing should be done.
    Private Sub StartForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Saving comes before the flag check, so profile edits are kept whether or not a
        ' connection was handed off.
        Engine.ActiveEngine.SaveConfiguration()
        ' With no hand-off the connection is dropped and the whole application ends.
        If Not m_DontCloseApp Then
            Engine.ActiveEngine.Disconnect()
            Application.Exit()
        End If

        Engine.ActiveForm = Nothing
    End Sub

    Private Sub StartForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Engine.ActiveForm = Me
    End Sub

    Private Sub StartForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Clears the reference only if it still points here, so it never removes one another form
        ' has already set.
        If Engine.ActiveForm Is Me Then
            Engine.ActiveForm = Nothing
        End If
    End Sub

    Private Sub StartForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim eng As Engine
        eng = Engine.ActiveEngine

        ' A load error is only reported, and the form goes on with whatever profiles the engine
        ' already holds.
        Try
            If Engine.IsConfFilePresent() Then
                eng.LoadConfiguration()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Loading configuration")
        End Try

        Engine.ActiveForm = Me

        ' Binding the list raises SelectedIndexChanged, which writes the selection into
        ' Engine.ActiveEngine.CurrentProfile, so the loaded current profile is taken first.
        Dim prof As CfgProfile = eng.CurrentProfile
        ProfilesListBox.DataSource = eng.Profiles
        ProfilesListBox.SelectedItem = prof
    End Sub

#End Region

#Region " Profiles "

    Private Sub ProfilesListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfilesListBox.SelectedIndexChanged
        ' The item is Nothing when the list is empty or nothing is selected; the fields are then
        ' cleared and the check box defaults to checked.
        Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
        Engine.ActiveEngine.CurrentProfile = prof
        If Not prof Is Nothing Then
            NameTextBox.Text = prof.Name
            ServerTextBox.Text = prof.ServerAddress
            PortTextBox.Text = CStr(prof.ServerPort)
            GLTextBox.Text = CStr(prof.BusNumber_GL)
            BigButtons_CheckBox.Checked = (prof.UIForm = CfgProfile.UIForms.Form_BigButtons)
        Else
            NameTextBox.Text = ""
            ServerTextBox.Text = ""
            PortTextBox.Text = ""
            GLTextBox.Text = ""
            BigButtons_CheckBox.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' This handler and the four below write a control back only after focus leaves it. Any
    ''' conversion error is caught and shown, and the profile keeps its old value.
    ''' </summary>
    Private Sub BigButtons_CheckBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BigButtons_CheckBox.Validated
        Try
            Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
            If Not prof Is Nothing Then
                If (BigButtons_CheckBox.Checked) Then
                    prof.UIForm = CfgProfile.UIForms.Form_BigButtons
                Else
                    prof.UIForm = CfgProfile.UIForms.Form_List
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub NameTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameTextBox.Validated
        Try
            Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
            If Not prof Is Nothing Then
                prof.Name = NameTextBox.Text
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ServerTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServerTextBox.Validated
        Try
            Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
            If Not prof Is Nothing Then
                prof.ServerAddress = ServerTextBox.Text
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub PortTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortTextBox.Validated
        Try
            Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
            If Not prof Is Nothing Then
                ' CInt throws on empty or non-numeric text such as "80a", so the port is left
                ' unchanged and the message is shown.
                prof.ServerPort = CInt(PortTextBox.Text)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub GLTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles GLTextBox.Validated
        Try
            Dim prof As CfgProfile = CType(ProfilesListBox.SelectedItem, CfgProfile)
            If Not prof Is Nothing Then
                prof.BusNumber_GL = CInt(GLTextBox.Text)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

    Private Sub ConnectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Dim eng As Engine
        eng = Engine.ActiveEngine

        'Check profile and save.
        Try
            Dim prof As CfgProfile

            If eng.CurrentProfile Is Nothing Then
                Throw New ApplicationException("No current profile. Create new or select existing.")
            End If
            prof = eng.CurrentProfile

            ' A missing name or server address switches to the second tab and focuses the empty
            ' box. It then returns before saving or connecting.
            If (prof.Name Is Nothing) OrElse (prof.Name.Length = 0) Then
                TabControl1.SelectedIndex = 1
                NameTextBox.Focus()
                MessageBox.Show("Type in profile name.")
                Return
            End If
            If prof.ServerAddress Is Nothing OrElse prof.ServerAddress.Length = 0 Then
                TabControl1.SelectedIndex = 1
                ServerTextBox.Focus()
                MessageBox.Show("Type in server address.")
                Return
            End If

            prof = Nothing
            ' Saving before connecting keeps the edits even if the connection attempt fails.
            eng.SaveConfiguration()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        'Connect.
        Try
            Try
                ' The Finally below resets this caption whether the connection succeeds or fails.
                ConnectButton.Text = "Connecting..."
                eng.Connect()
                ConnectButton.Text = "Connected - wait..."

                Dim locsFrm As Form
                ' The form is picked from the check box's current state, which validation keeps in
                ' step with prof.UIForm.
                If BigButtons_CheckBox.Checked Then
                    locsFrm = New LocsForm2()
                Else
                    locsFrm = New LocsForm()
                End If
                locsFrm.Show()
                ' Hide does not close this form, so the flag must be set before any later close
                ' reaches StartForm_Closed.
                m_DontCloseApp = True
                Me.Hide()
            Finally
                ConnectButton.Text = "Start connecting..."
            End Try
        Catch ex As Exception
            ' A failure while connecting or opening the next form triggers a disconnect. A
            ' disconnect error is shown first, then the original message.
            Try
                eng.Disconnect()
            Catch ex2 As Exception
                MessageBox.Show(ex2.Message)
            End Try
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub MenuItem_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Exit.Click
        ' Application.Exit raises no Closed event, so closing the form is what saves the configuration.
        Me.Close()
    End Sub

    Private Sub MenuItem_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Start.Click
        ' The click handler ignores its arguments, so Nothing is passed for both.
        Me.ConnectButton_Click(Nothing, Nothing)
    End Sub
End Class
