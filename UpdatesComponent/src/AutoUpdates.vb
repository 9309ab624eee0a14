Imports System.Threading
Imports Activation_Component

Public Module AutoUpdates

    Dim SilManUpdThread As Thread
    ''' <summary>
    ''' 30240 minutes is 21 days (30240 / 60 = 504 hours, / 24 = 21), kept in ticks so it can be
    ''' compared with the tick differences below.
    ''' </summary>
    Dim MaxTimeBetweenCheckUpdates As Long = TimeSpan.FromMinutes(30240).Ticks

    Public Function AutoUpdateCheck(ByVal NotifyOnUserUpdates As Boolean, ByVal _AppCyclesCompleted As Integer)

        ' Increment yields 1 only when no other check or install thread holds the counter, so
        ' overlapping calls skip the work; the decrement at the end balances it either way.
        If Interlocked.Increment(UpdatingInProgress) = 1 Then

            Dim time_to_check As Integer
            ' A stored time of tick 0 means there is no usable next-check time, so it counts as
            ' not due.
            If NextUpdatesCheck.Ticks = 0 OrElse Now.Ticks <= NextUpdatesCheck.Ticks Then
                time_to_check = 0
            Else
                time_to_check = 1
            End If

            ' Without a due time, a check still runs once the last successful check and the
            ' install date are both more than 21 days old.
            If ((time_to_check = 1) Or _
                ((Now.Ticks - UpdatesChecked.Ticks > MaxTimeBetweenCheckUpdates) And _
                (Now.Ticks - OriginalInstallDate.Ticks > MaxTimeBetweenCheckUpdates))) Then

                Logging.AddStatusMessage("AUCI cycle " & UpdatesChecked.ToString("yyyyMMdd"), True)

                DoCheckUpdates(True, _AppCyclesCompleted)

                SilentMandatoryCount = CountUpdates(False)

                If SilentMandatoryCount > 0 Then
                    UserUpdatesCount = 0
                    ' Pending silent mandatory updates bring the next check forward to one day
                    ' instead of 14.
                    WriteRegistryNextUpdatesCheck(1)
                    ScheduleSMUpdatesThread()
                Else
                    WriteRegistryNextUpdatesCheck(14)
                    UserUpdatesCount = CountUpdates(True)
                    If UserUpdatesCount > 0 Then
                        If NotifyOnUserUpdates Then
                            AppNotifyBalloon("Updates Available", "Software Updates available from DorvaDex. Open Enhanced Windows Backup by double clicking icon below to review the updates.")
                        End If
                    End If
                End If

            End If

        End If

        Interlocked.Decrement(UpdatingInProgress)

    End Function


    Public Sub ScheduleSMUpdatesThread()
        Interlocked.Increment(UpdatingInProgress)
        SilManUpdThread = New Thread(AddressOf AutoUpdates.InstallSMUpdatesThread)
        SilManUpdThread.Name = "Zennenex_SilManUpd"
        SilManUpdThread.Start()
    End Sub

    Private Sub InstallSMUpdatesThread()
        Dim ui As CheckUpdates.UpdateItem
        For Each ui In UpdateItems
            If ui.M1 And ui.S1 Then
                ' The attempt is stored before downloading, so the next check reads it as
                ' OldStatus; after u06_retry3, CountUpdates moves it to u07, which is outside the
                ' range below.
                If ui.NewStatus <> ui.OldStatus Then
                    WriteRegUpdate(ui.Version_ID, ui.NewStatus)
                End If
                If ui.NewStatus >= UpdateStatusCode.u04_first_attempt And ui.NewStatus <= UpdateStatusCode.u06_retry3 Then
                    Dim filepath As String
                    Dim result As String
                    result = DownloadOneUpdate(ui, filepath, False)
                    If result = "Ok" Then
                        If InstallUpdate(ui, filepath) = "Ok" Then
                            Logging.AddStatusMessage("AUCI " & ui.Version_ID & " done", True)
                        End If
                    End If
                End If
            End If
        Next
        ' Releases the count taken in ScheduleSMUpdatesThread.
        Interlocked.Decrement(UpdatingInProgress)
    End Sub

End Module
