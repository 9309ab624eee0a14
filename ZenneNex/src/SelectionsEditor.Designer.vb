Partial Class SelectionsEditor
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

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

    Friend WithEvents Path As System.Windows.Forms.ColumnHeader
    Friend WithEvents Exclude As System.Windows.Forms.ColumnHeader
    Friend WithEvents BackupListContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents BackupListMenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents BackupList As System.Windows.Forms.ListView
    Friend WithEvents BackupListMenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuExclude As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuAddFolder As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuAddFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuMoveUp As System.Windows.Forms.MenuItem
    Friend WithEvents BackupListMenuMoveDown As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents AddFolderButton As System.Windows.Forms.Button
    Friend WithEvents AddFileButton As System.Windows.Forms.Button
    Friend WithEvents SystemStateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ExcludeButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents AppendButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents MyHelpButton As System.Windows.Forms.Button
    Friend WithEvents AddFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents AddFolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents AppendFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SelectionsEditor))
        Me.AppendFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.AppendButton = New System.Windows.Forms.Button
        Me.BackupList = New System.Windows.Forms.ListView
        Me.Path = New System.Windows.Forms.ColumnHeader
        Me.Exclude = New System.Windows.Forms.ColumnHeader
        Me.BackupListContextMenu = New System.Windows.Forms.ContextMenu
        Me.BackupListMenuAdd = New System.Windows.Forms.MenuItem
        Me.BackupListMenuAddFolder = New System.Windows.Forms.MenuItem
        Me.BackupListMenuAddFile = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.BackupListMenuMoveUp = New System.Windows.Forms.MenuItem
        Me.BackupListMenuMoveDown = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.BackupListMenuExclude = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.BackupListMenuEdit = New System.Windows.Forms.MenuItem
        Me.BackupListMenuDelete = New System.Windows.Forms.MenuItem
        Me.AddFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.AddFolderDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.OkButton = New System.Windows.Forms.Button
        Me.AddFolderButton = New System.Windows.Forms.Button
        Me.AddFileButton = New System.Windows.Forms.Button
        Me.ExcludeButton = New System.Windows.Forms.Button
        Me.MoveUpButton = New System.Windows.Forms.Button
        Me.MoveDownButton = New System.Windows.Forms.Button
        Me.EditButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.SystemStateCheckBox = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.MyCancelButton = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.MyHelpButton = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'AppendFileDialog
        '
        Me.AppendFileDialog.DefaultExt = "BKS"
        Me.AppendFileDialog.Filter = "Backup Selection Files (*.bks)|*.bks"
        Me.AppendFileDialog.InitialDirectory = "C:\"
        '
        'AppendButton
        '
        Me.AppendButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AppendButton.Location = New System.Drawing.Point(152, 392)
        Me.AppendButton.Name = "AppendButton"
        Me.AppendButton.Size = New System.Drawing.Size(56, 24)
        Me.AppendButton.TabIndex = 0
        Me.AppendButton.Text = "Append"
        Me.ToolTip1.SetToolTip(Me.AppendButton, "Append the entries in another backup selections (.BKS) file to this backup select" & _
                "ions list")
        '
        'BackupList
        '
        Me.BackupList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackupList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Path, Me.Exclude})
        Me.BackupList.ContextMenu = Me.BackupListContextMenu
        Me.BackupList.FullRowSelect = True
        Me.BackupList.GridLines = True
        Me.BackupList.Location = New System.Drawing.Point(8, 16)
        Me.BackupList.MultiSelect = False
        Me.BackupList.Name = "BackupList"
        Me.BackupList.Size = New System.Drawing.Size(400, 320)
        Me.BackupList.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.BackupList, "List of folders and files to be backed up and any items to be excluded")
        Me.BackupList.View = System.Windows.Forms.View.Details
        '
        'Path
        '
        Me.Path.Text = "Path"
        Me.Path.Width = 345
        '
        'Exclude
        '
        Me.Exclude.Text = "Exclude"
        Me.Exclude.Width = 50
        '
        'BackupListContextMenu
        '
        Me.BackupListContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.BackupListMenuAdd, Me.MenuItem3, Me.MenuItem1, Me.MenuItem2, Me.BackupListMenuExclude, Me.MenuItem4, Me.BackupListMenuEdit, Me.BackupListMenuDelete})
        '
        'BackupListMenuAdd
        '
        Me.BackupListMenuAdd.Index = 0
        Me.BackupListMenuAdd.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.BackupListMenuAddFolder, Me.BackupListMenuAddFile})
        Me.BackupListMenuAdd.Text = "Add"
        '
        'BackupListMenuAddFolder
        '
        Me.BackupListMenuAddFolder.Index = 0
        Me.BackupListMenuAddFolder.Text = "Folder"
        '
        'BackupListMenuAddFile
        '
        Me.BackupListMenuAddFile.Index = 1
        Me.BackupListMenuAddFile.Text = "File"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.BackupListMenuMoveUp, Me.BackupListMenuMoveDown})
        Me.MenuItem1.Text = "Move"
        '
        'BackupListMenuMoveUp
        '
        Me.BackupListMenuMoveUp.Index = 0
        Me.BackupListMenuMoveUp.Text = "Up"
        '
        'BackupListMenuMoveDown
        '
        Me.BackupListMenuMoveDown.Index = 1
        Me.BackupListMenuMoveDown.Text = "Down"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        '
        'BackupListMenuExclude
        '
        Me.BackupListMenuExclude.Index = 4
        Me.BackupListMenuExclude.Text = "Exclude"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Text = "-"
        '
        'BackupListMenuEdit
        '
        Me.BackupListMenuEdit.Index = 6
        Me.BackupListMenuEdit.Text = "Edit"
        '
        'BackupListMenuDelete
        '
        Me.BackupListMenuDelete.Index = 7
        Me.BackupListMenuDelete.Text = "Delete"
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(448, 392)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(48, 24)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "Ok"
        Me.ToolTip1.SetToolTip(Me.OkButton, "Save the changes to the backup selections")
        '
        'AddFolderButton
        '
        Me.AddFolderButton.Location = New System.Drawing.Point(8, 16)
        Me.AddFolderButton.Name = "AddFolderButton"
        Me.AddFolderButton.Size = New System.Drawing.Size(56, 24)
        Me.AddFolderButton.TabIndex = 5
        Me.AddFolderButton.Text = "Folder"
        Me.ToolTip1.SetToolTip(Me.AddFolderButton, "Add a folder to the list of backup selections")
        '
        'AddFileButton
        '
        Me.AddFileButton.Location = New System.Drawing.Point(8, 48)
        Me.AddFileButton.Name = "AddFileButton"
        Me.AddFileButton.Size = New System.Drawing.Size(56, 24)
        Me.AddFileButton.TabIndex = 6
        Me.AddFileButton.Text = "File"
        Me.ToolTip1.SetToolTip(Me.AddFileButton, "Add a file to the list of backup selections")
        '
        'ExcludeButton
        '
        Me.ExcludeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExcludeButton.Location = New System.Drawing.Point(424, 216)
        Me.ExcludeButton.Name = "ExcludeButton"
        Me.ExcludeButton.Size = New System.Drawing.Size(56, 24)
        Me.ExcludeButton.TabIndex = 9
        Me.ExcludeButton.Text = "Exclude"
        Me.ToolTip1.SetToolTip(Me.ExcludeButton, "Make the backup selection an 'exclude' type so that the selection is not backed u" & _
                "p")
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveUpButton.Image = CType(resources.GetObject("MoveUpButton.Image"), System.Drawing.Image)
        Me.MoveUpButton.Location = New System.Drawing.Point(440, 112)
        Me.MoveUpButton.Name = "MoveUpButton"
        Me.MoveUpButton.Size = New System.Drawing.Size(32, 24)
        Me.MoveUpButton.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.MoveUpButton, "Move the backup selection up the list")
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveDownButton.Image = CType(resources.GetObject("MoveDownButton.Image"), System.Drawing.Image)
        Me.MoveDownButton.Location = New System.Drawing.Point(440, 144)
        Me.MoveDownButton.Name = "MoveDownButton"
        Me.MoveDownButton.Size = New System.Drawing.Size(32, 24)
        Me.MoveDownButton.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.MoveDownButton, "Move the backup selection down the list")
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Location = New System.Drawing.Point(424, 184)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(56, 24)
        Me.EditButton.TabIndex = 12
        Me.EditButton.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.EditButton, "Change the backup selection")
        '
        'DeleteButton
        '
        Me.DeleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteButton.Location = New System.Drawing.Point(424, 248)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(56, 24)
        Me.DeleteButton.TabIndex = 13
        Me.DeleteButton.Text = "Delete"
        Me.ToolTip1.SetToolTip(Me.DeleteButton, "Delete the backup selection from the list")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.AddFolderButton)
        Me.GroupBox1.Controls.Add(Me.AddFileButton)
        Me.GroupBox1.Location = New System.Drawing.Point(416, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(72, 80)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Add"
        '
        'SystemStateCheckBox
        '
        Me.SystemStateCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SystemStateCheckBox.Location = New System.Drawing.Point(32, 344)
        Me.SystemStateCheckBox.Name = "SystemStateCheckBox"
        Me.SystemStateCheckBox.Size = New System.Drawing.Size(136, 24)
        Me.SystemStateCheckBox.TabIndex = 17
        Me.SystemStateCheckBox.Text = "Backup System State"
        Me.ToolTip1.SetToolTip(Me.SystemStateCheckBox, "Tick this box to cause this backup job to backup the system state including regist" & _
                "ry and other system files and settings necessary to recover a fatal system disk " & _
                "crash")
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.BackupList)
        Me.GroupBox3.Controls.Add(Me.GroupBox1)
        Me.GroupBox3.Controls.Add(Me.SystemStateCheckBox)
        Me.GroupBox3.Controls.Add(Me.MoveUpButton)
        Me.GroupBox3.Controls.Add(Me.MoveDownButton)
        Me.GroupBox3.Controls.Add(Me.EditButton)
        Me.GroupBox3.Controls.Add(Me.ExcludeButton)
        Me.GroupBox3.Controls.Add(Me.DeleteButton)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(496, 376)
        Me.GroupBox3.TabIndex = 18
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Backup Selections"
        '
        'MyCancelButton
        '
        Me.MyCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyCancelButton.Location = New System.Drawing.Point(376, 392)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(56, 24)
        Me.MyCancelButton.TabIndex = 19
        Me.MyCancelButton.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.MyCancelButton, "abandon any changes made to the backup selections")
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ClearButton.Location = New System.Drawing.Point(88, 392)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(56, 24)
        Me.ClearButton.TabIndex = 20
        Me.ClearButton.Text = "Clear"
        Me.ToolTip1.SetToolTip(Me.ClearButton, "Clear the backup selections list")
        '
        'MyHelpButton
        '
        Me.MyHelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MyHelpButton.Location = New System.Drawing.Point(8, 392)
        Me.MyHelpButton.Name = "MyHelpButton"
        Me.MyHelpButton.Size = New System.Drawing.Size(32, 24)
        Me.MyHelpButton.TabIndex = 21
        Me.MyHelpButton.Text = "?"
        Me.ToolTip1.SetToolTip(Me.MyHelpButton, "Help")
        '
        'SelectionsEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(512, 422)
        Me.Controls.Add(Me.MyHelpButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AppendButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(440, 360)
        Me.Name = "SelectionsEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Backup Selections Editor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
