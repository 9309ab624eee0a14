' Runs a once-a-second timer that, when nothing is blocking it, checks that the backup destination
' is reachable, picks the first due job and runs it. Running a job means pruning old files in the
' job's folder, then starting the external backup program on a worker thread. Module fields carry
' state between these steps: Params and Dest are set by RunJob and read by DoNTbackupThread,
' Backup_Running keeps the timer from starting another job while a backup runs, and Dest_Avail
' carries destination availability from one tick to the next. Start_Engine waits until any earlier
' timer has been disposed, and Stop_Engine only raises a flag that the next callback acts on.
Option Explicit On

Imports Logging.Logging
Imports Activation_Component.RegistrationGlobals
Imports Updates_Component.AutoUpdates

Friend Module Engine

    ''' <summary>
    ''' Backup program arguments built by RunJob and read later by DoNTbackupThread, so another
    ''' RunJob call before the thread reads it would replace them.
    ''' </summary>
    Private Params As String
    ''' <summary>
    ''' Counts timer ticks. OnTimer paces its work by the remainders mod 15 and mod 60. Nothing here
    ''' resets it, so it keeps counting across engine restarts.
    ''' </summary>
    Private TimerCount As Integer = 0

    ''' <summary>
    ''' The one state object shared by Start_Engine, Stop_Engine and each timer callback; a
    ''' non-Nothing TimerReference means a timer is still alive.
    ''' </summary>
    Private SO As New TimerStateObjClass
    ''' <summary>
    ''' Set just before the backup thread starts and cleared when it ends; OnTimerInner starts no
    ''' new job while it is True.
    ''' </summary>
    Public Backup_Running As Boolean = False
    Public Engine_Running As Boolean

    ''' <summary>
    ''' Result of the previous destination check, passed back to Check_Dest_Avail so the test write
    ''' and the log messages happen only when availability changes.
    ''' </summary>
    Private Dest_Avail As Boolean

    ''' <summary>
    ''' Stays False until the first check and is passed as LogIsAvailable, so the very first
    ''' successful check logs no "resuming" message.
    ''' </summary>
    Private FirstCheckDestAvailDone As Boolean

    ''' <summary>
    ''' Builds an hour count as hour + day of year * 24 + (years since 2005) * 24 * 366, with
    ''' earlier years treated as 2005. For example, 03:00 on 1 January 2007 gives 3 + 24 + 2 * 8784
    ''' = 17595. Every year is given 366 days, so values keep their order but short years leave
    ''' gaps.
    ''' </summary>
    Public Function DateTimeIndex(ByVal t As Date) As Long

        Dim DTI, Year_Num As Long

        If t.Year < 2005 Then
            Year_Num = 0L
        Else
            Year_Num = CLng((t.Year - 2005))
        End If

        DTI = CLng(t.Hour) + CLng(t.DayOfYear) * 24L + Year_Num * 24L * 366L

        DateTimeIndex = DTI

    End Function

    Public Sub Start_Engine(ByVal initial_delay_secs As Integer)
        ' Without this guard a second start would create a second timer sharing SO.
        If Engine_Running Then Exit Sub

        Dim dummy1 As Byte
        ' The byte passed to Product_Activated is shown in the message as the code.
        If Not Product_Activated(dummy1) Then
            Dim msg As String = "Product not activated, code " & dummy1
            AddStatusMessage(msg, False)
            Exit Sub
        End If

        ' Set before the wait below, so a concurrent call returns at the guard instead of starting
        ' its own timer.
        Engine_Running = True

        Dim counter As Integer

        ' A previous timer is disposed, and TimerReference cleared, only by its next callback
        ' after Stop_Engine. A quick restart therefore waits about a second, and after 15
        ' one-second waits it throws.
        While SO.TimerReference IsNot Nothing
            Threading.Thread.Sleep(1000)
            counter = counter + 1
            If counter >= 15 Then
                Throw New Exception("had to wait for timer to terminate too long")
            End If
        End While

        ' OnTimer counts this down by one each second; no job checks happen until it reaches zero.
        SO.InitialDelay = initial_delay_secs

        ' Cleared before the timer exists, so the first callback does not dispose the new timer.
        SO.TimerStop = False

        Dim tcb As New Threading.TimerCallback(AddressOf OnTimer)
        ' First callback after 1000 ms, then every 1000 ms, each receiving SO as its state.
        Dim t As New Threading.Timer(tcb, SO, 1000, 1000)
        SO.TimerReference = t

        AddStatusMessage("Backup Engine Started", False)
    End Sub
    Public Sub Stop_Engine()
        If Not Engine_Running Then Exit Sub

        Engine_Running = False

        ' The timer keeps firing until its next callback sees this flag and disposes it.
        SO.TimerStop = True
    End Sub

    ''' <summary>
    ''' Integer division truncates to whole minutes. A Last_Run later than now gives a negative
    ''' value, which fails every "&gt;= n" test in ChooseJob.
    ''' </summary>
    Public Function MinutesSinceLastRan(ByVal i As Integer) As Long
        Return (Now.Ticks - Curr.Jobs(i).Last_Run.Ticks) \ TimeSpan.TicksPerMinute
    End Function

    Public Function DaysSinceLastRan(ByVal i As Integer) As Long
        Return (Now.Ticks - Curr.Jobs(i).Last_Run.Ticks) \ TimeSpan.TicksPerDay
    End Function

    Public Function HoursSinceLastRan(ByVal i As Integer) As Long
        Return (Now.Ticks - Curr.Jobs(i).Last_Run.Ticks) \ TimeSpan.TicksPerHour
    End Function

    ''' <summary>
    ''' Reads TimeOfDay as hours from the first two characters and minutes from characters 4 and 5,
    ''' so "14:30" gives 870 minutes; Val turns non-numeric text into 0.
    ''' </summary>
    Public Function TimeToGo(ByVal i As Integer) As Boolean
        'uses time of job

        Dim Job_Minutes As Long

        Job_Minutes = CLng((Val(Left(Curr.Jobs(i).TimeOfDay, 2)) * 60 + Val(Mid(Curr.Jobs(i).TimeOfDay, 4, 2))))

        ' Minutes from the job time to now; this is negative when now is earlier in the day than
        ' the job time.
        Dim diff As Long = Now.Hour * 60 + Now.Minute - Job_Minutes

        ' And binds tighter than Or. The result is true within the six hours after the job time,
        ' or, for job times after 18:00, when now is more than 18 hours earlier. Example: job
        ' 22:00 (1320) checked at 01:00 gives diff 60 - 1320 = -1260 < -1080, so true.
        If diff >= 0 And diff < 360 Or (Job_Minutes > (18 * 60) And diff < -18 * 60) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches only the listed Day texts; any other value, such as a weekday name, leaves match
    ''' False.
    ''' </summary>
    Public Function DayOfMonthMatch(ByVal i As Integer) As Boolean
        'returns true if today is the correct day of the month
        Dim match As Boolean = False
        Dim jobdom As String = Curr.Jobs(i).Day

        Select Case jobdom
            Case "1st"
                If Now.Day = 1 Then match = True
            Case "2nd"
                If Now.Day = 2 Then match = True
            Case "3rd"
                If Now.Day = 3 Then match = True
            Case "7th"
                If Now.Day = 7 Then match = True
            Case "14th"
                If Now.Day = 14 Then match = True
            Case "21st"
                If Now.Day = 21 Then match = True
            Case "28th"
                If Now.Day = 28 Then match = True
            Case "last"
                ' Sets the February entry to 29 only when the current month is February in a year
                ' divisible by 4, and to 28 otherwise. Today then matches when it equals the
                ' current month's entry.
                If ((Now.Month = 2) And (Now.Year Mod 4 = 0)) Then
                    DaysInMonth(2) = 29
                Else
                    DaysInMonth(2) = 28
                End If
                If Now.Day = DaysInMonth(Now.Month) Then match = True
        End Select

        Return match

    End Function

    ''' <summary>
    ''' Scans jobs in array order and runs only the first valid, not-on-hold job that is due, so a
    ''' due job earlier in the array delays later ones to a later tick. 999999 means none found, and
    ''' the loop stops as soon as one is picked.
    ''' </summary>
    Public Sub ChooseJob()

        'want not already run, correct day, correct time
        Dim due As Boolean
        Dim one_to_go As Integer = 999999


        Dim i As Integer = 0
        While Not Curr.Jobs Is Nothing AndAlso i < Curr.Jobs.Length AndAlso one_to_go = 999999
            ' The loop exits the first time due becomes True, so due is still False on entering
            ' each job and an unrecognised Frequency never makes a job due.
            If (Curr.Jobs(i).Valid And Not Curr.Jobs(i).On_Hold) Then

                Dim job_freq As String = Curr.Jobs(i).Frequency

                Select Case job_freq
                    Case "Every Minute"
                        due = (MinutesSinceLastRan(i) >= 1)
                    Case "Hourly"
                        due = (HoursSinceLastRan(i) >= 1)
                    Case "Daily"
                        ' The 12-hour minimum keeps a second check inside the same six-hour
                        ' TimeToGo window from running the job twice.
                        due = (HoursSinceLastRan(i) >= 12 And TimeToGo(i))
                    Case "Every 2 days"
                        due = (HoursSinceLastRan(i) >= 24 And TimeToGo(i))
                    Case "Weekdays"
                        due = (HoursSinceLastRan(i) >= 12 And Now.DayOfWeek >= DayOfWeek.Monday And Now.DayOfWeek <= DayOfWeek.Friday And TimeToGo(i))
                    Case "Weekly"
                        ' Due on the chosen weekday once a day has passed, or on any day after 7
                        ' days, and only within the time window. The weekday test compares an
                        ' index in DaysOfWeek with the DayOfWeek enum, where Sunday is 0.
                        due = (((DaysSinceLastRan(i) >= 1 And Now.DayOfWeek = Array.IndexOf(DaysOfWeek, Curr.Jobs(i).Day)) Or (DaysSinceLastRan(i) >= 7)) And TimeToGo(i))
                    Case "Every 2 weeks"
                        due = (((DaysSinceLastRan(i) >= 7 And Now.DayOfWeek = Array.IndexOf(DaysOfWeek, Curr.Jobs(i).Day)) Or (DaysSinceLastRan(i) >= 14)) And TimeToGo(i))
                    Case "Monthly"
                        ' Runs on the matching day of the month after 21 days, or on any day once
                        ' 38 days have passed, in both cases only inside the time window.
                        due = (((DaysSinceLastRan(i) >= 21 And DayOfMonthMatch(i)) Or (DaysSinceLastRan(i) >= 38)) And TimeToGo(i))
                End Select

                If due Then
                    one_to_go = i
                End If
            End If

            i += 1
        End While

        ' RunJob runs on the timer thread; pruning happens here, and only the backup itself moves
        ' to another thread.
        If one_to_go < 999999 Then
            RunJob(one_to_go)
        End If
    End Sub

    ''' <summary>
    ''' Full output path of the current backup, set by RunJob and read by DoNTbackupThread to
    ''' measure the result.
    ''' </summary>
    Dim Dest As String

    ''' <summary>
    ''' Source is appended as-is to the start message. Pruning follows Keep_Type, Keep_Value and
    ''' Deletion_Policy, and Last_Run and File_Index are saved before the backup is launched.
    ''' </summary>
    Public Sub RunJob(ByVal jobi As Integer, Optional ByVal Source As String = "")

        'check for enough room

        Dim SelectionsFilepath, DestDir, DestFilename As String

        Dim FI As IO.FileInfo
        Dim FIdir As IO.DirectoryInfo
        Dim FIs() As IO.FileInfo
        Dim FileCount As Integer
        Dim TotalBytes As Long

        Dim this_message As String = "Starting backup job " & Curr.Jobs(jobi).Name & Source
        AddStatusMessage(this_message, False)

        SelectionsFilepath = OurDataFolder & "\Selections\" & Curr.Jobs(jobi).Name & ".bks"
        ' The job name is appended to Destination_Folder without a separator, so the folder
        ' setting has to end in a backslash.
        DestDir = Curr.Destination_Folder & Curr.Jobs(jobi).Name
        ' The file number is File_Index + 1 padded to six digits: job "Docs" at index 41 gives
        ' "Docs_000042_" followed by the timestamp and ".bkf".
        DestFilename = Curr.Jobs(jobi).Name & "_" & Format(Curr.Jobs(jobi).File_Index + 1, "D6") & "_" & Format(Now, "yyyyMMdd-HHmmss") & ".bkf"

        Dest = DestDir & "\" & DestFilename

        'make backup file

        Params = "backup " & """@" & SelectionsFilepath & _
         """ /d ""Enhanced Windows Backup job " & Curr.Jobs(jobi).Name & _
         """ /v:no /r:no /rs:no /hc:off /m normal /j """ & Curr.Jobs(jobi).Name & _
         """ /l:s /f """ & Dest & """"

        FileCount = 0
        TotalBytes = 0

        If IO.Directory.Exists(DestDir) Then

            'try deleting files
            'read directory
            FIdir = New IO.DirectoryInfo(DestDir)
            ' Every file in the folder counts toward the limits, not only .bkf files.
            FIs = FIdir.GetFiles()

            For Each FI In FIs
                TotalBytes += FI.Length
                FileCount += 1
            Next

            ' FIs is never re-read, so deleted entries are marked here and skipped from then on.
            Dim deleted(FIs.Length - 1) As Boolean
            ' Val turns a non-numeric Keep_Value into 0.
            Dim NumToKeep As Integer = CInt(Val(Curr.Jobs(jobi).Keep_Value))

            Dim need_delete As Boolean
            Dim victim, j As Integer


            victim = 0

            ' Each pass deletes at most one file. Pruning stops once no victim is chosen or only
            ' two files remain, so two files always survive.
            While victim < 999999 And (FileCount > 2)

                Select Case Curr.Jobs(jobi).Keep_Type
                    Case "Files"
                        need_delete = (FileCount > NumToKeep)
                    Case "GBytes", "MBytes"
                        Dim NumToKeepBytes As Long
                        ' Integer times Long gives a Long, so the product cannot overflow. For
                        ' example, 2 GBytes gives 2,000,000,000 bytes, and reaching the limit
                        ' exactly already triggers a deletion.
                        NumToKeepBytes = NumToKeep * 1000000L
                        If Curr.Jobs(jobi).Keep_Type = "GBytes" Then NumToKeepBytes *= 1000L
                        need_delete = (TotalBytes >= NumToKeepBytes)
                End Select

                ' Reset first so the loop ends unless a policy below picks a file; the policies
                ' with empty cases never do.
                victim = 999999

                If need_delete Then
                    'find oldest file
                    Dim OldestTime As Date
                    Dim NewestTime As Date
                    Dim FileSeconds, DeltaTime As Long
                    Dim OldestIndex, NewestIndex As Integer

                    ' Bounds chosen so that any real file time replaces them.
                    OldestTime = CDate("1/1/2099")
                    NewestTime = CDate("1/1/1980")
                    OldestIndex = 999999
                    NewestIndex = 999999


                    ' Finds the oldest and newest files among those not yet deleted.
                    For j = 0 To FIs.Length - 1
                        If Not deleted(j) Then
                            If FIs(j).LastWriteTime < OldestTime Then
                                OldestIndex = j
                                OldestTime = FIs(j).LastWriteTime
                            End If
                            If FIs(j).LastWriteTime > NewestTime Then
                                NewestIndex = j
                                NewestTime = FIs(j).LastWriteTime
                            End If
                        End If
                    Next

                    'compute delta1 between first and last
                    'EIs are in order, generate each one, find nearest actual

                    DeltaTime = (NewestTime.Ticks - OldestTime.Ticks) \ TimeSpan.TicksPerSecond
                    Dim DeltaT As Long
                    ' Even spacing in seconds if NumToRetain files were spread from oldest to
                    ' newest. Oldest and newest 10 days apart (864000 s) with 5 kept gives
                    ' 216000 s. With NumToRetain = 1 it stays 0.

                    Dim NumToRetain As Integer

                    Select Case Curr.Jobs(jobi).Deletion_Policy

                        ' Deletes files strictly oldest first, one per pass.
                        Case DeletionPolicy.DeleteOldest

                            If OldestIndex < 999999 Then
                                victim = OldestIndex
                            End If

                        ' Keeps the files nearest to evenly spaced times from the oldest file
                        ' onward and deletes the first other file in directory order. With a byte
                        ' limit, NumToRetain is FileCount - 1, so one file goes per pass. Example:
                        ' files at days 0,1,2,5,10 with 3 kept gives spacing 5 days and targets
                        ' 0,5,10; day 1 is deleted, then day 2 on the next pass.
                        Case DeletionPolicy.LinearSpread

                            If Curr.Jobs(jobi).Keep_Type = "Files" Then
                                NumToRetain = NumToKeep
                            Else
                                NumToRetain = FileCount - 1
                            End If
                            If NumToRetain <> 1 Then DeltaT = DeltaTime \ (NumToRetain - 1)

                            'sparse-retained
                            Dim retained(FIs.Length - 1) As Boolean

                            Dim ExpectedTime As Date
                            Dim ExpectedSeconds As Long
                            Dim NearestIndex As Integer
                            Dim NearestDelta As Long
                            Dim FileDelta As Long

                            ' Each target takes the nearest file not yet retained, so two targets
                            ' never share a file.
                            For ii As Integer = 0 To NumToRetain - 1
                                ExpectedTime = FIs(OldestIndex).LastWriteTime
                                ' Target time in seconds: the oldest file's time plus ii spacings.
                                ExpectedSeconds = ExpectedTime.Ticks \ TimeSpan.TicksPerSecond + ii * DeltaT
                                NearestDelta = Long.MaxValue
                                NearestIndex = 999999

                                For jjj As Integer = 0 To FIs.Length - 1
                                    If (Not deleted(jjj)) And (Not retained(jjj)) Then

                                        ExpectedTime = FIs(jjj).LastWriteTime
                                        FileSeconds = ExpectedTime.Ticks \ TimeSpan.TicksPerSecond
                                        FileDelta = Math.Abs(FileSeconds - ExpectedSeconds)

                                        If (FileDelta < NearestDelta) Then
                                            NearestIndex = jjj
                                            NearestDelta = FileDelta
                                        End If
                                    End If
                                Next

                                If NearestIndex = 999999 Then
                                    MessageBox.Show("linear search iteration yielded no file", Product_name)
                                End If
                                retained(NearestIndex) = True
                            Next

                            ' The victim is the first file, in directory order, that is neither
                            ' deleted nor retained.
                            For j = 0 To FIs.Length - 1
                                If (Not deleted(j) And (Not retained(j))) Then
                                    Exit For
                                End If
                            Next

                            victim = j

                        Case DeletionPolicy.Random
                        Case DeletionPolicy.LiveRandom
                        Case DeletionPolicy.PrelimRandom
                        Case DeletionPolicy.Defined
                        Case DeletionPolicy.Unknown
                    End Select

                    If victim < 999999 Then

                        this_message = "Deleting old backup file " & FIs(victim).Name
                        AddStatusMessage(this_message, False)

                        ' A failed delete is logged and ends pruning, but the backup still goes
                        ' ahead.
                        Try
                            FIs(victim).Delete()
                        Catch ex As Exception
                            AddStatusMessage("Could not delete old backup file " & FIs(victim).Name & ": " & ex.Message, False)
                            Exit While
                        End Try
                        deleted(victim) = True
                        FileCount -= 1
                        ' Uses the length cached in FileInfo, which is still readable after the
                        ' file is deleted.
                        TotalBytes -= FIs(victim).Length
                    End If

                End If

            End While

        Else
            'create dest dir and proceed as normal
            IO.Directory.CreateDirectory(DestDir)
            FileCount = 0
            TotalBytes = 0
        End If

        ' Saved before the backup runs, so a failed or skipped backup is not retried until the
        ' frequency makes the job due again.
        Curr.Jobs(jobi).Last_Run = Now
        Curr.Jobs(jobi).File_Index += 1
        Save_Settings()

        If Not mf Is Nothing Then
            mf.Fill_Form()
        End If

        Dim FI2 As IO.FileInfo = New IO.FileInfo(SelectionsFilepath)

        ' Returning here still leaves Last_Run and File_Index advanced.
        If Not FI2.Exists Then
            this_message = "backup selections file could not be found at " & SelectionsFilepath
            AddStatusMessage(this_message, False)
            Exit Sub
        End If

        this_message = "Output file will be called " & DestFilename
        AddStatusMessage(this_message, False)

        'run the backup
        'we need to poll for exit, so thread it instead

        Backup_Running = True
        ' Backup_Running was set before the thread starts, so the next tick cannot pick another
        ' job during the handoff.
        Dim runner As New System.Threading.Thread(AddressOf DoNTbackupThread)
        runner.Name = "ZenneNex Scheduler"
        runner.Start()

    End Sub

    ''' <summary>
    ''' Runs the backup program with Params and waits for it to exit. Every return path shown clears
    ''' Backup_Running.
    ''' </summary>
    Private Sub DoNTbackupThread()

        Dim FI As IO.FileInfo = New IO.FileInfo(Curr.NTbackup_Filepath)

        If Not FI.Exists Then
            Dim Msg As String = "Cannot run the backup because NTBACKUP.EXE is missing. Check path in File->Options menu."
            AddStatusMessage(Msg, False)
            Backup_Running = False
            Exit Sub
        End If

        Dim proc As New Process
        proc.StartInfo.FileName = Curr.NTbackup_Filepath
        proc.StartInfo.Arguments = Params
        ' The stored number is cast directly to ProcessWindowStyle: 0 Normal, 1 Hidden, 2
        ' Minimized, 3 Maximized.
        proc.StartInfo.WindowStyle = CType(Curr.NTbackup_Window, ProcessWindowStyle)

        Dim Start_Time As Long = Now.Ticks
        Try
            proc.Start()
        Catch ex As Exception
            AddStatusMessage("Cannot run the backup program: " & ex.Message, False)
            Backup_Running = False
            Exit Sub
        End Try

        ' Blocks only this worker thread, with no time limit.
        proc.WaitForExit()

        ' Elapsed ticks are stored as a Date so "T" prints them as a time of day; a run of 1 h 5 m
        ' 3 s shows as 1:05:03 in the current culture's format.
        Dim Duration As Date = New Date(Now.Ticks - Start_Time)

        Dim FileLen As Long = 0
        FI = New IO.FileInfo(Dest)
        If FI.Exists Then FileLen = FI.Length

        ' Success is judged only by a non-empty output file at Dest; the exit code is not read.
        If FileLen = 0 Then
            Dim this_message As String = "Backup failed, output file is empty"
            AddStatusMessage(this_message, False)
        Else
            Dim this_message As String = "Backup completed ok, output file is " & FileLen & " bytes long. Backup took " & Duration.ToString("T")
            AddStatusMessage(this_message, False)

            ' The new count is persisted at once and is also passed to AutoUpdateCheck.
            AppCyclesCompleted += 1
            WriteRegBackupsCompleted(AppCyclesCompleted)
        End If

        Backup_Running = False

    End Sub

    ''' <summary>
    ''' Reduces the path to the part that must already exist and tests that it exists. A drive path
    ''' like "D:\x\" becomes its first three characters, "D:\". A share path "\\srv\bk\jobs\" has i
    ''' = 5 and j = 8, giving "\\srv\bk". When no slash follows the share, the whole string is used.
    ''' </summary>
    Friend Function Check_Dest_Root(ByRef Dest As String)

        Dim s As String
        If SafeSubstring(Dest, 1, 1) = ":" Then
            'local drive scenario - remove any folders and leave just drive letter & colon
            s = SafeSubstring(Dest, 0, 3)
        Else
            'net share scenario
            Dim i, j As Integer

            'skip first slash
            i = Dest.IndexOf("\", 2)
            'look for next slash
            j = Dest.IndexOf("\", i + 1)
            'got two slashes, go with server and share

            If j = -1 Then
                j = Dest.Length
            End If

            s = SafeSubstring(Dest, 0, j)

        End If

        Return IO.Directory.Exists(s)

    End Function
    ''' <summary>
    ''' Only when the destination was previously unavailable does it prove writability, by creating
    ''' and deleting ewbtst1.txt appended directly to Dest; otherwise only the root check is done.
    ''' It logs only on a change, and the caller's flags can silence either message.
    ''' </summary>
    Friend Function Check_Dest_Avail(ByRef Dest As String, ByVal Old_Dest_Avail As Boolean, ByVal LogIsAvailable As Boolean, ByVal LogNotAvailable As Boolean) As Boolean

        Dim Dest_Root_Found As Boolean

        Dest_Root_Found = Check_Dest_Root(Dest)

        If (Not Old_Dest_Avail) And Dest_Root_Found Then
            'try writing a test file, and deleting it
            Try
                Dim FI As IO.FileInfo = New IO.FileInfo(Dest & "ewbtst1.txt")
                Dim SW As IO.StreamWriter = FI.CreateText
                SW.WriteLine("test write")
                SW.Close()
                FI.Delete()
            Catch
                Dest_Root_Found = False
            End Try
        End If

        If LogIsAvailable And (Not Old_Dest_Avail) And Dest_Root_Found Then
            AddStatusMessage("The backup destination drive or network share is now available - resuming backups", False)
        End If

        If LogNotAvailable And (Old_Dest_Avail) And (Not Dest_Root_Found) Then
            AddStatusMessage("The backup destination drive or network share is not available - postponing backups", False)
        End If

        Return Dest_Root_Found
    End Function

    ''' <summary>
    ''' Does nothing while a backup runs, je is not Nothing, a selections editor is open, or
    ''' HoldEngineForMainForm is set.
    ''' </summary>
    Public Sub OnTimerInner()
        'need selections to be open AND not be running already AND dest avail
        If Not Backup_Running And je Is Nothing And SelectionsEditorCount = 0 And Not HoldEngineForMainForm Then

            Dest_Avail = Check_Dest_Avail(Curr.Destination_Folder, Dest_Avail, FirstCheckDestAvailDone, True)
            ' After the first check, a later return to availability logs the "resuming" message.
            FirstCheckDestAvailDone = True

            If Dest_Avail Then
                'choose a job
                ChooseJob()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles every one-second tick. The first tick after Stop_Engine tears the timer down;
    ''' otherwise, every 15 seconds after the initial delay it checks for jobs, and every 60 seconds
    ''' it also rechecks activation and updates.
    ''' </summary>
    Public Sub OnTimer(ByVal _SO As Object)

        'runs once a second

        ' All state about timer is held here:
        Dim SO As TimerStateObjClass = DirectCast(_SO, TimerStateObjClass)

        ' Disposing and clearing the reference here is what lets a waiting Start_Engine proceed.
        If SO.TimerStop Then
            ' A callback that was already queued finds the timer gone.
            If SO.TimerReference Is Nothing Then Exit Sub
            SO.TimerReference.Dispose()
            SO.TimerReference = Nothing

            AddStatusMessage("Backup Engine Stopped", False)
            Exit Sub
        End If

        TimerCount = TimerCount + 1

        If SO.InitialDelay > 0 Then SO.InitialDelay -= 1

        ' A threading timer can start a callback while the previous one is still running. Only the
        ' callback that raises InTimer to 1 does work, and every increment is matched by the
        ' decrement below.
        If TimerCount Mod 15 = 0 And SO.InitialDelay = 0 Then
            'only every so often will a job be started anyway
            InTimer += 1
            If InTimer = 1 Then

                ' Happens on ticks 60, 120 and so on, provided the initial delay has ended by
                ' then.
                If TimerCount Mod 60 = 0 Then

                    Dim bytes As Byte
                    If Not Product_Activated(bytes) Then
                        Dim m As String = "Product not activated, code " & bytes
                        AddStatusMessage(m, False)
                        Stop_Engine()
                        ' Balances the increment before the early return, so later ticks can still
                        ' do work.
                        InTimer -= 1

                        Exit Sub
                    End If

                    Try
                        AutoUpdateCheck(True, AppCyclesCompleted)
                    Catch ex As Exception
                        Dim m As String = "Exception in AUCI, " & ex.Message & " ::: " & ex.StackTrace
                        AddStatusMessage(m, False)
                    End Try
                End If

                OnTimerInner()
            End If

            InTimer -= 1

        End If

    End Sub
    Public Class TimerStateObjClass
        Public TimerReference As System.Threading.Timer
        Public TimerStop As Boolean
        Public InitialDelay As Integer
    End Class

    ''' <summary>
    ''' Number of OnTimer callbacks currently inside the 15-second block.
    ''' </summary>
    Dim InTimer As Integer = 0
    Friend HoldEngineForMainForm As Boolean

    ''' <summary>
    ''' Stores the count under a LocalMachine key. If the key is missing OpenSubKey returns Nothing,
    ''' and SetValue then throws; that error, like a denied write, is swallowed.
    ''' </summary>
    Public Sub WriteRegBackupsCompleted(ByVal count As Integer)

        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim hklm As Microsoft.Win32.RegistryKey = Nothing

        Try
            hklm = Microsoft.Win32.Registry.LocalMachine
            RegKey = hklm.OpenSubKey("SOFTWARE\DorvaDex\ZENNENEX", True)
            RegKey.SetValue("BackupsCompleted", count)

        Catch
        Finally
            If RegKey IsNot Nothing Then RegKey.Close()
            If hklm IsNot Nothing Then hklm.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Returns 0 when the key or the value is missing or cannot be read, because every exception is
    ''' swallowed and count starts at 0.
    ''' </summary>
    Public Function ReadRegBackupsCompleted() As Integer
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim hklm As Microsoft.Win32.RegistryKey = Nothing
        Dim count As Integer = 0

        Try
            hklm = Microsoft.Win32.Registry.LocalMachine
            RegKey = hklm.OpenSubKey("SOFTWARE\DorvaDex\ZENNENEX", False)
            count = CInt(RegKey.GetValue("BackupsCompleted"))
        Catch
        Finally
            If RegKey IsNot Nothing Then RegKey.Close()
            If hklm IsNot Nothing Then hklm.Close()
        End Try

        Return count
    End Function


    ''' <summary>
    ''' Raised once for each backup whose output file is not empty, then written to the registry and
    ''' passed to AutoUpdateCheck.
    ''' </summary>
    Friend AppCyclesCompleted As Integer

End Module
