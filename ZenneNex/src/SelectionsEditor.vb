' Implements a form for editing a backup job's selections file, a list of file and folder paths
' that can each be flagged as an exclude entry, plus an optional SystemState line. On load,
' LoadFile reads the file at Filepath into BackupList and records in SelectionsFileFound whether
' it could be opened. On the first activation, that flag and Newjob choose an advice message. Add
' and edit actions check a new path against the list through ProcessAdd before inserting it, and
' the OK button writes the list back to Filepath as UTF-16 text in the same line format LoadFile
' parses.
Imports Activation_Component

Public Class SelectionsEditor

#Region "Global variables"
    ''' <summary>
    ''' Read by LoadFile on form load and overwritten on OK, so the caller must set it before the
    ''' form is shown.
    ''' </summary>
    Private m_Filepath As String ' path to the selections file
    Private m_Jobname As String

    ''' <summary>
    ''' Only changes the wording of the first-activation message.
    ''' </summary>
    Private m_Newjob As Boolean
    ''' <summary>
    ''' Set by LoadFile and read once by the Activated handler, so it reflects the last LoadFile
    ''' call before first activation.
    ''' </summary>
    Private SelectionsFileFound As Boolean

#End Region

#Region "General Procedures"
    Public Property Filepath() As String
        Get
            Return m_Filepath
        End Get
        Set(ByVal Value As String)
            m_Filepath = Value
        End Set
    End Property

    Public Property Jobname() As String
        Get
            Return m_Jobname
        End Get
        Set(ByVal Value As String)
            m_Jobname = Value
        End Set
    End Property

    Public Property Newjob() As Boolean
        Get
            Return m_Newjob
        End Get
        Set(ByVal Value As Boolean)
            m_Newjob = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True in every path, including when the file cannot be opened; callers learn the
    ''' outcome only through SelectionsFileFound. Items are appended after any already in the list
    ''' without going through ProcessAdd, so appending can create duplicates.
    ''' </summary>
    Public Function LoadFile(ByRef filepath As String) As Boolean
        ' attempts to load a selections file from the given filepath
        Dim li As ListViewItem
        Dim mystream As IO.FileStream
        Dim filedata() As Byte
        Dim filelength As Long
        Dim linedata() As String
        Dim encodedData As New System.Text.StringBuilder
        Dim decodedString As String

        Try
            Dim myfile As New System.IO.FileInfo(filepath)
            mystream = myfile.OpenRead()
            SelectionsFileFound = True
        Catch
            SelectionsFileFound = False
            ' A missing or unreadable file is not an error: the list stays as it was and the
            ' Activated handler reports the missing file.
            Return True
        End Try

        filelength = mystream.Length
        ReDim filedata(filelength - 1)
        Dim success = mystream.Read(filedata, 0, filelength)

        ' This code adapted from: Microsoft Knowledge Base Article - Q198004
        ' How To Read a Unicode Text File Synchronously     

        Dim index As Long
        ' OkButton writes UTF-16 little-endian, so each ASCII character is its byte at an even
        ' offset followed by a zero byte; stepping by 2 keeps those low bytes. Even-offset bytes
        ' of 128 or more are dropped, which removes the characters they belong to from the text.
        For index = 0 To filelength - 1 Step 2
            If filedata(index) < 128 Then
                encodedData.Append(ChrW(filedata(index)), 1)
            End If
        Next

        decodedString = encodedData.ToString
        ' Lines are split on CR, and the LF left at the start of each following piece is trimmed
        ' below, which reverses the CR LF endings OkButton writes.
        linedata = decodedString.Split(Chr(13))

        Dim linestring As String
        For Each linestring In linedata
            linestring = linestring.Trim(Chr(10))
            ' Pieces of zero or one character are skipped, which drops the empty piece after the
            ' final CR LF.
            If linestring.Length > 1 Then
                If linestring = "SystemState" Then
                    SystemStateCheckBox.Checked = True
                ElseIf linestring.EndsWith("/Exclude") Then
                    ' Removing the last 8 characters strips "/Exclude", and TrimEnd removes the
                    ' space OkButton puts before it; for example "C:\Data\ /Exclude" becomes
                    ' "C:\Data\" with an exclude flag of "Yes".
                    li = BackupList.Items.Add(linestring.Remove(linestring.Length - 8, 8).TrimEnd())
                    li.SubItems.Add("Yes")
                Else
                    li = BackupList.Items.Add(linestring)
                    ' A single space marks a normal entry; the exclude toggle and the writer
                    ' compare only against "Yes".
                    li.SubItems.Add(" ")
                End If
            End If
        Next

        mystream.Close()
        Return True

    End Function

    Private Sub AppendButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AppendButton.Click
        ' user wants to append a .BKS file to the current backup selections
        If AppendFileDialog.ShowDialog() = DialogResult.OK Then
            LoadFile(AppendFileDialog.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Returns True to tell the caller to cancel the add, and False to go ahead, with Exclude set
    ''' to "Yes" or " " for the new item's second column. Current is the item being edited, or
    ''' Nothing for a new item, and is skipped in each pass so an edited path is not compared with
    ''' itself. The three passes check, in order, for an exact duplicate, for str lying under an
    ''' existing entry, and for existing entries lying under str. Only the first match in a pass is
    ''' acted on.
    ''' </summary>
    Public Function ProcessAdd(ByRef str As String, ByRef Exclude As String, ByRef Current As ListViewItem) As Boolean
        ' tests the given string against all in the list to see if it will conflict in any way
        Dim i As ListViewItem

        For Each i In BackupList.Items
            If (Current Is Nothing) OrElse (Not (Current Is i)) Then
                If i.Text = str Then
                    MessageBox.Show("This item is aleady in the list", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return True ' inhibit 'add' action in parent routine
                End If
            End If
        Next

        For Each i In BackupList.Items
            If (Current Is Nothing) OrElse (Not (Current Is i)) Then
                ' Text prefix test: with "C:\Data\" in the list, adding "C:\Data\Old\" matches (8
                ' < 12 and the first 8 characters agree), so the user can choose to add it as an
                ' exclude entry.
                If (i.Text.Length < str.Length) AndAlso (i.Text = CommonToAll.SafeSubstring(str, 0, i.Text.Length)) Then
                    Select Case MessageBox.Show("The item you are trying to add exists in/as a sub-folder beneath an existing item in the list" & Chr(13) & "Do you wish to add this item as an 'exclude' entry in the list ? " & Chr(13) & Chr(13) & "Click:  YES - add item as an exclude entry;  NO - add item as a normal entry;  CANCEL - do not add the item", RegistrationGlobals.Product_name, MessageBoxButtons.YesNoCancel)
                        Case DialogResult.Yes
                            Exclude = "Yes"
                            Return False
                        Case DialogResult.No
                            Exclude = " "
                            Return False
                        Case DialogResult.Cancel
                            Return True
                    End Select
                End If
            End If
        Next

        For Each i In BackupList.Items
            If (Current Is Nothing) OrElse (Not (Current Is i)) Then
                ' The reverse case: adding "C:\" when "C:\Data\" is listed. OK returns False here
                ' without assigning Exclude.
                If (i.Text.Length > str.Length) AndAlso (str = CommonToAll.SafeSubstring(i.Text, 0, str.Length)) Then
                    Select Case MessageBox.Show("There are items in the list already that would be below this item" & Chr(13) & "Do you still wish to add this item ? ", RegistrationGlobals.Product_name, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                        Case DialogResult.OK
                            Return False
                        Case DialogResult.Cancel
                            Return True
                    End Select
                End If
            End If
        Next

        Exclude = " "
        Return False

    End Function

    Private Sub BackupListMenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuDelete.Click
        If BackupList.SelectedItems.Count <> 1 Then Exit Sub
        BackupList.SelectedItems(0).Remove()
    End Sub

    ''' <summary>
    ''' The indices used here equal the BackupMenu values: Move (2), Exclude (4), Edit (6) and
    ''' Delete (7) are enabled only for a single selection, and Add (0) is never changed. The
    ''' Exclude item's check mark mirrors the selected row's "Yes" flag.
    ''' </summary>
    Private Sub BackupListContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListContextMenu.Popup
        Dim tf As Boolean  ' config whether or not selections can be edited
        tf = (BackupList.SelectedItems.Count = 1)
        If BackupList.SelectedItems.Count = 1 Then
            BackupListContextMenu.MenuItems(4).Enabled = True
            If BackupList.SelectedItems(0).SubItems(1).Text = "Yes" Then
                BackupListContextMenu.MenuItems(4).Checked = True
            Else
                BackupListContextMenu.MenuItems(4).Checked = False
            End If
            BackupListContextMenu.MenuItems(6).Enabled = True
            BackupListContextMenu.MenuItems(7).Enabled = True
            BackupListContextMenu.MenuItems(2).Enabled = True
        Else
            BackupListContextMenu.MenuItems(4).Enabled = False
            BackupListContextMenu.MenuItems(6).Enabled = False
            BackupListContextMenu.MenuItems(7).Enabled = False
            BackupListContextMenu.MenuItems(2).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles between "Yes" and " ", the two values that LoadFile and OkButton recognise.
    ''' </summary>
    Private Sub BackupListMenuExclude_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuExclude.Click
        If BackupList.SelectedItems.Count <> 1 Then Exit Sub
        If BackupList.SelectedItems(0).SubItems(1).Text = "Yes" Then
            BackupList.SelectedItems(0).SubItems(1).Text = " "
        Else
            BackupList.SelectedItems(0).SubItems(1).Text = "Yes"
        End If
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' The new folder is inserted before the first selected item, or at the end when nothing is
    ''' selected.
    ''' </summary>
    Private Sub BackupListMenuAddFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuAddFolder.Click
        Dim Exclude As String
        Dim li As ListViewItem
        Dim i As Integer
        If BackupList.SelectedItems.Count >= 1 Then
            i = BackupList.SelectedItems(0).Index
        Else
            i = BackupList.Items.Count
        End If
        AddFolderDialog.RootFolder = Environment.SpecialFolder.Desktop
        AddFolderDialog.ShowNewFolderButton = False
        If AddFolderDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim s As String
        s = AddFolderDialog.SelectedPath
        If s = "" Then Exit Sub
        ' A trailing backslash is how the Edit handler tells a folder entry from a file entry, so
        ' every added folder gets one.
        If Not (s.EndsWith("\")) Then s += "\"
        ' ProcessAdd may show prompts and sets Exclude; a True result means the user declined or
        ' the path duplicates an entry.
        If Me.ProcessAdd(s, Exclude, Nothing) Then Exit Sub
        li = BackupList.Items.Insert(i, s)
        li.SubItems.Add(Exclude)
        li.Selected = True
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' Same insertion position and conflict check as adding a folder, but the path is stored as the
    ''' file dialog returns it, without a trailing backslash.
    ''' </summary>
    Private Sub BackupListMenuAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuAddFile.Click
        Dim Exclude As String
        Dim li As ListViewItem
        Dim i As Integer
        If BackupList.SelectedItems.Count >= 1 Then
            i = BackupList.SelectedItems(0).Index
        Else
            i = BackupList.Items.Count
        End If
        AddFileDialog.InitialDirectory = "C:\"
        If AddFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        If AddFileDialog.FileName = "" Then Exit Sub
        If Me.ProcessAdd(AddFileDialog.FileName, Exclude, Nothing) Then Exit Sub
        li = BackupList.Items.Insert(i, AddFileDialog.FileName)
        li.SubItems.Add(Exclude)
        li.Selected = True
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' The row is copied, removed and the copy inserted one place higher, then the copy is selected
    ''' so repeated clicks keep moving the same entry. The top row is left where it is.
    ''' </summary>
    Private Sub BackupListMenuMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuMoveUp.Click
        If BackupList.SelectedItems.Count <> 1 Then Exit Sub
        If BackupList.SelectedItems(0).Index = 0 Then Exit Sub
        Dim li As ListViewItem = BackupList.SelectedItems(0).Clone
        Dim i = BackupList.SelectedItems(0).Index
        BackupList.SelectedItems(0).Remove()
        Dim newli As ListViewItem = BackupList.Items.Insert(i - 1, li)
        newli.Selected = True
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' Mirror of Move Up; the last row cannot move down.
    ''' </summary>
    Private Sub BackupListMenuMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuMoveDown.Click
        If BackupList.SelectedItems.Count <> 1 Then Exit Sub
        If BackupList.SelectedItems(0).Index >= (BackupList.Items.Count - 1) Then Exit Sub
        Dim li As ListViewItem = BackupList.SelectedItems(0).Clone
        Dim i = BackupList.SelectedItems(0).Index
        BackupList.SelectedItems(0).Remove()
        Dim newli As ListViewItem = BackupList.Items.Insert(i + 1, li)
        newli.Selected = True
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' The trailing backslash decides whether a folder or file dialog opens. The selected item is
    ''' passed to ProcessAdd as Current so it is not reported as a duplicate of itself. Only the
    ''' text changes: the exclude value ProcessAdd returns is discarded and the row keeps its
    ''' existing flag.
    ''' </summary>
    Private Sub BackupListMenuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupListMenuEdit.Click
        If BackupList.SelectedItems.Count <> 1 Then Exit Sub
        Dim olditem As String = BackupList.SelectedItems(0).Text
        If olditem.EndsWith("\") Then
            AddFolderDialog.RootFolder = Environment.SpecialFolder.Desktop
            AddFolderDialog.SelectedPath = olditem
            If AddFolderDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
            Dim s As String = AddFolderDialog.SelectedPath
            Dim excludeValue As String
            If s = "" Then Exit Sub
            If Not s.EndsWith("\") Then s += "\"
            If Me.ProcessAdd(s, excludeValue, BackupList.SelectedItems(0)) Then Exit Sub
            BackupList.SelectedItems(0).Text = s
        Else
            AddFileDialog.FileName = olditem
            If AddFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
            Dim excludeValue As String
            If AddFileDialog.FileName = "" Then Exit Sub
            If Me.ProcessAdd(AddFileDialog.FileName, excludeValue, BackupList.SelectedItems(0)) Then Exit Sub
            BackupList.SelectedItems(0).Text = AddFileDialog.FileName
        End If
        BackupList.Focus()
    End Sub

    ''' <summary>
    ''' Creates the Selections data folder if needed, though the file is written to m_Filepath,
    ''' wherever that points. FileMode.Create truncates any existing file.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' user wants to save the selections to disk
        Dim datapath As New System.IO.DirectoryInfo(Common.OurDataFolder & "\Selections")
        If Not datapath.Exists Then
            datapath.Create()
        End If
        Dim selectionsStream As New System.IO.FileStream(m_Filepath, IO.FileMode.Create)
        ' This code adapted from: Microsoft Knowledge Base Article - Q195934
        ' How to Open a File and Write a Line of Unicode Text
        Dim writeUTF As New System.IO.BinaryWriter(selectionsStream, System.Text.Encoding.Unicode)

        Dim WritePath As String
        Dim li As ListViewItem
        For Each li In BackupList.Items
            WritePath = li.Text
            If li.SubItems(1).Text = "Yes" Then WritePath += " /Exclude"
            WritePath += Chr(13) & Chr(10)
            ' Writing a Char array through BinaryWriter emits the characters in the writer's
            ' UTF-16 encoding with no length prefix, which matches the even-byte reading in
            ' LoadFile.
            writeUTF.Write(WritePath.ToCharArray)
        Next
        ' SystemState is always written last, after all path lines, and LoadFile accepts it in any
        ' position.
        If SystemStateCheckBox.Checked Then
            WritePath = "SystemState" & Chr(13) & Chr(10)
            writeUTF.Write(WritePath.ToCharArray)
        End If

        ' Closing the writer also closes the underlying file stream and flushes it before the form
        ' closes.
        writeUTF.Close()
        Me.Close()
    End Sub

    Private Sub BackupList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles BackupList.ColumnClick

    End Sub

    ''' <summary>
    ''' These button handlers reuse the context menu handlers, which ignore their sender and event
    ''' arguments, so passing Nothing is enough.
    ''' </summary>
    Private Sub AddFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFolderButton.Click
        BackupListMenuAddFolder_Click(Me, Nothing)
    End Sub

    Private Sub AddFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFileButton.Click
        BackupListMenuAddFile_Click(Me, Nothing)
    End Sub

    Private Sub MoveUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUpButton.Click
        BackupListMenuMoveUp_Click(Me, Nothing)
    End Sub

    Private Sub MoveDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownButton.Click
        BackupListMenuMoveDown_Click(Me, Nothing)
    End Sub

    Private Sub EditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click
        BackupListMenuEdit_Click(Me, Nothing)
    End Sub

    Private Sub ExcludeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcludeButton.Click
        BackupListMenuExclude_Click(Me, Nothing)
    End Sub

    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        BackupListMenuDelete_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Filepath and Jobname must be set before the form is shown, since both are read here.
    ''' </summary>
    Private Sub SelectionsEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Backup Selections Editor - Job: " & m_Jobname
        LoadFile(m_Filepath)
    End Sub

    Private Sub BackupList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupList.Resize
        ' Keeps the path column filling the list width less 55 pixels as the list resizes.
        BackupList.Columns(0).Width = BackupList.Width - 55
    End Sub

    ''' <summary>
    ''' Removes only the list rows; the SystemState check box keeps its state.
    ''' </summary>
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        BackupList.Items.Clear()
    End Sub

    Private Sub MyHelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyHelpButton.Click
        ' user wants the help
        Help.ShowHelp(Me, Application.StartupPath & "\ZenneNex.chm", HelpNavigator.KeywordIndex, "Selections")
    End Sub

    Private Sub MyCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyCancelButton.Click
        ' user wants to close without saving changes
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values match the context menu positions that the Popup handler addresses with literal
    ''' indices.
    ''' </summary>
    Enum BackupMenu As Integer
        Add = 0
        Move = 2
        Exclude = 4
        Edit = 6
        Delete = 7
    End Enum

    ''' <summary>
    ''' Counts activations so the advice message is shown only the first time the form becomes
    ''' active.
    ''' </summary>
    Private ActivatedCount As Integer = 0

    Private Sub SelectionsEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' on the first activation tell the user about the state of the selections file for this job
        ActivatedCount += 1
        If ActivatedCount = 1 Then
            ' An existing file produces a message only for a new job, warning that earlier
            ' selections were loaded; for an existing job a found file is silent.
            If SelectionsFileFound Then
                If m_Newjob Then
                    MessageBox.Show("A selections file corresponding to this new job already exists and has been loaded" _
                                    & Chr(13) & "into the selections editor." & Chr(13) & Chr(13) & "Press the Clear button if you would like to create fresh selections for this job.", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                Dim addinfo = "If you require advanced backup selections you can use the NTbackup.exe program itself" _
                                    & Chr(13) & "to create or edit the backup selections file for this job. For more information see help."
                If m_Newjob Then
                    MessageBox.Show("Now create a backup selections list for this job" & Chr(13) & Chr(13) & addinfo, RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Warning: there is no backup selections (.BKS) file for this job." & Chr(13) _
                                    & "Please create one now." & Chr(13) & Chr(13) & addinfo, RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
            ' Set after the first message has been dismissed, keeping the editor above other
            ' windows from then on.
            TopMost = True
        End If
    End Sub
#End Region

End Class
