Option Strict On
Option Explicit On 

Partial Class AdvancedOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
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
    Friend WithEvents Launch_Windows_Backup_Button As System.Windows.Forms.Button
    Friend WithEvents NTbackup_Filepath_Label As System.Windows.Forms.Label
    Friend WithEvents NTBackup_Filepath_Browse_Button As System.Windows.Forms.Button
    Friend WithEvents NTbackup_Filepath As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButt As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NTbackupWindowBox As System.Windows.Forms.ComboBox
    Friend WithEvents StartupLaunchBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpButt As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ntbackup_help_link As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Launch_Windows_Backup_Button = New System.Windows.Forms.Button
        Me.NTbackup_Filepath_Label = New System.Windows.Forms.Label
        Me.NTBackup_Filepath_Browse_Button = New System.Windows.Forms.Button
        Me.NTbackup_Filepath = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButt = New System.Windows.Forms.Button
        Me.NTbackupWindowBox = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.StartupLaunchBox = New System.Windows.Forms.CheckBox
        Me.HelpButt = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.ntbackup_help_link = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'Launch_Windows_Backup_Button
        '
        Me.Launch_Windows_Backup_Button.Location = New System.Drawing.Point(472, 24)
        Me.Launch_Windows_Backup_Button.Name = "Launch_Windows_Backup_Button"
        Me.Launch_Windows_Backup_Button.Size = New System.Drawing.Size(56, 24)
        Me.Launch_Windows_Backup_Button.TabIndex = 3
        Me.Launch_Windows_Backup_Button.Text = "Launch"
        Me.ToolTip1.SetToolTip(Me.Launch_Windows_Backup_Button, "Launch NTBACKUP.EXE now. This can be useful to examine")
        '
        'NTbackup_Filepath_Label
        '
        Me.NTbackup_Filepath_Label.Location = New System.Drawing.Point(8, 16)
        Me.NTbackup_Filepath_Label.Name = "NTbackup_Filepath_Label"
        Me.NTbackup_Filepath_Label.Size = New System.Drawing.Size(320, 16)
        Me.NTbackup_Filepath_Label.TabIndex = 0
        Me.NTbackup_Filepath_Label.Text = "Windows NTBackup.exe Filepath"
        Me.NTbackup_Filepath_Label.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'NTBackup_Filepath_Browse_Button
        '
        Me.NTBackup_Filepath_Browse_Button.Location = New System.Drawing.Point(408, 24)
        Me.NTBackup_Filepath_Browse_Button.Name = "NTBackup_Filepath_Browse_Button"
        Me.NTBackup_Filepath_Browse_Button.Size = New System.Drawing.Size(56, 24)
        Me.NTBackup_Filepath_Browse_Button.TabIndex = 2
        Me.NTBackup_Filepath_Browse_Button.Text = "Browse"
        '
        'NTbackup_Filepath
        '
        Me.NTbackup_Filepath.Location = New System.Drawing.Point(8, 32)
        Me.NTbackup_Filepath.Name = "NTbackup_Filepath"
        Me.NTbackup_Filepath.Size = New System.Drawing.Size(392, 20)
        Me.NTbackup_Filepath.TabIndex = 1
        Me.NTbackup_Filepath.Text = ""
        Me.ToolTip1.SetToolTip(Me.NTbackup_Filepath, "This must be set to the location of the NTBACKUP.EXE program that is provided as p" & _
                "art of the Windows operating system.")
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(480, 200)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(48, 24)
        Me.OkButton.TabIndex = 8
        Me.OkButton.Text = "Ok"
        '
        'CancelButt
        '
        Me.CancelButt.Location = New System.Drawing.Point(408, 200)
        Me.CancelButt.Name = "CancelButt"
        Me.CancelButt.Size = New System.Drawing.Size(56, 24)
        Me.CancelButt.TabIndex = 7
        Me.CancelButt.Text = "Cancel"
        '
        'NTbackupWindowBox
        '
        Me.NTbackupWindowBox.Location = New System.Drawing.Point(152, 120)
        Me.NTbackupWindowBox.Name = "NTbackupWindowBox"
        Me.NTbackupWindowBox.Size = New System.Drawing.Size(208, 21)
        Me.NTbackupWindowBox.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.NTbackupWindowBox, "Select whether and how the NTBACKUP window is shown when it is launched by Enhanc" & _
                "ed Windows Backup")
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 23)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "NTbackup Window Mode"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'StartupLaunchBox
        '
        Me.StartupLaunchBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.StartupLaunchBox.Location = New System.Drawing.Point(16, 160)
        Me.StartupLaunchBox.Name = "StartupLaunchBox"
        Me.StartupLaunchBox.Size = New System.Drawing.Size(224, 24)
        Me.StartupLaunchBox.TabIndex = 6
        Me.StartupLaunchBox.Text = "Launch automatically when users login"
        Me.StartupLaunchBox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.StartupLaunchBox, "tick here to automatically start Enhanced Windows Backup when you log in (recommen" & _
                "ded)")
        '
        'HelpButt
        '
        Me.HelpButt.Location = New System.Drawing.Point(8, 200)
        Me.HelpButt.Name = "HelpButt"
        Me.HelpButt.Size = New System.Drawing.Size(32, 24)
        Me.HelpButt.TabIndex = 9
        Me.HelpButt.Text = "?"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(528, 28)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "NB. if you cannot locate NTBACKUP.EXE it maybe that this operating system version " & _
            "doesn't include it. Please see the following article for further help"
        '
        'ntbackup_help_link
        '
        Me.ntbackup_help_link.Location = New System.Drawing.Point(24, 88)
        Me.ntbackup_help_link.Name = "ntbackup_help_link"
        Me.ntbackup_help_link.Size = New System.Drawing.Size(352, 16)
        Me.ntbackup_help_link.TabIndex = 11
        Me.ntbackup_help_link.TabStop = True
        Me.ntbackup_help_link.Text = "http://www.dorvadex.com/Support_Kb.aspx?kbid=12005"
        '
        'AdvancedOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(538, 232)
        Me.ControlBox = False
        Me.Controls.Add(Me.ntbackup_help_link)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.HelpButt)
        Me.Controls.Add(Me.StartupLaunchBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NTbackupWindowBox)
        Me.Controls.Add(Me.CancelButt)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Launch_Windows_Backup_Button)
        Me.Controls.Add(Me.NTbackup_Filepath_Label)
        Me.Controls.Add(Me.NTBackup_Filepath_Browse_Button)
        Me.Controls.Add(Me.NTbackup_Filepath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdvancedOptions"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options"
        Me.ResumeLayout(False)

    End Sub

End Class
