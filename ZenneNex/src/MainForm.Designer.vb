Partial Class MainForm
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

    Friend WithEvents Start_Button As System.Windows.Forms.Button
    Friend WithEvents Add_Job_Button As System.Windows.Forms.Button
    Friend WithEvents Delete_Job_Button As System.Windows.Forms.Button
    Friend WithEvents Edit_Job_Button As System.Windows.Forms.Button
    Friend WithEvents Destination_Folder As System.Windows.Forms.TextBox
    Friend WithEvents Destination_Folder_Browse_Button As System.Windows.Forms.Button
    Friend WithEvents Job_List As System.Windows.Forms.ListView
    Friend WithEvents Frequency As System.Windows.Forms.ColumnHeader
    Friend WithEvents Job_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents Destination_Folder_Label As System.Windows.Forms.Label
    Friend WithEvents Last_Run As System.Windows.Forms.ColumnHeader
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents Index As System.Windows.Forms.ColumnHeader
    Friend WithEvents Stop_Button As System.Windows.Forms.Button
    Friend WithEvents MenuHelpContents As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TimeOfDay As System.Windows.Forms.ColumnHeader
    Friend WithEvents DayOfWeek As System.Windows.Forms.ColumnHeader
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpRegister As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpActivate As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileOptions As System.Windows.Forms.MenuItem
    Friend WithEvents JobListContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents JobListMenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents JobListMenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents JobListMenuRun As System.Windows.Forms.MenuItem
    Friend WithEvents JobListMenuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents FileMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileClose As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpUpdates As System.Windows.Forms.MenuItem
    Friend WithEvents JobListMenuSelections As System.Windows.Forms.MenuItem
    Friend WithEvents SelectionsButton As System.Windows.Forms.Button
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents ViewLogButton As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpKnowledgeBase As System.Windows.Forms.MenuItem
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents EnterFolderButt As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.Start_Button = New System.Windows.Forms.Button()
        Me.Destination_Folder = New System.Windows.Forms.TextBox()
        Me.Destination_Folder_Label = New System.Windows.Forms.Label()
        Me.Destination_Folder_Browse_Button = New System.Windows.Forms.Button()
        Me.Add_Job_Button = New System.Windows.Forms.Button()
        Me.Delete_Job_Button = New System.Windows.Forms.Button()
        Me.Edit_Job_Button = New System.Windows.Forms.Button()
        Me.Job_List = New System.Windows.Forms.ListView()
        Me.Index = New System.Windows.Forms.ColumnHeader()
        Me.Job_Name = New System.Windows.Forms.ColumnHeader()
        Me.Frequency = New System.Windows.Forms.ColumnHeader()
        Me.DayOfWeek = New System.Windows.Forms.ColumnHeader()
        Me.TimeOfDay = New System.Windows.Forms.ColumnHeader()
        Me.Last_Run = New System.Windows.Forms.ColumnHeader()
        Me.JobListContextMenu = New System.Windows.Forms.ContextMenu()
        Me.JobListMenuAdd = New System.Windows.Forms.MenuItem()
        Me.JobListMenuDelete = New System.Windows.Forms.MenuItem()
        Me.JobListMenuEdit = New System.Windows.Forms.MenuItem()
        Me.JobListMenuRun = New System.Windows.Forms.MenuItem()
        Me.JobListMenuSelections = New System.Windows.Forms.MenuItem()
        Me.Stop_Button = New System.Windows.Forms.Button()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.FileMenu = New System.Windows.Forms.MenuItem()
        Me.ViewLogButton = New System.Windows.Forms.MenuItem()
        Me.MenuFileOptions = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuFileClose = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuFileExit = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuHelpContents = New System.Windows.Forms.MenuItem()
        Me.MenuHelpKnowledgeBase = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuHelpRegister = New System.Windows.Forms.MenuItem()
        Me.MenuHelpActivate = New System.Windows.Forms.MenuItem()
        Me.MenuHelpUpdates = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuHelpAbout = New System.Windows.Forms.MenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SelectionsButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.EnterFolderButt = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Start_Button
        '
        Me.Start_Button.Location = New System.Drawing.Point(8, 24)
        Me.Start_Button.Name = "Start_Button"
        Me.Start_Button.Size = New System.Drawing.Size(40, 24)
        Me.Start_Button.TabIndex = 0
        Me.Start_Button.Text = "Start"
        Me.ToolTip1.SetToolTip(Me.Start_Button, "Start the backup engine & scheduler")
        '
        'Destination_Folder
        '
        Me.Destination_Folder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Destination_Folder.Location = New System.Drawing.Point(16, 274)
        Me.Destination_Folder.Name = "Destination_Folder"
        Me.Destination_Folder.ReadOnly = True
        Me.Destination_Folder.Size = New System.Drawing.Size(456, 20)
        Me.Destination_Folder.TabIndex = 2
        Me.Destination_Folder.Text = ""
        Me.ToolTip1.SetToolTip(Me.Destination_Folder, "Output folder where backups will be stored. The output from each job will be stor" & _
        "ed in a folder with the name of this job, under this directory")
        '
        'Destination_Folder_Label
        '
        Me.Destination_Folder_Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Destination_Folder_Label.Location = New System.Drawing.Point(16, 258)
        Me.Destination_Folder_Label.Name = "Destination_Folder_Label"
        Me.Destination_Folder_Label.Size = New System.Drawing.Size(168, 16)
        Me.Destination_Folder_Label.TabIndex = 1
        Me.Destination_Folder_Label.Text = "Backup Destination Folder"
        Me.Destination_Folder_Label.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Destination_Folder_Browse_Button
        '
        Me.Destination_Folder_Browse_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Destination_Folder_Browse_Button.Location = New System.Drawing.Point(509, 272)
        Me.Destination_Folder_Browse_Button.Name = "Destination_Folder_Browse_Button"
        Me.Destination_Folder_Browse_Button.Size = New System.Drawing.Size(56, 24)
        Me.Destination_Folder_Browse_Button.TabIndex = 3
        Me.Destination_Folder_Browse_Button.Text = "Browse"
        Me.ToolTip1.SetToolTip(Me.Destination_Folder_Browse_Button, "Browse to locate the backup destination folder")
        '
        'Add_Job_Button
        '
        Me.Add_Job_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Add_Job_Button.Location = New System.Drawing.Point(495, 16)
        Me.Add_Job_Button.Name = "Add_Job_Button"
        Me.Add_Job_Button.Size = New System.Drawing.Size(48, 24)
        Me.Add_Job_Button.TabIndex = 1
        Me.Add_Job_Button.Text = "Add"
        Me.ToolTip1.SetToolTip(Me.Add_Job_Button, "Create a new backup job")
        '
        'Delete_Job_Button
        '
        Me.Delete_Job_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Delete_Job_Button.Location = New System.Drawing.Point(495, 48)
        Me.Delete_Job_Button.Name = "Delete_Job_Button"
        Me.Delete_Job_Button.Size = New System.Drawing.Size(48, 24)
        Me.Delete_Job_Button.TabIndex = 2
        Me.Delete_Job_Button.Text = "Delete"
        Me.ToolTip1.SetToolTip(Me.Delete_Job_Button, "Delete an existing backup job")
        '
        'Edit_Job_Button
        '
        Me.Edit_Job_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Edit_Job_Button.Location = New System.Drawing.Point(495, 80)
        Me.Edit_Job_Button.Name = "Edit_Job_Button"
        Me.Edit_Job_Button.Size = New System.Drawing.Size(48, 24)
        Me.Edit_Job_Button.TabIndex = 3
        Me.Edit_Job_Button.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.Edit_Job_Button, "Edit an existing backup job")
        '
        'Job_List
        '
        Me.Job_List.AllowColumnReorder = True
        Me.Job_List.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Job_List.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Index, Me.Job_Name, Me.Frequency, Me.DayOfWeek, Me.TimeOfDay, Me.Last_Run})
        Me.Job_List.ContextMenu = Me.JobListContextMenu
        Me.Job_List.FullRowSelect = True
        Me.Job_List.GridLines = True
        Me.Job_List.Location = New System.Drawing.Point(8, 16)
        Me.Job_List.MultiSelect = False
        Me.Job_List.Name = "Job_List"
        Me.Job_List.Size = New System.Drawing.Size(466, 218)
        Me.Job_List.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.Job_List, "List of backup jobs. Right click for options")
        Me.Job_List.View = System.Windows.Forms.View.Details
        '
        'Index
        '
        Me.Index.Text = "Index"
        Me.Index.Width = 0
        '
        'Job_Name
        '
        Me.Job_Name.Text = "Name"
        Me.Job_Name.Width = 185
        '
        'Frequency
        '
        Me.Frequency.Text = "Frequency"
        Me.Frequency.Width = 74
        '
        'DayOfWeek
        '
        Me.DayOfWeek.Text = "Day"
        Me.DayOfWeek.Width = 44
        '
        'TimeOfDay
        '
        Me.TimeOfDay.Text = "Time"
        Me.TimeOfDay.Width = 42
        '
        'Last_Run
        '
        Me.Last_Run.Text = "Last Ran"
        Me.Last_Run.Width = 115
        '
        'JobListContextMenu
        '
        Me.JobListContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.JobListMenuAdd, Me.JobListMenuDelete, Me.JobListMenuEdit, Me.JobListMenuRun, Me.JobListMenuSelections})
        '
        'JobListMenuAdd
        '
        Me.JobListMenuAdd.Index = 0
        Me.JobListMenuAdd.Text = "Add"
        '
        'JobListMenuDelete
        '
        Me.JobListMenuDelete.Index = 1
        Me.JobListMenuDelete.Text = "Delete"
        '
        'JobListMenuEdit
        '
        Me.JobListMenuEdit.Index = 2
        Me.JobListMenuEdit.Text = "Edit"
        '
        'JobListMenuRun
        '
        Me.JobListMenuRun.Index = 3
        Me.JobListMenuRun.Text = "Run now"
        '
        'JobListMenuSelections
        '
        Me.JobListMenuSelections.Index = 4
        Me.JobListMenuSelections.Text = "Selections"
        '
        'Stop_Button
        '
        Me.Stop_Button.Location = New System.Drawing.Point(8, 56)
        Me.Stop_Button.Name = "Stop_Button"
        Me.Stop_Button.Size = New System.Drawing.Size(40, 24)
        Me.Stop_Button.TabIndex = 1
        Me.Stop_Button.Text = "Stop"
        Me.ToolTip1.SetToolTip(Me.Stop_Button, "Stop the backup engine and scheduler")
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.FileMenu, Me.MenuItem3})
        '
        'FileMenu
        '
        Me.FileMenu.Index = 0
        Me.FileMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ViewLogButton, Me.MenuFileOptions, Me.MenuItem2, Me.MenuFileClose, Me.MenuItem4, Me.MenuFileExit})
        Me.FileMenu.Text = "&File"
        '
        'ViewLogButton
        '
        Me.ViewLogButton.Index = 0
        Me.ViewLogButton.Text = "View Log"
        '
        'MenuFileOptions
        '
        Me.MenuFileOptions.Index = 1
        Me.MenuFileOptions.Text = "Options"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'MenuFileClose
        '
        Me.MenuFileClose.Index = 3
        Me.MenuFileClose.Text = "Close"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 4
        Me.MenuItem4.Text = "-"
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Index = 5
        Me.MenuFileExit.Text = "Exit"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpContents, Me.MenuHelpKnowledgeBase, Me.MenuItem1, Me.MenuItem7, Me.MenuHelpRegister, Me.MenuHelpActivate, Me.MenuHelpUpdates, Me.MenuItem8, Me.MenuHelpAbout})
        Me.MenuItem3.Text = "&Help"
        '
        'MenuHelpContents
        '
        Me.MenuHelpContents.Index = 0
        Me.MenuHelpContents.Text = "Contents"
        '
        'MenuHelpKnowledgeBase
        '
        Me.MenuHelpKnowledgeBase.Index = 1
        Me.MenuHelpKnowledgeBase.Text = "Knowledge Base"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Text = "Support Incident"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.Text = "-"
        '
        'MenuHelpRegister
        '
        Me.MenuHelpRegister.Index = 4
        Me.MenuHelpRegister.Text = "Register"
        '
        'MenuHelpActivate
        '
        Me.MenuHelpActivate.Index = 5
        Me.MenuHelpActivate.Text = "Activate"
        '
        'MenuHelpUpdates
        '
        Me.MenuHelpUpdates.Index = 6
        Me.MenuHelpUpdates.Text = "Updates"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 7
        Me.MenuItem8.Text = "-"
        '
        'MenuHelpAbout
        '
        Me.MenuHelpAbout.Index = 8
        Me.MenuHelpAbout.Text = "About"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.SelectionsButton)
        Me.GroupBox1.Controls.Add(Me.Job_List)
        Me.GroupBox1.Controls.Add(Me.Add_Job_Button)
        Me.GroupBox1.Controls.Add(Me.Delete_Job_Button)
        Me.GroupBox1.Controls.Add(Me.Edit_Job_Button)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(562, 242)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Backup Jobs"
        '
        'SelectionsButton
        '
        Me.SelectionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectionsButton.Location = New System.Drawing.Point(482, 112)
        Me.SelectionsButton.Name = "SelectionsButton"
        Me.SelectionsButton.Size = New System.Drawing.Size(72, 24)
        Me.SelectionsButton.TabIndex = 4
        Me.SelectionsButton.Text = "Selections"
        Me.ToolTip1.SetToolTip(Me.SelectionsButton, "Edit the selections list for this job")
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ListBox1)
        Me.GroupBox2.Controls.Add(Me.Stop_Button)
        Me.GroupBox2.Controls.Add(Me.Start_Button)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 306)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(560, 136)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Backup Engine"
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ListBox1.Location = New System.Drawing.Point(56, 16)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ListBox1.Size = New System.Drawing.Size(494, 108)
        Me.ListBox1.TabIndex = 3
        '
        'EnterFolderButt
        '
        Me.EnterFolderButt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnterFolderButt.Image = CType(resources.GetObject("EnterFolderButt.Image"), System.Drawing.Image)
        Me.EnterFolderButt.Location = New System.Drawing.Point(478, 272)
        Me.EnterFolderButt.Name = "EnterFolderButt"
        Me.EnterFolderButt.Size = New System.Drawing.Size(24, 24)
        Me.EnterFolderButt.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.EnterFolderButt, "Enter the Backup Destination Folder path manually")
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(576, 449)
        Me.Controls.Add(Me.EnterFolderButt)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Destination_Folder_Browse_Button)
        Me.Controls.Add(Me.Destination_Folder_Label)
        Me.Controls.Add(Me.Destination_Folder)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(384, 408)
        Me.Name = "MainForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enhanced Windows Backup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
