<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LocsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LocsForm))
        Me.PictureBox = New System.Windows.Forms.PictureBox()
        Me.TrackBar = New System.Windows.Forms.TrackBar()
        Me.LocLabel = New System.Windows.Forms.Label()
        Me.Loc0Button = New System.Windows.Forms.Button()
        Me.Loc1Button = New System.Windows.Forms.Button()
        Me.Loc2Button = New System.Windows.Forms.Button()
        Me.Loc3Button = New System.Windows.Forms.Button()
        Me.Loc4Button = New System.Windows.Forms.Button()
        Me.Loc8Button = New System.Windows.Forms.Button()
        Me.Loc7Button = New System.Windows.Forms.Button()
        Me.Loc6Button = New System.Windows.Forms.Button()
        Me.Loc5Button = New System.Windows.Forms.Button()
        Me.LocStopButton = New System.Windows.Forms.Button()
        Me.LocBackButton = New System.Windows.Forms.Button()
        Me.LocForwButton = New System.Windows.Forms.Button()
        Me.LocSpeed0Button = New System.Windows.Forms.Button()
        Me.LocSpeedLabel = New System.Windows.Forms.Label()
        Me.LocListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ImageList = New System.Windows.Forms.ImageList()
        Me.StopAll_Button = New System.Windows.Forms.Button()
        Me.Go_Button = New System.Windows.Forms.Button()
        Me.Exit_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PictureBox
        '
        Me.PictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox.Location = New System.Drawing.Point(3, 102)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(150, 50)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'TrackBar
        '
        Me.TrackBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar.LargeChange = 8
        Me.TrackBar.Location = New System.Drawing.Point(66, 184)
        Me.TrackBar.Maximum = 28
        Me.TrackBar.Name = "TrackBar"
        Me.TrackBar.Size = New System.Drawing.Size(174, 45)
        Me.TrackBar.TabIndex = 2
        Me.TrackBar.Value = 8
        '
        'LocLabel
        '
        Me.LocLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocLabel.Location = New System.Drawing.Point(159, 102)
        Me.LocLabel.Name = "LocLabel"
        Me.LocLabel.Size = New System.Drawing.Size(81, 50)
        '
        'Loc0Button
        '
        Me.Loc0Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc0Button.Location = New System.Drawing.Point(3, 153)
        Me.Loc0Button.Name = "Loc0Button"
        Me.Loc0Button.Size = New System.Drawing.Size(37, 20)
        Me.Loc0Button.TabIndex = 4
        Me.Loc0Button.Text = "Św"
        '
        'Loc1Button
        '
        Me.Loc1Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc1Button.Location = New System.Drawing.Point(40, 153)
        Me.Loc1Button.Name = "Loc1Button"
        Me.Loc1Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc1Button.TabIndex = 5
        Me.Loc1Button.Text = "1"
        '
        'Loc2Button
        '
        Me.Loc2Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc2Button.Location = New System.Drawing.Point(60, 153)
        Me.Loc2Button.Name = "Loc2Button"
        Me.Loc2Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc2Button.TabIndex = 6
        Me.Loc2Button.Text = "2"
        '
        'Loc3Button
        '
        Me.Loc3Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc3Button.Location = New System.Drawing.Point(80, 153)
        Me.Loc3Button.Name = "Loc3Button"
        Me.Loc3Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc3Button.TabIndex = 7
        Me.Loc3Button.Text = "3"
        '
        'Loc4Button
        '
        Me.Loc4Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc4Button.Location = New System.Drawing.Point(100, 153)
        Me.Loc4Button.Name = "Loc4Button"
        Me.Loc4Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc4Button.TabIndex = 8
        Me.Loc4Button.Text = "4"
        '
        'Loc8Button
        '
        Me.Loc8Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc8Button.Location = New System.Drawing.Point(180, 153)
        Me.Loc8Button.Name = "Loc8Button"
        Me.Loc8Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc8Button.TabIndex = 12
        Me.Loc8Button.Text = "8"
        '
        'Loc7Button
        '
        Me.Loc7Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc7Button.Location = New System.Drawing.Point(160, 153)
        Me.Loc7Button.Name = "Loc7Button"
        Me.Loc7Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc7Button.TabIndex = 11
        Me.Loc7Button.Text = "7"
        '
        'Loc6Button
        '
        Me.Loc6Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc6Button.Location = New System.Drawing.Point(140, 153)
        Me.Loc6Button.Name = "Loc6Button"
        Me.Loc6Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc6Button.TabIndex = 10
        Me.Loc6Button.Text = "6"
        '
        'Loc5Button
        '
        Me.Loc5Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc5Button.Location = New System.Drawing.Point(120, 153)
        Me.Loc5Button.Name = "Loc5Button"
        Me.Loc5Button.Size = New System.Drawing.Size(20, 20)
        Me.Loc5Button.TabIndex = 9
        Me.Loc5Button.Text = "5"
        '
        'LocStopButton
        '
        Me.LocStopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocStopButton.Location = New System.Drawing.Point(200, 153)
        Me.LocStopButton.Name = "LocStopButton"
        Me.LocStopButton.Size = New System.Drawing.Size(37, 20)
        Me.LocStopButton.TabIndex = 13
        Me.LocStopButton.Text = "Stop"
        '
        'LocBackButton
        '
        Me.LocBackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocBackButton.Location = New System.Drawing.Point(3, 179)
        Me.LocBackButton.Name = "LocBackButton"
        Me.LocBackButton.Size = New System.Drawing.Size(20, 20)
        Me.LocBackButton.TabIndex = 14
        Me.LocBackButton.Text = "<"
        '
        'LocForwButton
        '
        Me.LocForwButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocForwButton.BackColor = System.Drawing.Color.Lime
        Me.LocForwButton.Location = New System.Drawing.Point(20, 179)
        Me.LocForwButton.Name = "LocForwButton"
        Me.LocForwButton.Size = New System.Drawing.Size(20, 20)
        Me.LocForwButton.TabIndex = 15
        Me.LocForwButton.Text = ">"
        '
        'LocSpeed0Button
        '
        Me.LocSpeed0Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocSpeed0Button.Location = New System.Drawing.Point(40, 179)
        Me.LocSpeed0Button.Name = "LocSpeed0Button"
        Me.LocSpeed0Button.Size = New System.Drawing.Size(20, 20)
        Me.LocSpeed0Button.TabIndex = 16
        Me.LocSpeed0Button.Text = "0"
        '
        'LocSpeedLabel
        '
        Me.LocSpeedLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocSpeedLabel.Location = New System.Drawing.Point(3, 206)
        Me.LocSpeedLabel.Name = "LocSpeedLabel"
        Me.LocSpeedLabel.Size = New System.Drawing.Size(57, 20)
        Me.LocSpeedLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LocListView
        '
        Me.LocListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Top) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocListView.Columns.Add(Me.ColumnHeader1)
        Me.LocListView.Columns.Add(Me.ColumnHeader2)
        Me.LocListView.Columns.Add(Me.ColumnHeader3)
        Me.LocListView.FullRowSelect = True
        Me.LocListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LocListView.Location = New System.Drawing.Point(3, 3)
        Me.LocListView.Name = "LocListView"
        Me.LocListView.Size = New System.Drawing.Size(237, 93)
        Me.LocListView.TabIndex = 19
        Me.LocListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Nazwa"
        Me.ColumnHeader1.Width = 120
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Adres"
        Me.ColumnHeader2.Width = 40
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Prędkość"
        Me.ColumnHeader3.Width = 100
        '
        'ImageList
        '
        Me.ImageList.Images.Clear()
        Me.ImageList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'StopAll_Button
        '
        Me.StopAll_Button.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopAll_Button.Location = New System.Drawing.Point(3, 231)
        Me.StopAll_Button.Name = "StopAll_Button"
        Me.StopAll_Button.Size = New System.Drawing.Size(115, 30)
        Me.StopAll_Button.TabIndex = 23
        Me.StopAll_Button.Text = "Stop all"
        '
        'Go_Button
        '
        Me.Go_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Go_Button.Location = New System.Drawing.Point(124, 231)
        Me.Go_Button.Name = "Go_Button"
        Me.Go_Button.Size = New System.Drawing.Size(50, 30)
        Me.Go_Button.TabIndex = 24
        Me.Go_Button.Text = "GO"
        '
        'Exit_Button
        '
        Me.Exit_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Exit_Button.Location = New System.Drawing.Point(180, 231)
        Me.Exit_Button.Name = "Exit_Button"
        Me.Exit_Button.Size = New System.Drawing.Size(50, 30)
        Me.Exit_Button.TabIndex = 25
        Me.Exit_Button.Text = "Exit"
        '
        'LocsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 264)
        Me.Controls.Add(Me.Exit_Button)
        Me.Controls.Add(Me.Go_Button)
        Me.Controls.Add(Me.StopAll_Button)
        Me.Controls.Add(Me.LocListView)
        Me.Controls.Add(Me.LocSpeedLabel)
        Me.Controls.Add(Me.LocSpeed0Button)
        Me.Controls.Add(Me.LocForwButton)
        Me.Controls.Add(Me.LocBackButton)
        Me.Controls.Add(Me.LocStopButton)
        Me.Controls.Add(Me.Loc8Button)
        Me.Controls.Add(Me.Loc7Button)
        Me.Controls.Add(Me.Loc6Button)
        Me.Controls.Add(Me.Loc5Button)
        Me.Controls.Add(Me.Loc4Button)
        Me.Controls.Add(Me.Loc3Button)
        Me.Controls.Add(Me.Loc2Button)
        Me.Controls.Add(Me.Loc1Button)
        Me.Controls.Add(Me.Loc0Button)
        Me.Controls.Add(Me.LocLabel)
        Me.Controls.Add(Me.TrackBar)
        Me.Controls.Add(Me.PictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "LocsForm"
        Me.Text = "PeltaDex"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents TrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents LocLabel As System.Windows.Forms.Label
    Friend WithEvents Loc0Button As System.Windows.Forms.Button
    Friend WithEvents Loc1Button As System.Windows.Forms.Button
    Friend WithEvents Loc2Button As System.Windows.Forms.Button
    Friend WithEvents Loc3Button As System.Windows.Forms.Button
    Friend WithEvents Loc4Button As System.Windows.Forms.Button
    Friend WithEvents Loc8Button As System.Windows.Forms.Button
    Friend WithEvents Loc7Button As System.Windows.Forms.Button
    Friend WithEvents Loc6Button As System.Windows.Forms.Button
    Friend WithEvents Loc5Button As System.Windows.Forms.Button
    Friend WithEvents LocStopButton As System.Windows.Forms.Button
    Friend WithEvents LocBackButton As System.Windows.Forms.Button
    Friend WithEvents LocForwButton As System.Windows.Forms.Button
    Friend WithEvents LocSpeed0Button As System.Windows.Forms.Button
    Friend WithEvents LocSpeedLabel As System.Windows.Forms.Label
    Friend WithEvents LocListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents StopAll_Button As System.Windows.Forms.Button
    Friend WithEvents Go_Button As System.Windows.Forms.Button
    Friend WithEvents Exit_Button As System.Windows.Forms.Button

End Class
