' Main window for managing scheduled backup jobs, the backup destination folder and the status
' log. Jobs live in the shared Curr.Jobs array; each list row keeps its array index as text in
' column 0, and every edit, delete, run and selections action parses that index back with Val.
' Deleted jobs are only marked invalid, so the indices stored in the other rows stay correct.
' Settings are saved only when Curr no longer compares equal to Prev. HoldEngineForMainForm is
' raised while some dialogs are open, and UpdatesCommon.UpdatingInProgress works as a counter gate
' so that only one update check runs at a time.
Imports Activation_Component
Imports Updates_Component
Imports Logging.Logging

Public Class MainForm

    ''' <summary>
    ''' Default constructor leaves StartupLaunch False, so MainForm_Load treats this as a manual
    ''' launch and may offer available updates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " Global variables "

    ''' <summary>
    ''' Makes the first-activation work in MainForm_Activated run only once per form instance; later
    ''' activations skip it.
    ''' </summary>
    Private MainFormActivated As Boolean = False
    Public loaded As Boolean  'true if main form completed loading

    'flag saying whether this form is being launched at user login or manually
    Private StartupLaunch As Boolean

    'thread that runs the update manager so the main form can continue working
    Private UpdateWizardThread As System.Threading.Thread

#End Region

#Region "New overloaded for when we're launched from the login process"

    ''' <summary>
    ''' Used from the login process; passing True makes MainForm_Load skip the updates prompt and
    ''' its gate handling.
    ''' </summary>
    Public Sub New(ByVal _StartupLaunch As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        StartupLaunch = _StartupLaunch
    End Sub

#End Region

#Region " Main Form job buttons "

    ''' <summary>
    ''' Opens the job editor modally for slot JobIndex of Curr.Jobs and returns its result; Add_Job
    ''' relies on that result to tell Cancel from acceptance. The editor is held in the shared JE
    ''' only while it is open and is cleared after Dispose.
    ''' </summary>
    Private Function LaunchJobEditor(ByVal JobIndex As Integer, ByVal NewJob As Boolean) As DialogResult

        JE = New JobEditor
        JE.Load_Data(JobIndex, NewJob)
        Dim Rv As DialogResult = JE.ShowDialog()
        JE.Dispose()
        JE = Nothing

        Return Rv

    End Function

    ''' <summary>
    ''' Focuses the list first, then rejects both an empty and a multiple selection, because the
    ''' callers act on item 0 only.
    ''' </summary>
    Private Function Check_One_Job_Selected() As Boolean
        Job_List.Focus()
        If Job_List.SelectedItems.Count <> 1 Then
            MessageBox.Show("Please select a job first", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Edits the currently selected job in the jobs list in response to the 
    ''' Edit job button being pressed.
    ''' </summary>
    ''' <remarks>Pops up the job editor dialog</remarks>
    Private Sub Edit_Job()
        If Not Check_One_Job_Selected() Then Return

        ' The row position is remembered so the same row can be selected again after the modal
        ' editor closes. The editor itself is given the Curr.Jobs index taken from column 0, which
        ' stays correct even after the list is sorted.
        Dim Selected_Job As Integer
        Selected_Job = Job_List.SelectedItems.Item(0).Index
        LaunchJobEditor(Val(Job_List.SelectedItems.Item(0).SubItems(0).Text), False)
        Job_List.Items.Item(Selected_Job).Selected = True
        Job_List.Focus()
    End Sub

    'Handle the Edit_Job_Button being pressed
    Private Sub Edit_Job_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Edit_Job_Button.Click

        Edit_Job()
    End Sub

    ''' <summary>
    ''' Launches the job editor in order to create a new job
    ''' </summary>
    Private Sub Add_Job()
        ' Grows Curr.Jobs by one slot, for example from length 3 to length 4 with idx 3, or
        ' creates a one-slot array when there are no jobs yet. Last_Run is set to FirstDate so
        ' Fill_Job_Box leaves the last-run column empty.
        Dim idx As Integer
        If Curr.Jobs Is Nothing Then
            idx = 0
        Else
            idx = Curr.Jobs.Length
        End If
        ReDim Preserve Curr.Jobs(idx)
        Curr.Jobs(idx).Last_Run = RegistrationGlobals.FirstDate    'new job has never been run yet
        ' On Cancel the extra slot is trimmed off again, so the array returns to its old length.
        If LaunchJobEditor(idx, True) = Windows.Forms.DialogResult.Cancel Then
            ReDim Preserve Curr.Jobs(idx - 1)
            Job_List.Focus()
            Exit Sub
        End If
        ' Valid is set only after the editor is accepted, which is what makes Fill_Form show the
        ' job later.
        Curr.Jobs(idx).Valid = True
        Dim SelectedIndex As Integer
        SelectedIndex = Fill_Job_Box(Curr.Jobs(idx), idx)
        Job_List.Items.Item(SelectedIndex).Selected = True
        Job_List.Focus()

        ' A new job goes straight to the selections editor with Newjob set, and its file is named
        ' after the job inside the Selections folder. SelectionsEditorCount is raised for as long
        ' as the modal dialog is open.
        SE = New SelectionsEditor
        SE.Filepath = OurDataFolder & "\Selections\" & Curr.Jobs(idx).Name & ".bks"
        SE.Jobname = Curr.Jobs(idx).Name
        SE.Newjob = True
        SelectionsEditorCount += 1
        SE.ShowDialog()
        SelectionsEditorCount -= 1
        SE.Dispose()

    End Sub

    'Handle clicking the add job button
    Private Sub Add_Job_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Add_Job_Button.Click
        Add_Job()
    End Sub

    ''' <summary>
    ''' Deletes the currently selected job in the jobs list in response to the 
    ''' Delete job button being pressed
    ''' </summary>
    ''' <remarks>Also deletes any backup output directory that corresponded to this job</remarks>
    Private Sub Delete_Job()
        If Not Check_One_Job_Selected() Then Return

        Dim OutputDirectoryName$, SelectionsFilename$
        Dim DeleteOutputDirectory As DialogResult, DeleteSelectionsFile As DialogResult
        Dim Output_Dir As System.IO.DirectoryInfo, Selections_File As System.IO.FileInfo
        Dim x As Integer

        ' x is the Curr.Jobs index stored in column 0, not the row position, which changes when
        ' the list is sorted.
        x = Val(Job_List.SelectedItems.Item(0).SubItems(0).Text)
        ' Destination_Folder is concatenated directly with the job name, so this depends on the
        ' trailing backslash that both folder pickers always append.
        OutputDirectoryName = Curr.Destination_Folder & Curr.Jobs(x).Name
        Output_Dir = New System.IO.DirectoryInfo(OutputDirectoryName)

        If Output_Dir.Exists Then
            DeleteOutputDirectory = MessageBox.Show("Do you also want to delete the backup output directory and files that were created by this job in" & vbCrLf & _
            "  " & OutputDirectoryName, _
            RegistrationGlobals.Product_name, _
                    MessageBoxButtons.YesNoCancel)
            ' Cancel at either prompt returns before anything is changed; Yes or No only decides
            ' whether the file or folder is deleted afterwards.
            If DeleteOutputDirectory = MsgBoxResult.Cancel Then Return
        End If

        SelectionsFilename = OurDataFolder & "\Selections\" & Curr.Jobs(x).Name & ".bks"
        Selections_File = New System.IO.FileInfo(SelectionsFilename)

        If Selections_File.Exists Then
            DeleteSelectionsFile = MessageBox.Show("Do you also want to delete the backup selections (.bks) file associated with this job in" & vbCrLf & _
            "  " & SelectionsFilename, _
            RegistrationGlobals.Product_name, _
                    MessageBoxButtons.YesNoCancel)
            If DeleteSelectionsFile = MsgBoxResult.Cancel Then Return
        End If

        'remove from the jobs array
        Curr.Jobs(x).Valid = False
        'remove from the screen list
        Job_List.SelectedItems.Item(0).Remove()

        ' Files are deleted only after the job is gone from the list and the array; Delete(True)
        ' removes the whole output folder tree.
        If Output_Dir.Exists And DeleteOutputDirectory = DialogResult.Yes Then
            Output_Dir.Delete(True)
        End If

        If Selections_File.Exists And DeleteSelectionsFile = DialogResult.Yes Then
            Selections_File.Delete()
        End If

    End Sub

    'Handle the delete job button being clicked
    Private Sub Delete_Job_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete_Job_Button.Click

        Delete_Job()
    End Sub

#End Region

#Region "Menu item handlers "

    Private Sub MenuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpContents.Click
        Help.ShowHelp(Me, Application.StartupPath & "\ZenneNex.chm", HelpNavigator.TableOfContents)

    End Sub

    Private Sub MenuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpAbout.Click
        'show the about form
        Dim f As New About
        f.ShowDialog()
        f.Dispose()
    End Sub

    'handle the exit menu
    Private Sub MenuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileExit.Click

        ' Exiting is refused while a backup runs; a Yes answer closes the window instead, leaving
        ' the application running.
        If Backup_Running Then
            If MessageBox.Show("There is currently a backup running. You cannot exit at this time." & vbCrLf & _
                               vbCrLf & "Do you wish to close instead ?", "Enhanced Windows Backup", MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                MenuFileClose_Click(sender, e)
            End If
            Return
        End If

        Dim pmb As OurMessageBox.PlainMsgBox

        ' HoldEngineForMainForm is raised while the three-way question is shown. An Abort result
        ' closes the window, an OK result releases the hold and does nothing else, and any other
        ' result saves unsaved settings and ends the application through pm.ExitApp.
        HoldEngineForMainForm = True
        'add in a QuestionBox to say exactly what all these choices mean. 
        pmb = New OurMessageBox.PlainMsgBox _
              ("Are you sure you want to exit ?", _
               "We recommend that you Close instead. Closing will close the application window but retain the icon in the notification area and continue to " & _
                "perform backups in the background. " & vbCrLf & vbCrLf & _
                "Also, you can quickly re-open the application from the right-click menu in the notification area." & vbCrLf & vbCrLf & _
                "What would you like to do ? ", _
               "Cancel", "Exit", "Close")

        Select Case pmb.ShowDialog
            Case DialogResult.Abort
                HoldEngineForMainForm = False
                MenuFileClose_Click(sender, e)
            Case DialogResult.OK
                'allow the engine to run again
                HoldEngineForMainForm = False

                Return
            Case Else
                If Not Curr.CompareTo(Prev) Then
                    'have to close all windows so we don't do global save twice
                    Call Save_Settings()
                End If

                Close()
                mf = Nothing
                pm.ExitApp()
        End Select

    End Sub

    'Handle the main form closing
    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Clears the log callback that MainForm_Activated installed, so log messages stop being
        ' sent to this closing form. The save check that follows repeats the one made on exit.
        MainFormLog(Nothing)

        If Not Curr.CompareTo(Prev) Then
            'have to close all windows so we don't do global save twice
            Call Save_Settings()
        End If

    End Sub

    'handle the stop button
    Private Sub Stop_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Stop_Button.Click
        Stop_Engine()
    End Sub

    'handle the start button
    Private Sub Start_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Start_Button.Click
        ' Unsaved edits are saved before the engine starts, so that only changed settings trigger
        ' a write.
        If Not Curr.CompareTo(Prev) Then
            'have to close all windows so we don't do global save twice
            Call Save_Settings()
        End If
        Engine.Start_Engine(1)
    End Sub

#End Region

    'put a single line for this job in the jobs list
    Private Function Fill_Job_Box(ByRef J As Job, ByVal i As Integer) As Integer
        ' Column 0 holds the array index made by Str, which adds a leading space; Val ignores that
        ' space when callers parse it back. The last-run column is added only when Last_Run is
        ' later than the FirstDate marker. The return value is the new row's index, which callers
        ' use to select it.
        Dim lvi As ListViewItem

        Job_List.BeginUpdate()
        lvi = Job_List.Items.Add(Str(i))
        lvi.SubItems.Add(J.Name)
        lvi.SubItems.Add(J.Frequency)
        lvi.SubItems.Add(J.Day)
        lvi.SubItems.Add(J.TimeOfDay)
        If J.Last_Run > RegistrationGlobals.FirstDate Then
            lvi.SubItems.Add(J.Last_Run)
        End If
        Job_List.EndUpdate()
        Return lvi.Index

    End Function

    ''' <summary>
    ''' Fill_Form fills the backup destination folder name text box and 
    ''' the list of jobs on the screen from "Curr." variables
    ''' from the stored values.  It does not
    ''' touch the backup selections file.
    ''' </summary>
    Private Delegate Sub FillFormDelegType()
    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it queues itself with BeginInvoke and
    ''' returns at once, before the form has been refilled.
    ''' </summary>
    Public Sub Fill_Form()
        Dim i As Integer
        If Me.InvokeRequired Then
            Dim d As New FillFormDelegType(AddressOf Fill_Form)
            Me.BeginInvoke(d)
            Return
        End If

        Destination_Folder.Text = Curr.Destination_Folder
        Destination_Folder.ForeColor = Color.Black

        ' The list is rebuilt from scratch; slots marked invalid are skipped but still use up
        ' their index number.
        Job_List.BeginUpdate()
        Job_List.Items.Clear()
        Job_List.EndUpdate()
        If Not Curr.Jobs Is Nothing Then
            For i = 0 To UBound(Curr.Jobs)
                If Curr.Jobs(i).Valid Then
                    Fill_Job_Box(Curr.Jobs(i), i)
                End If
            Next i
        End If

    End Sub

    'Handle main form activation by filling the form and showing the log
    Private Sub MainForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim n As Integer, idx As Integer
        ' Runs once per form instance. It fills the form and then copies the circular log buffer
        ' into ListBox1, with both the copy and the callback registration done under LogMutex.
        If Not MainFormActivated Then
            MainFormActivated = True
            Fill_Form()
            LogMutex.WaitOne()
            'Display log entries and add the handler.
            If LogBufN = LogBufSize Then idx = LogBufIn - 1 Else idx = LogBufSize
            For n = 0 To LogBufN - 1
                If idx >= LogBufSize - 1 Then idx = 0 Else idx += 1
                ListBox1.Items.Insert(0, LogBuffer(idx))
            Next
            MainFormLog(AddressOf ShowStatusMessage)
            LogMutex.ReleaseMutex()
            ' DoneFirstMainForm is shared rather than per instance, so only the first main form
            ' ever shown is brought to the front.
            If Not DoneFirstMainForm Then
                DoneFirstMainForm = True
                Me.BringToFront()
            End If
        End If
    End Sub

    Private Sub MenuHelpRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpRegister.Click
        ' The form is closed before the registration wizard starts; the Activate menu below does
        ' the same with a different argument.
        Me.Close()
        pm.LaunchRegistrationWizard(2)

    End Sub

    Private Sub MenuHelpActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpActivate.Click
        Me.Close()
        pm.LaunchRegistrationWizard(3)
    End Sub

    'handle the options menu being selected
    Private Sub MenuFileOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileOptions.Click
        Dim f As New AdvancedOptions
        f.ShowDialog()
        f.Dispose()
    End Sub

#Region " Context menu event handlers"

    'DoubleClick in the JobsList launches the editor
    Private Sub Job_List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Job_List.DoubleClick
        Edit_Job()
    End Sub

    'ColumnClick in the JobsList sorts by that column
    Private Sub Job_List_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Job_List.ColumnClick
        ' Sorting only reorders rows; the index in column 0 keeps every row tied to its job.
        Job_List.ListViewItemSorter = New ListViewItemComparer(e.Column)
        Job_List.Sort()
    End Sub

    Private Sub JobListMenuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListMenuEdit.Click
        Edit_Job()
    End Sub

    Private Sub JobListMenuAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListMenuAdd.Click
        Add_Job()
    End Sub
    Private Sub JobListMenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListMenuDelete.Click
        Delete_Job()
    End Sub

    Private Sub JobListMenuRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListMenuRun.Click
        Dim Job_Num As Integer
        ' Unlike the other job actions, this one does not move focus. It also refuses to run while
        ' the engine already has a backup running.
        If Job_List.SelectedItems.Count <> 1 Then
            MessageBox.Show("Please select a job first", RegistrationGlobals.Product_name)
            Exit Sub
        End If
        If Backup_Running Then
            MessageBox.Show("There is currently a backup job running (started by the Backup Engine)" & vbCr & _
                            "You cannot run this job now", RegistrationGlobals.Product_name)
            Exit Sub
        End If
        Job_Num = Val(Job_List.SelectedItems.Item(0).SubItems(0).Text)
        RunJob(Job_Num, " (Run Now)")

    End Sub
#End Region

#Region " Job list event handlers"

    'KeyPress in the JobsList launches the editor 
    Private Sub Job_List_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Job_List.KeyPress
        ' Marking the key as handled stops further processing of the Enter key after the editor
        ' opens.
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Edit_Job()
        End If
    End Sub

#End Region

    Private Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
    End Sub

    ''' <summary>
    ''' Starts the program at Curr.NTbackup_Filepath with the Selections folder, where the .bks
    ''' files are kept, as its working folder.
    ''' </summary>
    Private Sub MenuFileLaunch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nt As New System.Diagnostics.Process
        nt.StartInfo.FileName = Curr.NTbackup_Filepath
        nt.StartInfo.WindowStyle() = ProcessWindowStyle.Normal
        nt.StartInfo.WorkingDirectory() = OurDataFolder & "\Selections"
        nt.Start()
    End Sub

    Private Sub MainForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    End Sub

    'find out when the form is disposed
    Private Sub MainForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Clears the shared reference to this form once it is disposed.
        If mf IsNot Nothing Then mf = Nothing
    End Sub

    'handle the MainForm being Closed
    Private Sub MenuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileClose.Click
        ' Closes the window and drops the shared reference, unlike exit, which also ends the
        ' application.
        Me.Close()
        mf = Nothing
    End Sub

    'handle the popping up of the job list context menu
    Private Sub JobListContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListContextMenu.Popup
        Dim Enable_On_One As Boolean

        ' Menu items 1 to 4 are enabled only when exactly one row is selected; item 0 is left as
        ' it is.
        Enable_On_One = Job_List.SelectedItems.Count = 1
        JobListContextMenu.MenuItems(1).Enabled = Enable_On_One
        JobListContextMenu.MenuItems(2).Enabled = Enable_On_One
        JobListContextMenu.MenuItems(3).Enabled = Enable_On_One
        JobListContextMenu.MenuItems(4).Enabled = Enable_On_One

    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by MenuHelpUpdates_Click. Decrementing the counter when
    ''' the wizard returns opens the gate again for the next check.
    ''' </summary>
    Private Sub RunUpdateWizard()
        UpWiz.DoWizardUpdateCheck(AppCyclesCompleted)
        Threading.Interlocked.Decrement(Updates_Component.UpdatesCommon.UpdatingInProgress)
    End Sub

    Private Sub MenuHelpUpdates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHelpUpdates.Click

        ' The counter acts as a gate. Only the caller that raises it to 1 starts the wizard
        ' thread, which lowers it again when the wizard ends.
        If Threading.Interlocked.Increment(Updates_Component.UpdatesCommon.UpdatingInProgress) = 1 Then
            UpdateWizardThread = New Threading.Thread(AddressOf RunUpdateWizard)
            UpdateWizardThread.Name = "Update_Wizard"
            UpdateWizardThread.Start()
        Else
            MessageBox.Show("Enhanced Windows Backup is already performing updating in the background.", "Updating", MessageBoxButtons.OK)
            Threading.Interlocked.Decrement(Updates_Component.UpdatesCommon.UpdatingInProgress)
        End If
    End Sub

    Private Sub Nag_Screen()
        ' LicenseType is tested as a bit flag, so any license value that includes the Trial bit
        ' shows the nag dialog.
        If CBool(RegistrationGlobals.LicenseType And Activation_Component.LicenseTypes.Trial) Then NagScreen.OurShowDialog()

    End Sub

    Private Delegate Sub ShowStatusMessage_DelegType(ByRef message As String)
    ''' <summary>
    ''' Safe to call from the logger on any thread: off the UI thread the text is packed into an
    ''' object array and queued with BeginInvoke. Inserting at index 0 keeps the newest message on
    ''' top.
    ''' </summary>
    Public Sub ShowStatusMessage(ByRef t As String)
        If Me.InvokeRequired Then
            Dim d As New ShowStatusMessage_DelegType(AddressOf ShowStatusMessage)
            Me.BeginInvoke(d, New Object() {t})
        Else
            ListBox1.Items.Insert(0, t)
        End If
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call Nag_Screen()

        'don't show New Update Features dialog if we're launched at startup
        If Not StartupLaunch Then
            ' Uses the same gate as the updates menu. The prompt appears only if this call raised
            ' the counter to 1 and there are user updates to show, and the wizard then runs on the
            ' UI thread.
            If Threading.Interlocked.Increment(UpdatesCommon.UpdatingInProgress) = 1 And UpdatesCommon.UserUpdatesCount > 0 Then

                Dim Pmb As OurMessageBox.PlainMsgBox

                Pmb = New OurMessageBox.PlainMsgBox("Updates Available", "There are software updates available from DorvaDex, would you like to review them now ?", "Yes", "No")
                If Pmb.ShowDialog = DialogResult.OK Then
                    UpWiz.DoWizardUpdateCheck(AppCyclesCompleted)
                End If
            End If

            ' Always pairs with the increment above, whether or not the prompt or the wizard ran.
            Threading.Interlocked.Decrement(UpdatesCommon.UpdatingInProgress)
        End If
        If RegistrationGlobals.BetaVersion > 0 Then
            Me.Text &= " BETA" & RegistrationGlobals.BetaVersion
        End If
        ' Set last, after the nag screen, the updates prompt and the title change have finished.
        loaded = True

    End Sub

    ''' <summary>
    ''' Checks the destination in three steps: the drive or share must exist, the folder is created
    ''' if the user agrees, and the folder must be writable. Any failure shows its own message and
    ''' returns False. Only a failure of the root check turns the text box red.
    ''' </summary>
    Private Function Validate_Dest_Folder(ByRef path As String) As Boolean

        If Not Check_Dest_Root(path) Then
            Destination_Folder.ForeColor = Color.Red
            MessageBox.Show("The backup destination drive or network share does not exist." & vbCrLf & _
                           "Please check the backup destination or select an alternative one.", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Not System.IO.Directory.Exists(path) Then
            Dim r As DialogResult = MessageBox.Show("The folder was not found, would you like to create it ?", RegistrationGlobals.Product_name, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

            If r = DialogResult.Yes Then

                Try
                    System.IO.Directory.CreateDirectory(path)
                Catch
                    MessageBox.Show("Could not create the folder", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            Else
                Return False
            End If
        End If
        If Not Check_Dest_Avail(path, True, False, False) Then
            MessageBox.Show("Cannot write to the destination folder. Please select an alternative.", RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return False
        End If
        Return True
    End Function

    Private Sub EnterFolderButt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnterFolderButt.Click
        Dim str$, msg$
        ' The engine is held while the user edits the path. Every exit from this handler,
        ' including the GoTo jump, passes through the label that releases the hold.
        HoldEngineForMainForm = True
        str = Curr.Destination_Folder
        msg = "Syntax:-" & vbCrLf & _
        "Drive:       e.g. C:\" & vbCrLf & _
        "Drive:\Folder   e.g. D:\Backups" & vbCrLf & _
        "\\Server\Share      e.g. \\Server1\Backups" & vbCrLf & _
        "\\Server\Share\Folder   e.g. \\Server1\Backups\MyPC"

        ' The input box is pre-filled with the previous attempt, so a rejected path can be
        ' corrected. An empty entry ends the loop without any change. A trailing backslash is
        ' appended, so for example D:\Backups becomes D:\Backups\.
        Do
            str = OurMessageBox.OurInputBox.OurShow("Please enter the path for backups", RegistrationGlobals.Product_name, str, msg)

            If str = "" Then GoTo done
            If Not str.EndsWith("\") Then str = str & "\"
        Loop Until Validate_Dest_Folder(str)

        Curr.Destination_Folder = str
        Me.Destination_Folder.Text = str
        AddStatusMessage("Backup destination folder has changed to " & str, False)
done:
        HoldEngineForMainForm = False

    End Sub

    'handle the browse button for the destination folder
    Private Sub Destination_Folder_Browse_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Destination_Folder_Browse_Button.Click
        Dim g As FolderBrowserDialog
        Dim str$
        HoldEngineForMainForm = True
        ' A new browser dialog is created on each pass, starting at the folder currently shown.
        ' Cancel leaves through the label that releases the engine hold, and every other result
        ' goes on to validation.
        Do
            g = New FolderBrowserDialog
            g.SelectedPath = Me.Destination_Folder.Text
            Select Case g.ShowDialog
                Case DialogResult.OK
                    str = g.SelectedPath
                    If Not str.EndsWith("\") Then str = str & "\"
                Case DialogResult.Cancel
                    g.Dispose()
                    GoTo done
            End Select
            g.Dispose()
        Loop Until Validate_Dest_Folder(str)

        Curr.Destination_Folder = str
        Me.Destination_Folder.Text = str
        AddStatusMessage("Backup destination folder has changed to " & str, False)

done:
        HoldEngineForMainForm = False

    End Sub

    'handle the selections menu item by calling the selections editor
    Private Sub JobListMenuSelections_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JobListMenuSelections.Click
        If Not Check_One_Job_Selected() Then Exit Sub
        Dim x As Integer

        ' x is the Curr.Jobs index from column 0. Unlike in Add_Job, Newjob is left unset here
        ' because the job already exists.
        x = Val(Job_List.SelectedItems.Item(0).SubItems(0).Text)
        SE = New SelectionsEditor
        SE.Filepath = OurDataFolder & "\Selections\" & Curr.Jobs(x).Name & ".bks"
        SE.Jobname = Curr.Jobs(x).Name
        SelectionsEditorCount += 1
        SE.ShowDialog()
        SelectionsEditorCount -= 1
        SE.Dispose()
        Job_List.Focus()

    End Sub

    'handle the selections button click on the main form
    Private Sub SelectionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectionsButton.Click
        ' Passing Nothing for the event arguments is harmless, because that handler does not read
        ' them.
        JobListMenuSelections_Click(Me, Nothing)
    End Sub

    'handle the view log menu item
    Private Sub ViewLogButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogButton.Click
        ' Opens the log file through the shell's open verb, so it appears in whatever application
        ' is registered for its file type.
        Dim nt As New System.Diagnostics.Process
        nt.StartInfo.FileName = LogFilePath
        nt.StartInfo.WindowStyle() = ProcessWindowStyle.Normal
        nt.StartInfo.Verb = "open"
        nt.Start()
    End Sub

    Private Sub MenuHelpKnowledgeBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpKnowledgeBase.Click
        ' Opens a support web page through the shell; its window style is taken from
        ' Curr.NTbackup_Window.
        Dim nt As New System.Diagnostics.Process
        nt.StartInfo.FileName = "http://www.dorvadex.example/Support_Kb.aspx"
        nt.StartInfo.WindowStyle() = Curr.NTbackup_Window
        nt.Start()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' Opens a second support web page in the same way, with the same window style setting.
        Dim nt As New System.Diagnostics.Process
        nt.StartInfo.FileName = "http://www.dorvadex.example/Support_Incident.aspx"
        nt.StartInfo.WindowStyle() = Curr.NTbackup_Window
        nt.Start()
    End Sub
End Class
