<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LocsForm2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LocsForm2))
        Me.PictureBox = New System.Windows.Forms.PictureBox()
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
        Me.ImageList = New System.Windows.Forms.ImageList()
        Me.StopAll_Button = New System.Windows.Forms.Button()
        Me.Go_Button = New System.Windows.Forms.Button()
        Me.Exit_Button = New System.Windows.Forms.Button()
        Me.LocPrev_Button = New System.Windows.Forms.Button()
        Me.LocNext_Button = New System.Windows.Forms.Button()
        Me.Address_Label = New System.Windows.Forms.Label()
        Me.Name_Label = New System.Windows.Forms.Label()
        Me.SpeedDown_Button = New System.Windows.Forms.Button()
        Me.SpeedUp_Button = New System.Windows.Forms.Button()
        Me.SpeedDown2_Button = New System.Windows.Forms.Button()
        Me.SpeedUp2_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(46, 3)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(150, 50)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Loc0Button
        '
        Me.Loc0Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc0Button.Location = New System.Drawing.Point(81, 56)
        Me.Loc0Button.Name = "Loc0Button"
        Me.Loc0Button.Size = New System.Drawing.Size(78, 28)
        Me.Loc0Button.TabIndex = 4
        Me.Loc0Button.Text = "Lights"
        '
        'Loc1Button
        '
        Me.Loc1Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc1Button.Location = New System.Drawing.Point(19, 159)
        Me.Loc1Button.Name = "Loc1Button"
        Me.Loc1Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc1Button.TabIndex = 5
        Me.Loc1Button.Text = "1"
        '
        'Loc2Button
        '
        Me.Loc2Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc2Button.Location = New System.Drawing.Point(75, 159)
        Me.Loc2Button.Name = "Loc2Button"
        Me.Loc2Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc2Button.TabIndex = 6
        Me.Loc2Button.Text = "2"
        '
        'Loc3Button
        '
        Me.Loc3Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc3Button.Location = New System.Drawing.Point(131, 159)
        Me.Loc3Button.Name = "Loc3Button"
        Me.Loc3Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc3Button.TabIndex = 7
        Me.Loc3Button.Text = "3"
        '
        'Loc4Button
        '
        Me.Loc4Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc4Button.Location = New System.Drawing.Point(187, 159)
        Me.Loc4Button.Name = "Loc4Button"
        Me.Loc4Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc4Button.TabIndex = 8
        Me.Loc4Button.Text = "4"
        '
        'Loc8Button
        '
        Me.Loc8Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc8Button.Location = New System.Drawing.Point(187, 195)
        Me.Loc8Button.Name = "Loc8Button"
        Me.Loc8Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc8Button.TabIndex = 12
        Me.Loc8Button.Text = "8"
        '
        'Loc7Button
        '
        Me.Loc7Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc7Button.Location = New System.Drawing.Point(131, 195)
        Me.Loc7Button.Name = "Loc7Button"
        Me.Loc7Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc7Button.TabIndex = 11
        Me.Loc7Button.Text = "7"
        '
        'Loc6Button
        '
        Me.Loc6Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc6Button.Location = New System.Drawing.Point(75, 195)
        Me.Loc6Button.Name = "Loc6Button"
        Me.Loc6Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc6Button.TabIndex = 10
        Me.Loc6Button.Text = "6"
        '
        'Loc5Button
        '
        Me.Loc5Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Loc5Button.Location = New System.Drawing.Point(19, 195)
        Me.Loc5Button.Name = "Loc5Button"
        Me.Loc5Button.Size = New System.Drawing.Size(50, 30)
        Me.Loc5Button.TabIndex = 9
        Me.Loc5Button.Text = "5"
        '
        'LocStopButton
        '
        Me.LocStopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocStopButton.Location = New System.Drawing.Point(81, 87)
        Me.LocStopButton.Name = "LocStopButton"
        Me.LocStopButton.Size = New System.Drawing.Size(78, 30)
        Me.LocStopButton.TabIndex = 13
        Me.LocStopButton.Text = "Stop"
        '
        'LocBackButton
        '
        Me.LocBackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocBackButton.Location = New System.Drawing.Point(3, 86)
        Me.LocBackButton.Name = "LocBackButton"
        Me.LocBackButton.Size = New System.Drawing.Size(72, 30)
        Me.LocBackButton.TabIndex = 14
        Me.LocBackButton.Text = "<"
        '
        'LocForwButton
        '
        Me.LocForwButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocForwButton.BackColor = System.Drawing.Color.Lime
        Me.LocForwButton.Location = New System.Drawing.Point(165, 86)
        Me.LocForwButton.Name = "LocForwButton"
        Me.LocForwButton.Size = New System.Drawing.Size(72, 30)
        Me.LocForwButton.TabIndex = 15
        Me.LocForwButton.Text = ">"
        '
        'LocSpeed0Button
        '
        Me.LocSpeed0Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LocSpeed0Button.BackColor = System.Drawing.Color.White
        Me.LocSpeed0Button.Location = New System.Drawing.Point(81, 123)
        Me.LocSpeed0Button.Name = "LocSpeed0Button"
        Me.LocSpeed0Button.Size = New System.Drawing.Size(78, 30)
        Me.LocSpeed0Button.TabIndex = 16
        Me.LocSpeed0Button.Text = "0"
        '
        'ImageList
        '
        Me.ImageList.Images.Clear()
        Me.ImageList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'StopAll_Button
        '
        Me.StopAll_Button.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopAll_Button.Location = New System.Drawing.Point(3, 231)
        Me.StopAll_Button.Name = "StopAll_Button"
        Me.StopAll_Button.Size = New System.Drawing.Size(122, 30)
        Me.StopAll_Button.TabIndex = 23
        Me.StopAll_Button.Text = "Stop all"
        '
        'Go_Button
        '
        Me.Go_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Go_Button.BackColor = System.Drawing.Color.White
        Me.Go_Button.Location = New System.Drawing.Point(131, 231)
        Me.Go_Button.Name = "Go_Button"
        Me.Go_Button.Size = New System.Drawing.Size(50, 30)
        Me.Go_Button.TabIndex = 24
        Me.Go_Button.Text = "GO"
        '
        'Exit_Button
        '
        Me.Exit_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Exit_Button.BackColor = System.Drawing.Color.White
        Me.Exit_Button.Location = New System.Drawing.Point(187, 231)
        Me.Exit_Button.Name = "Exit_Button"
        Me.Exit_Button.Size = New System.Drawing.Size(50, 30)
        Me.Exit_Button.TabIndex = 25
        Me.Exit_Button.Text = "Exit"
        '
        'LocPrev_Button
        '
        Me.LocPrev_Button.Location = New System.Drawing.Point(3, 3)
        Me.LocPrev_Button.Name = "LocPrev_Button"
        Me.LocPrev_Button.Size = New System.Drawing.Size(40, 50)
        Me.LocPrev_Button.TabIndex = 29
        Me.LocPrev_Button.Text = "<"
        '
        'LocNext_Button
        '
        Me.LocNext_Button.Location = New System.Drawing.Point(200, 3)
        Me.LocNext_Button.Name = "LocNext_Button"
        Me.LocNext_Button.Size = New System.Drawing.Size(40, 50)
        Me.LocNext_Button.TabIndex = 30
        Me.LocNext_Button.Text = ">"
        '
        'Address_Label
        '
        Me.Address_Label.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.Address_Label.Location = New System.Drawing.Point(3, 56)
        Me.Address_Label.Name = "Address_Label"
        Me.Address_Label.Size = New System.Drawing.Size(72, 25)
        Me.Address_Label.Text = "3"
        Me.Address_Label.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Name_Label
        '
        Me.Name_Label.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.Name_Label.Location = New System.Drawing.Point(165, 56)
        Me.Name_Label.Name = "Name_Label"
        Me.Name_Label.Size = New System.Drawing.Size(72, 25)
        Me.Name_Label.Text = "-"
        '
        'SpeedDown_Button
        '
        Me.SpeedDown_Button.Location = New System.Drawing.Point(40, 123)
        Me.SpeedDown_Button.Name = "SpeedDown_Button"
        Me.SpeedDown_Button.Size = New System.Drawing.Size(35, 30)
        Me.SpeedDown_Button.TabIndex = 34
        Me.SpeedDown_Button.Text = "<"
        '
        'SpeedUp_Button
        '
        Me.SpeedUp_Button.Location = New System.Drawing.Point(165, 122)
        Me.SpeedUp_Button.Name = "SpeedUp_Button"
        Me.SpeedUp_Button.Size = New System.Drawing.Size(35, 30)
        Me.SpeedUp_Button.TabIndex = 35
        Me.SpeedUp_Button.Text = ">"
        '
        'SpeedDown2_Button
        '
        Me.SpeedDown2_Button.Location = New System.Drawing.Point(3, 123)
        Me.SpeedDown2_Button.Name = "SpeedDown2_Button"
        Me.SpeedDown2_Button.Size = New System.Drawing.Size(35, 30)
        Me.SpeedDown2_Button.TabIndex = 39
        Me.SpeedDown2_Button.Text = "<<"
        '
        'SpeedUp2_Button
        '
        Me.SpeedUp2_Button.Location = New System.Drawing.Point(202, 122)
        Me.SpeedUp2_Button.Name = "SpeedUp2_Button"
        Me.SpeedUp2_Button.Size = New System.Drawing.Size(35, 30)
        Me.SpeedUp2_Button.TabIndex = 40
        Me.SpeedUp2_Button.Text = ">>"
        '
        'LocsForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 264)
        Me.Controls.Add(Me.SpeedUp2_Button)
        Me.Controls.Add(Me.SpeedDown2_Button)
        Me.Controls.Add(Me.SpeedUp_Button)
        Me.Controls.Add(Me.SpeedDown_Button)
        Me.Controls.Add(Me.Name_Label)
        Me.Controls.Add(Me.Address_Label)
        Me.Controls.Add(Me.LocNext_Button)
        Me.Controls.Add(Me.LocPrev_Button)
        Me.Controls.Add(Me.Exit_Button)
        Me.Controls.Add(Me.Go_Button)
        Me.Controls.Add(Me.StopAll_Button)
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
        Me.Controls.Add(Me.PictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "LocsForm2"
        Me.Text = "PeltaDex"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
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
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents StopAll_Button As System.Windows.Forms.Button
    Friend WithEvents Go_Button As System.Windows.Forms.Button
    Friend WithEvents Exit_Button As System.Windows.Forms.Button
    Friend WithEvents LocPrev_Button As System.Windows.Forms.Button
    Friend WithEvents LocNext_Button As System.Windows.Forms.Button
    Friend WithEvents Address_Label As System.Windows.Forms.Label
    Friend WithEvents Name_Label As System.Windows.Forms.Label
    Friend WithEvents SpeedDown_Button As System.Windows.Forms.Button
    Friend WithEvents SpeedUp_Button As System.Windows.Forms.Button
    Friend WithEvents SpeedDown2_Button As System.Windows.Forms.Button
    Friend WithEvents SpeedUp2_Button As System.Windows.Forms.Button
End Class
