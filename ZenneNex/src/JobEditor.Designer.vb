Partial Class JobEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents TimeBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionsBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents JobNameBox As System.Windows.Forms.TextBox
    Friend WithEvents FrequencyBox As System.Windows.Forms.ComboBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Last_Run_box As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DayOfWeekLabel As System.Windows.Forms.Label
    Friend WithEvents DayBox As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents KeepValueBox As System.Windows.Forms.TextBox
    Friend WithEvents KeepTypeBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DeletionPolicyBox As System.Windows.Forms.ComboBox
    Friend WithEvents OnHoldBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MyHelpButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(JobEditor))
        Me.TimeBox = New System.Windows.Forms.TextBox
        Me.OptionsBox = New System.Windows.Forms.TextBox
        Me.SaveButton = New System.Windows.Forms.Button
        Me.JobNameBox = New System.Windows.Forms.TextBox
        Me.FrequencyBox = New System.Windows.Forms.ComboBox
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Last_Run_box = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.DeletionPolicyBox = New System.Windows.Forms.ComboBox
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.DayOfWeekLabel = New System.Windows.Forms.Label
        Me.DayBox = New System.Windows.Forms.ComboBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.KeepValueBox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.KeepTypeBox = New System.Windows.Forms.ComboBox
        Me.OnHoldBox = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MyHelpButton = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimeBox
        '
        Me.TimeBox.Location = New System.Drawing.Point(280, 176)
        Me.TimeBox.MaxLength = 5
        Me.TimeBox.Name = "TimeBox"
        Me.TimeBox.Size = New System.Drawing.Size(56, 20)
        Me.TimeBox.TabIndex = 11
        Me.TimeBox.Text = ""
        Me.ToolTip1.SetToolTip(Me.TimeBox, "Time of day to start the job, format as hh:mm (24 hour format)")
        Me.TimeBox.WordWrap = False
        '
        'OptionsBox
        '
        Me.OptionsBox.Location = New System.Drawing.Point(80, 200)
        Me.OptionsBox.Name = "OptionsBox"
        Me.OptionsBox.Size = New System.Drawing.Size(272, 20)
        Me.OptionsBox.TabIndex = 6
        Me.OptionsBox.Text = ""
        Me.ToolTip1.SetToolTip(Me.OptionsBox, "additional command line options to pass to NTbackup when running this job")
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(368, 320)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(48, 24)
        Me.SaveButton.TabIndex = 10
        Me.SaveButton.Text = "Ok"
        '
        'JobNameBox
        '
        Me.JobNameBox.Location = New System.Drawing.Point(8, 24)
        Me.JobNameBox.MaxLength = 32
        Me.JobNameBox.Name = "JobNameBox"
        Me.JobNameBox.Size = New System.Drawing.Size(272, 20)
        Me.JobNameBox.TabIndex = 0
        Me.JobNameBox.TabStop = False
        Me.JobNameBox.Text = ""
        Me.ToolTip1.SetToolTip(Me.JobNameBox, "Select a meaningful name for this job. NB the name is also used for the selectio" & _
                "ns filename and also as a folder name to hold backups in the backup output folder" & _
                "")
        Me.JobNameBox.WordWrap = False
        '
        'FrequencyBox
        '
        Me.FrequencyBox.Location = New System.Drawing.Point(80, 152)
        Me.FrequencyBox.Name = "FrequencyBox"
        Me.FrequencyBox.Size = New System.Drawing.Size(112, 21)
        Me.FrequencyBox.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.FrequencyBox, "How regularly this backup job should run")
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(312, 320)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(48, 24)
        Me.Cancel_Button.TabIndex = 9
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(216, 176)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Time of day"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 152)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 18)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Frequency"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(32, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 18)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Options"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(280, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Job Name"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Last_Run_box
        '
        Me.Last_Run_box.Location = New System.Drawing.Point(304, 24)
        Me.Last_Run_box.Name = "Last_Run_box"
        Me.Last_Run_box.ReadOnly = True
        Me.Last_Run_box.Size = New System.Drawing.Size(112, 20)
        Me.Last_Run_box.TabIndex = 11
        Me.Last_Run_box.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(304, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Last time job ran"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DeletionPolicyBox
        '
        Me.DeletionPolicyBox.Location = New System.Drawing.Point(112, 16)
        Me.DeletionPolicyBox.Name = "DeletionPolicyBox"
        Me.DeletionPolicyBox.Size = New System.Drawing.Size(288, 21)
        Me.DeletionPolicyBox.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.DeletionPolicyBox, "Select a file deletion policy that determines whether and how files in the output" & _
                " directory need to be deleted before each backup to make space for the new backup" & _
                "")
        '
        'DescriptionBox
        '
        Me.DescriptionBox.AcceptsReturn = True
        Me.DescriptionBox.AutoSize = False
        Me.DescriptionBox.Location = New System.Drawing.Point(8, 64)
        Me.DescriptionBox.Multiline = True
        Me.DescriptionBox.Name = "DescriptionBox"
        Me.DescriptionBox.Size = New System.Drawing.Size(408, 72)
        Me.DescriptionBox.TabIndex = 1
        Me.DescriptionBox.Text = ""
        Me.ToolTip1.SetToolTip(Me.DescriptionBox, "Enter a description for this backup job")
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(8, 48)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(100, 16)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Description"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DayOfWeekLabel
        '
        Me.DayOfWeekLabel.Location = New System.Drawing.Point(16, 176)
        Me.DayOfWeekLabel.Name = "DayOfWeekLabel"
        Me.DayOfWeekLabel.Size = New System.Drawing.Size(64, 18)
        Me.DayOfWeekLabel.TabIndex = 0
        Me.DayOfWeekLabel.Text = "Day"
        Me.DayOfWeekLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DayBox
        '
        Me.DayBox.Location = New System.Drawing.Point(80, 176)
        Me.DayBox.Name = "DayBox"
        Me.DayBox.Size = New System.Drawing.Size(64, 21)
        Me.DayBox.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.DayBox, "What day of the week or month this job should run (different meaning depending on" & _
                " frequency selection)")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.DeletionPolicyBox)
        Me.GroupBox1.Controls.Add(Me.KeepValueBox)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.KeepTypeBox)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 232)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(408, 72)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Old backup deletion"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(72, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(40, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Policy"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'KeepValueBox
        '
        Me.KeepValueBox.Location = New System.Drawing.Point(112, 40)
        Me.KeepValueBox.Name = "KeepValueBox"
        Me.KeepValueBox.Size = New System.Drawing.Size(56, 20)
        Me.KeepValueBox.TabIndex = 1
        Me.KeepValueBox.Text = ""
        Me.ToolTip1.SetToolTip(Me.KeepValueBox, "Enter a value of more than 2")
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(72, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 16)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Keep"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'KeepTypeBox
        '
        Me.KeepTypeBox.Location = New System.Drawing.Point(171, 40)
        Me.KeepTypeBox.Name = "KeepTypeBox"
        Me.KeepTypeBox.Size = New System.Drawing.Size(80, 21)
        Me.KeepTypeBox.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.KeepTypeBox, "Select what the value refers to")
        '
        'OnHoldBox
        '
        Me.OnHoldBox.Location = New System.Drawing.Point(328, 144)
        Me.OnHoldBox.Name = "OnHoldBox"
        Me.OnHoldBox.Size = New System.Drawing.Size(72, 24)
        Me.OnHoldBox.TabIndex = 3
        Me.OnHoldBox.Text = "On Hold"
        Me.ToolTip1.SetToolTip(Me.OnHoldBox, "Tick this box to temporarily exclude this job from the schedule")
        '
        'MyHelpButton
        '
        Me.MyHelpButton.Location = New System.Drawing.Point(8, 320)
        Me.MyHelpButton.Name = "MyHelpButton"
        Me.MyHelpButton.Size = New System.Drawing.Size(32, 24)
        Me.MyHelpButton.TabIndex = 8
        Me.MyHelpButton.Text = "?"
        '
        'JobEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 352)
        Me.Controls.Add(Me.DescriptionBox)
        Me.Controls.Add(Me.Last_Run_box)
        Me.Controls.Add(Me.JobNameBox)
        Me.Controls.Add(Me.OptionsBox)
        Me.Controls.Add(Me.TimeBox)
        Me.Controls.Add(Me.MyHelpButton)
        Me.Controls.Add(Me.OnHoldBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DayBox)
        Me.Controls.Add(Me.DayOfWeekLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.FrequencyBox)
        Me.Controls.Add(Me.SaveButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "JobEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Job Editor"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
