Imports ZenneNex
Imports ZenneNex.Engine

''' <summary>
''' The backup engine (ZenneNex): which job is due, the destination checks, the product check at start,
''' running a job through the backup stand-in, and deleting old backups.
''' </summary>
Public Class EngineTests
    ''' <summary>
    ''' A new destination folder for each test, set in SetUp without a trailing backslash;
    ''' Common.Curr.Destination_Folder gets it with one.
    ''' </summary>
    Private Dest As String

    ''' <summary>
    ''' Each test starts from a fresh install, log and settings. NTbackup_Filepath names the
    ''' ntbackup.exe in the test directory, whose output
    ''' RunJob_BacksUpTheSelectionsThroughTheBackupProgram reads as a zip archive.
    ''' </summary>
    <SetUp>
    Public Sub SetUp()
        FreshInstall()
        NewLog()
        FreshSettings()
        Dest = NewFolder()
        Common.Curr.Destination_Folder = Dest & "\"
        Common.Curr.NTbackup_Filepath = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "ntbackup.exe")
        Common.Curr.NTbackup_Window = 1
    End Sub

    ''' <summary>
    ''' File_Index starts at 1 so that Chosen can spot a started job by its File_Index reaching 2,
    ''' as the run test shows it does.
    ''' </summary>
    Private Shared Function NewJob(ByVal name As String, ByVal frequency As String, ByVal lastRun As Date, _
                                   Optional ByVal timeOfDay As String = "", Optional ByVal day As String = "") As Job
        Dim j As Job
        j.Valid = True
        j.Name = name
        j.Frequency = frequency
        j.Last_Run = lastRun
        j.TimeOfDay = timeOfDay
        j.Day = day
        j.File_Index = 1
        Return j
    End Function

    ''' <summary>
    ''' Runs the engine's choice over the given jobs and returns the index of the job it started.
    ''' </summary>
    Private Shared Function Chosen(ByVal ParamArray jobs() As Job) As Integer
        ' Chosen returns the first index whose File_Index became 2, or -1 when ChooseJob started
        ' none; this only works because every job from NewJob starts at 1.
        Common.Curr.Jobs = jobs
        ChooseJob()
        For i As Integer = 0 To jobs.Length - 1
            If Common.Curr.Jobs(i).File_Index = 2 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Due is true only when the single job given is the one chosen.
    ''' </summary>
    Private Shared Function Due(ByVal job As Job) As Boolean
        Return Chosen(job) = 0
    End Function

    ''' <summary>
    ''' inWindow is one hour back and ahead two hours on. Hourly is due after 61 minutes but not
    ''' after 30. Daily needs a last run more than 12 hours back (13 passes, 2 fails) and its time
    ''' passed. Weekly is due on its named day, or after 8 days on any day. Monthly "last" is due
    ''' when tomorrow is the 1st, or after 40 days.
    ''' </summary>
    <Test>
    Public Sub ChooseJob_StartsEachFrequencyWhenItIsDue()
        Dim inWindow As String = Now.AddHours(-1).ToString("HH:mm")
        Dim ahead As String = Now.AddHours(2).ToString("HH:mm")
        Dim today As String = Common.DaysOfWeek(Now.DayOfWeek)
        Dim tomorrow As String = Common.DaysOfWeek((Now.DayOfWeek + 1) Mod 7)

        Assert.That(Due(NewJob("Hourly job", "Hourly", Now.AddMinutes(-61))), [Is].True)
        Assert.That(Due(NewJob("Hourly job", "Hourly", Now.AddMinutes(-30))), [Is].False)

        Assert.That(Due(NewJob("Daily job", "Daily", Now.AddHours(-13), inWindow)), [Is].True)
        Assert.That(Due(NewJob("Daily job", "Daily", Now.AddHours(-2), inWindow)), [Is].False, "ran within 12 hours")
        Assert.That(Due(NewJob("Daily job", "Daily", Now.AddHours(-13), ahead)), [Is].False, "before its time")

        ' Weekdays is expected due only from Monday to Friday, with the same 13-hour gap and time
        ' as the Daily case.
        Dim weekday As Boolean = Now.DayOfWeek >= DayOfWeek.Monday And Now.DayOfWeek <= DayOfWeek.Friday
        Assert.That(Due(NewJob("Weekday job", "Weekdays", Now.AddHours(-13), inWindow)), [Is].EqualTo(weekday))

        Assert.That(Due(NewJob("Weekly job", "Weekly", Now.AddDays(-2), inWindow, today)), [Is].True)
        Assert.That(Due(NewJob("Weekly job", "Weekly", Now.AddDays(-2), inWindow, tomorrow)), [Is].False)
        Assert.That(Due(NewJob("Weekly job", "Weekly", Now.AddDays(-8), inWindow, tomorrow)), [Is].True, "a week has passed")

        Dim lastDay As Boolean = Now.AddDays(1).Day = 1
        Assert.That(Due(NewJob("Monthly job", "Monthly", Now.AddDays(-22), inWindow, "last")), [Is].EqualTo(lastDay))
        ' DayOfMonthMatch(0) is the "last" day case, so it must agree with the same
        ' tomorrow-is-the-1st test.
        Assert.That(DayOfMonthMatch(0), [Is].EqualTo(lastDay))
        Assert.That(Due(NewJob("Monthly job", "Monthly", Now.AddDays(-40), inWindow, "last")), [Is].True, "its day was missed")
    End Sub

    ''' <summary>
    ''' All three are Hourly and 3 hours overdue; only the third, neither invalid nor on hold, may
    ''' start, and the log must name it.
    ''' </summary>
    <Test>
    Public Sub ChooseJob_SkipsJobsOnHoldAndInvalidOnes()
        Dim invalid = NewJob("Gone", "Hourly", Now.AddHours(-3))
        invalid.Valid = False
        Dim held = NewJob("Held", "Hourly", Now.AddHours(-3))
        held.On_Hold = True
        Assert.That(Chosen(invalid, held, NewJob("Ready", "Hourly", Now.AddHours(-3))), [Is].EqualTo(2))
        StringAssert.Contains("Starting backup job Ready", LogText())
    End Sub

    ''' <summary>
    ''' The test creates /tmp/&lt;share&gt; so that the UNC path \\tmp\&lt;share&gt; has a share to
    ''' find; the drive letter Q: is expected to fail here.
    ''' </summary>
    <Test>
    Public Sub Check_Dest_Root_FindsTheDriveOrTheServerAndShare()
        Dim share As String = "ewbshare-" & Guid.NewGuid().ToString("N")
        IO.Directory.CreateDirectory("/tmp/" & share)
        ' This system has no drive letters.
        Assert.That(Check_Dest_Root("Q:\Backups\"), [Is].False)
        ' \\tmp\share is the share; the folder below it need not exist yet.
        Assert.That(Check_Dest_Root("\\tmp\" & share & "\Backups\"), [Is].True)
        Assert.That(Check_Dest_Root("\\tmp\no-such-share\Backups\"), [Is].False)
    End Sub

    ''' <summary>
    ''' Dest exists, so a check with False as the second argument write-tests it, logs "now
    ''' available" and removes its test file. For missingFolder the share exists but the folder does
    ''' not: with False its write test fails, and with True no write test runs, so it passes. A
    ''' missing share fails and logs "not available".
    ''' </summary>
    <Test>
    Public Sub Check_Dest_Avail_WriteTestsANewlyFoundDestinationAndLogsChanges()
        Dim share As String = "ewbshare-" & Guid.NewGuid().ToString("N")
        IO.Directory.CreateDirectory("/tmp/" & share)
        Dim missingFolder As String = "\\tmp\" & share & "\missing\"

        Assert.That(Check_Dest_Avail(Dest & "\", False, True, True), [Is].True)
        StringAssert.Contains("now available - resuming backups", LogText())
        Assert.That(IO.Directory.GetFiles(Dest), [Is].Empty, "the test file is removed")

        Assert.That(Check_Dest_Avail(missingFolder, False, True, True), [Is].False, "the write test fails")
        Assert.That(Check_Dest_Avail(missingFolder, True, True, True), [Is].True, "no write test while it stays available")
        Assert.That(Check_Dest_Avail("\\tmp\no-such-share\x\", True, True, True), [Is].False)
        StringAssert.Contains("not available - postponing backups", LogText())
    End Sub

    ''' <summary>
    ''' After FreshInstall the product is not activated, so Start_Engine must log code 1 and leave
    ''' Engine_Running false.
    ''' </summary>
    <Test>
    Public Sub Start_Engine_RefusesWhileTheProductIsNotActivated()
        Start_Engine(60)
        Assert.That(Engine_Running, [Is].False)
        StringAssert.Contains("Product not activated, code 1", LogText())
    End Sub

    ''' <summary>
    ''' The timer is built with infinite due time and period, so it never fires by itself; only
    ''' OnTimer's handling of TimerStop is tested, and it must dispose the timer, set the reference
    ''' to Nothing and log the stop.
    ''' </summary>
    <Test>
    Public Sub OnTimer_AStopTickDisposesTheTimerAndStartsNoJob()
        Common.Curr.Jobs = {NewJob("Hourly job", "Hourly", Now.AddHours(-3))}
        Dim stopping As New TimerStateObjClass
        stopping.TimerStop = True
        stopping.TimerReference = New Threading.Timer(Sub(o) Return, Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
        ' Thirty ticks take in at least one that would look for a due job.
        For tick As Integer = 1 To 30
            OnTimer(stopping)
        Next
        Assert.That(stopping.TimerReference, [Is].Null)
        Assert.That(Common.Curr.Jobs(0).File_Index, [Is].EqualTo(1), "no job started")
        StringAssert.Contains("Backup Engine Stopped", LogText())
    End Sub

    ''' <summary>
    ''' The .bks file is written as UTF-16 with CRLF after every line, the same form the selections
    ''' editor saves.
    ''' </summary>
    Private Sub WriteSelections(ByVal jobName As String, ByVal ParamArray lines() As String)
        IO.Directory.CreateDirectory(Common.OurDataFolder & "\Selections")
        IO.File.WriteAllText(Common.OurDataFolder & "\Selections\" & jobName & ".bks", String.Join(vbCrLf, lines) & vbCrLf, Text.Encoding.Unicode)
    End Sub

    ''' <summary>
    ''' The selections back up the source folder, exclude its skip subfolder and add SystemState.
    ''' Only a.txt and b.txt may reach the archive; c.txt sits under the excluded folder.
    ''' </summary>
    <Test>
    Public Sub RunJob_BacksUpTheSelectionsThroughTheBackupProgram()
        Dim source As String = NewFolder()
        IO.Directory.CreateDirectory(source & "/keep")
        IO.Directory.CreateDirectory(source & "/skip")
        IO.File.WriteAllText(source & "/keep/a.txt", "first")
        IO.File.WriteAllText(source & "/b.txt", "second")
        IO.File.WriteAllText(source & "/skip/c.txt", "third")
        WriteSelections("Nightly", source & "\", source & "\skip\ /Exclude", "SystemState")
        Common.Curr.Jobs = {NewJob("Nightly", "Daily", Now.AddDays(-1), "01:00")}

        RunJob(0, " (Run Now)")
        ' The backup runs on after RunJob returns, so the test waits for Backup_Running to clear,
        ' with a limit of 60.
        Assert.That(WaitFor(Function() Not Backup_Running, 60), [Is].True)

        ' The output name carries 000002, and File_Index is 2 after the run.
        Dim output() As String = IO.Directory.GetFiles(Dest & "/Nightly", "Nightly_000002_*.bkf")
        Assert.That(output.Length, [Is].EqualTo(1))
        Dim size As Long = New IO.FileInfo(output(0)).Length
        StringAssert.Contains("Backup completed ok, output file is " & size & " bytes long", LogText())
        Using archive = IO.Compression.ZipFile.OpenRead(output(0))
            Assert.That(archive.Entries.Select(Function(e) e.Name), [Is].EquivalentTo({"a.txt", "b.txt"}))
        End Using
        Assert.That(Common.Curr.Jobs(0).File_Index, [Is].EqualTo(2))
        Assert.That(Common.Curr.Jobs(0).Last_Run, [Is].EqualTo(Now).Within(TimeSpan.FromMinutes(1)))
    End Sub

    ''' <summary>
    ''' EULA.rtf is not a program, so starting it fails; the failure must be logged and
    ''' Backup_Running must still clear.
    ''' </summary>
    <Test>
    Public Sub RunJob_ABackupProgramThatCannotStart_IsLoggedAndFreesTheEngine()
        WriteSelections("Nightly", NewFolder() & "\")
        Common.Curr.Jobs = {NewJob("Nightly", "Daily", Now.AddDays(-1), "01:00")}
        Common.Curr.NTbackup_Filepath = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "EULA.rtf")

        RunJob(0, " (Run Now)")
        Assert.That(WaitFor(Function() Not Backup_Running, 60), [Is].True)
        StringAssert.Contains("Cannot run the backup program: ", LogText())
    End Sub

    ''' <summary>
    ''' With no Unselected.bks, RunJob must log the missing path and leave Backup_Running false.
    ''' Directory.GetFiles would throw on a missing folder, so Dest/Unselected is expected to exist,
    ''' though empty.
    ''' </summary>
    <Test>
    Public Sub RunJob_WithoutASelectionsFile_LogsThatAndRunsNothing()
        Common.Curr.Jobs = {NewJob("Unselected", "Daily", Now.AddDays(-1), "01:00")}
        RunJob(0)
        Assert.That(Backup_Running, [Is].False)
        StringAssert.Contains("backup selections file could not be found at " & Common.OurDataFolder & "\Selections\Unselected.bks", LogText())
        Assert.That(IO.Directory.GetFiles(Dest & "/Unselected"), [Is].Empty)
    End Sub

    ''' <summary>
    ''' Runs a job whose folder holds one old backup per age in days, each of the given size, and
    ''' returns the ages of the backups that the job's retention left.
    ''' </summary>
    Private Function Retained(ByVal keepType As String, ByVal keepValue As String, ByVal policy As Integer, _
                              ByVal size As Integer, ByVal ParamArray ages() As Integer) As Integer()
        Dim folder As String = Dest & "/Kept"
        IO.Directory.CreateDirectory(folder)
        For Each age As Integer In ages
            Dim f As String = folder & "/Kept_" & age & ".bkf"
            ' A zero-filled array of exactly size bytes, so the MBytes cases can add up known
            ' totals.
            IO.File.WriteAllBytes(f, New Byte(size - 1) {})
            IO.File.SetLastWriteTime(f, Now.AddDays(-age))
        Next
        Dim j = NewJob("Kept", "Daily", Now.AddDays(-1), "01:00")
        j.Keep_Type = keepType
        j.Keep_Value = keepValue
        j.Deletion_Policy = policy
        Common.Curr.Jobs = {j}
        RunJob(0)
        Return IO.Directory.GetFiles(folder).Select(Function(f) CInt(IO.Path.GetFileNameWithoutExtension(f).Substring(5))).OrderByDescending(Function(a) a).ToArray()
    End Function

    <Test>
    Public Sub RunJob_DeleteOldest_KeepsTheNewestByCountOrBySize()
        ' By count, 3 of the 5 files are kept: the newest, aged 6, 4 and 2. By size, 5 × 300,000 =
        ' 1,500,000 bytes. Deleting age 10 leaves 1,200,000, still at least 1,000,000, so age 8
        ' goes too, leaving 900,000 and the same three.
        Assert.That(Retained("Files", "3", Common.DeletionPolicy.DeleteOldest, 10, 10, 8, 6, 4, 2), [Is].EqualTo({6, 4, 2}))
        Directory_Clear()
        ' 1 MByte is 1,000,000 bytes: files are deleted while the total is at least that.
        Assert.That(Retained("MBytes", "1", Common.DeletionPolicy.DeleteOldest, 300000, 10, 8, 6, 4, 2), [Is].EqualTo({6, 4, 2}))
    End Sub

    <Test>
    Public Sub RunJob_LinearSpread_KeepsBackupsSpreadFromOldestToNewest()
        ' LinearSpread keeps the oldest (10), the newest (0) and one between (7) rather than the
        ' newest three. By size, 1,500,000 bytes must drop below 1,000,000, which again leaves
        ' three files and the same spread.
        Assert.That(Retained("Files", "3", Common.DeletionPolicy.LinearSpread, 10, 10, 9, 8, 7, 0), [Is].EqualTo({10, 7, 0}))
        Directory_Clear()
        Assert.That(Retained("MBytes", "1", Common.DeletionPolicy.LinearSpread, 300000, 10, 9, 8, 7, 0), [Is].EqualTo({10, 7, 0}))
    End Sub

    ''' <summary>
    ''' Removes the Kept folder so that the second Retained call in a test starts from an empty
    ''' folder.
    ''' </summary>
    Private Sub Directory_Clear()
        IO.Directory.Delete(Dest & "/Kept", True)
    End Sub
End Class
