' Runs the interactive update process. DoWizardUpdateCheck fetches and counts updates when none
' are pending, asks the user about each eligible one, stores changed statuses with WriteRegUpdate,
' then downloads and installs the accepted ones in order. While a download runs, a second thread
' runs DoProgressBar. The two threads coordinate only through the shared fields
' ProgressBarComplete, ProgressBarUI, DownloadCancelled and DownloadProgressBytes.
' StartupUpdateCheck runs the automatic check first and offers the wizard, using an interlocked
' counter so that only one caller goes ahead at a time.
Imports OurMessageBox
Imports Logging.Logging
Imports Updates_Component
Imports Updates_Component.UpdatesCommon
Imports Updates_Component.AutoUpdates
Imports System.Windows.Forms

Public Class UpdatesWizardClass
    Friend PBUI As CheckUpdates.UpdateItem
    Friend DownloadCancelled As Boolean
    ''' <summary>
    ''' Runs on the progress thread, so the form is created there and its messages are pumped with
    ''' DoEvents. It polls every 20 ms and refreshes only when DownloadProgressBytes changes. The
    ''' loop ends when the main thread sets ProgressBarComplete or when the form reports a cancel,
    ''' which is kept in DownloadCancelled.
    ''' </summary>
    Friend Sub DoProgressBar()
        Dim ProgressForm As New DownloadProgress(CStr(ProgressBarUI.Version_ID), ProgressBarUI.Filesize)
        ProgressForm.Show()

        ' Starting at -1 makes the first poll, at 0 bytes, update the form.
        Dim CheckValue As Long = -1
        Dim i As Integer
        Do While Not ProgressBarComplete And Not DownloadCancelled
            If DownloadProgressBytes <> CheckValue Then
                CheckValue = DownloadProgressBytes
                DownloadCancelled = ProgressForm.UpdateProgress(DownloadProgressBytes)
            End If
            System.Threading.Thread.Sleep(20)
            Application.DoEvents()
            i += 1
        Loop
        ProgressForm.Close()
        ProgressForm.Dispose()
    End Sub

    Friend ProgressBarComplete As Boolean
    Friend ProgressBarUI As CheckUpdates.UpdateItem
    ''' <summary>
    ''' Returns how many updates the user chose to install, not how many installed successfully; 0
    ''' also covers a failed check or no updates.
    ''' </summary>
    Public Function DoWizardUpdateCheck(ByVal _AppCyclesCompleted As Integer) As Integer
        ' A nonzero UserUpdatesCount, as left by StartupUpdateCheck, skips fetching again.
        If UserUpdatesCount = 0 Then
            Try
                DoCheckUpdates(False, _AppCyclesCompleted)
            Catch ex As Exception
                AddStatusMessage("Warning: call to CheckUpdates failed. " + ex.Message(), False)
                Return 0
            End Try

            UserUpdatesCount = CountUpdates(True)
        End If
        If UserUpdatesCount = 0 Then
            AddStatusMessage("No updates available", False)
            MessageBox.Show("There are no updates available at this time.", "Enhanced Windows Backup", _
             MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return 0
        End If
        ' Setting the principal policy makes CurrentPrincipal a WindowsPrincipal, which the cast
        ' below needs.
        Dim td As AppDomain = System.Threading.Thread.GetDomain
        td.SetPrincipalPolicy(Security.Principal.PrincipalPolicy.WindowsPrincipal)
        Dim p As Security.Principal.WindowsPrincipal = CType(System.Threading.Thread.CurrentPrincipal, _
                Security.Principal.WindowsPrincipal)
        Dim UserIsAdministrator As Boolean = p.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)

        Dim UpdateCount As Integer = 0
        Dim InstallCount As Integer = 0
        Dim acceptedstati As Integer()
        For Each ui As CheckUpdates.UpdateItem In UpdateItems
            acceptedstati = New Integer() {UpdateStatusCode.u00_new, UpdateStatusCode.u04_first_attempt, UpdateStatusCode.u05_retry2, _
                                           UpdateStatusCode.u06_retry3, UpdateStatusCode.u08_previously_postponed}
            ' Items with both S1 and M1 set are skipped. Only new, postponed, first-attempt and
            ' second or third retry statuses are offered, so rejected items and items that failed
            ' after three tries are not.
            If Not (ui.S1 And ui.M1) And (Array.IndexOf(Of Integer)(acceptedstati, ui.OldStatus) <> -1) Then
                UpdateCount += 1
                Dim Msg As String
                Msg = "New update/software available (" + CStr(ui.Version_ID) + ") :" + ControlChars.NewLine + ControlChars.NewLine + ui.Product_Name + "  v" + ui.Version
                Dim Msg2 As String
                ' Without admin rights the update is only reported and marked postponed, which
                ' keeps it eligible next time.
                If ui.RequiresAdmin And Not UserIsAdministrator Then
                    Msg += ControlChars.NewLine + ControlChars.NewLine + "This update requires that you are logged in as a user with administrator priveledges, " + _
                     "which you are not. Therefore this update will be postponed for now. To install the update, run Updates again when logged in as an administrator"
                    Dim mb As New PlainMsgBox("Software Updates", Msg, "Ok")
                    mb.ShowDialog()
                    ui.NewStatus = UpdateStatusCode.u08_previously_postponed
                    Continue For
                End If
                Dim r As DialogResult
                Msg2 = Msg + ControlChars.NewLine + ControlChars.NewLine + ui.Description
                Dim mbp As New PlainMsgBox("Software Updates", Msg2, "Not now", "Decline", "Download and Install")
                r = mbp.ShowDialog()
                ' OK postpones and Cancel declines, and both move on to the next item; Abort
                ' counts the item for install. Any other result leaves NewStatus unchanged.
                Select Case r
                    Case DialogResult.OK
                        ui.NewStatus = UpdateStatusCode.u08_previously_postponed
                        AddStatusMessage("Update " + CStr(ui.Version_ID) + " postponed", False)
                        Continue For
                    Case DialogResult.Cancel
                        ui.NewStatus = UpdateStatusCode.u01_rejected
                        AddStatusMessage("Update " + CStr(ui.Version_ID) + " declined", False)
                        Continue For
                    Case DialogResult.Abort
                        InstallCount += 1
                        ' A new or postponed item starts at first attempt; an item already in the
                        ' attempt sequence moves one status code on.
                        Select Case ui.OldStatus
                            Case UpdateStatusCode.u00_new, UpdateStatusCode.u08_previously_postponed
                                ui.NewStatus = UpdateStatusCode.u04_first_attempt
                            Case Else
                                ui.NewStatus = ui.OldStatus + 1
                        End Select

                End Select
            End If
        Next
        If UpdateCount = 0 Then
            Dim Msg2 As String = "No relevant updates available"
            AddStatusMessage(Msg2, False)
            MessageBox.Show(Msg2)
        Else
            Dim FileName As String
            Dim ProgressThread As System.Threading.Thread
            For Each ui As CheckUpdates.UpdateItem In UpdateItems
                If Not (ui.S1 And ui.M1) Then
                    ' Only changed statuses are written, and this happens before downloading, so
                    ' the choice is recorded even if the download fails.
                    If ui.OldStatus <> ui.NewStatus Then
                        WriteRegUpdate(ui.Version_ID, CByte(ui.NewStatus))
                    End If
                    If ui.NewStatus >= UpdateStatusCode.u04_first_attempt And _
                     ui.NewStatus <= UpdateStatusCode.u07_failed_after_3_tries Then
                        Dim StatusMsg As String = "Downloading Update " + CStr(ui.Version_ID)
                        AddStatusMessage(StatusMsg, False)
                        ' Shared fields are reset before each download so the progress thread
                        ' starts at zero and not cancelled.
                        DownloadProgressBytes = 0
                        DownloadCancelled = False
                        If Not ui.S1 Then
                            PBUI = ui
                            ProgressBarComplete = False
                            ProgressBarUI = ui
                            ProgressThread = New System.Threading.Thread(AddressOf DoProgressBar)
                            ProgressThread.Name = "ZenneNex_download_progress"
                            ProgressThread.Priority = Threading.ThreadPriority.Highest
                            ProgressThread.Start()
                            ' A short pause lets the progress form come up before the download
                            ' starts.
                            System.Threading.Thread.Sleep(100)
                        End If
                        ' The result is "Ok", "Cancelled" or an error text, each handled below.
                        Dim DownloadResult As String = DownloadOneUpdate(ui, FileName, DownloadCancelled)
                        If Not ProgressThread Is Nothing Then
                            ' The one-second wait lets the form show the final byte count. Setting
                            ' ProgressBarComplete then ends its loop, and Join waits until the
                            ' form is closed and disposed.
                            System.Threading.Thread.Sleep(1000)
                            ProgressBarComplete = True
                            ProgressThread.Join()
                        End If
                        Select Case DownloadResult
                            Case "Cancelled"
                                StatusMsg = "Update " + CStr(ui.Version_ID) + " download cancelled"
                                AddStatusMessage(StatusMsg, False)
                            Case "Ok"
                                Dim InstallResult As String = InstallUpdate(ui, FileName)
                                If InstallResult = "Ok" Then
                                    StatusMsg = "Installed update " + CStr(ui.Version_ID)
                                    AddStatusMessage(StatusMsg, False)
                                Else
                                    StatusMsg = "Error installing update " + CStr(ui.Version_ID) + ". " + InstallResult
                                    AddStatusMessage(StatusMsg, False)
                                    MessageBox.Show(StatusMsg + " See log for details")
                                End If
                            Case Else
                                StatusMsg = "Error downloading update " + CStr(ui.Version_ID) + ". " + DownloadResult
                                AddStatusMessage(StatusMsg, False)
                                MessageBox.Show(StatusMsg + " see log for details")
                        End Select
                    End If
                End If
            Next
            If InstallCount = 0 Then
                AddStatusMessage("Updates check complete, no updates installed", False)
            End If
        End If
        ' Clearing the count makes the next call fetch updates again.
        UserUpdatesCount = 0
        Return InstallCount
    End Function
    Public Sub StartupUpdateCheck(ByVal _AppCyclesCompleted As Integer)
        AutoUpdateCheck(False, _AppCyclesCompleted)
        ' And does not short-circuit, so the counter is always incremented and the final decrement
        ' always balances it. Only a caller that takes it from 0 to 1 with updates waiting sees
        ' the prompt.
        If Threading.Interlocked.Increment(UpdatingInProgress) = 1 And UserUpdatesCount > 0 Then
            Dim mbp As New PlainMsgBox("Updates Available", "There are software updates available from DorvaDex, would you like to review them now ?", _
             "Yes", "No")
            Dim r As DialogResult
            r = mbp.ShowDialog()

            If r = DialogResult.OK Then
                If DoWizardUpdateCheck(_AppCyclesCompleted) > 0 Then
                    MessageBox.Show("Updates were installed. Enhanced Windows Backup will now exit. Please restart.")
                    ' The counter is released here because the throw skips the final decrement;
                    ' the exception with message "Ok" is raised only on this installed path.
                    Threading.Interlocked.Decrement(UpdatingInProgress)
                    Throw New Exception("Ok")
                End If
            End If
        End If
        Threading.Interlocked.Decrement(UpdatingInProgress)
    End Sub

End Class
