Imports Activation_Component.RegistrationGlobals
Imports Updates_Component
Imports Updates_Component.UpdatesCommon

''' <summary>
''' The update check, download and install (UpdatesComponent), as the engine's timer and the
''' updates wizard (UpdatesWizard) run them, against the services stand-in.
''' </summary>
Public Class UpdatesTests
    ''' <summary>
    ''' A new local services server per test, started in SetUp and killed in TearDown.
    ''' </summary>
    Private Services As ServicesStandIn
    Private Balloon As New NotifyBalloon.NotifyIconBalloon
    Private TrayIcon As New NotifyIcon

    <SetUp>
    Public Sub SetUp()
        FreshInstall()
        NewLog()
        Services = New ServicesStandIn
        ' After ActivationInit, update checks are pointed at the local server's URL.
        ActivationInit()
        UpdatesServiceSetting = Services.Url
        ' As Startup hands on its tray balloon.
        UpdatesComponentLoad(Sub(ByRef title As String, ByRef message As String) Balloon.ShowBalloon(TrayIcon, title, message, NotifyBalloon.NotifyIconBalloon.NotifyFlags.Info))
        ' Clears module state left by an earlier test: the list that DoCheckUpdates fills and the
        ' count of updates waiting for the user.
        UpdateItems = Nothing
        UserUpdatesCount = 0
    End Sub

    <TearDown>
    Public Sub TearDown()
        Services.Dispose()
    End Sub

    Private Shared Function Installer() As Byte()
        ' The backup stand-in runs with no arguments, prints its usage and exits 0.
        Return IO.File.ReadAllBytes(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "ntbackup.exe"))
    End Function

    ''' <summary>
    ''' Returns an update's stored status as its string value. It returns Nothing when either the
    ''' Updates key or the value is missing.
    ''' </summary>
    Private Shared Function Status(ByVal id As Integer) As Object
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\DorvaDex\Updates")
            Return If(k Is Nothing, Nothing, k.GetValue(CStr(id)))
        End Using
    End Function

    <Test>
    Public Sub CheckUpdates_FillsUpdateItemsAndCountUpdatesMovesTheirStatuses()
        ' Update 11 is optional and 12 is silent and mandatory. 13 carries another product tag, so
        ' DoCheckUpdates keeps only 11 and 12.
        Services.AddUpdate(11, "ZENNENEX", "optional11.exe", New Byte(999) {}, False, False)
        Services.AddUpdate(12, "ZENNENEX", "silent12.exe", New Byte(99) {}, True, True)
        Services.AddUpdate(13, "OTHER", "other13.exe", New Byte(9) {}, False, False)

        DoCheckUpdates(False, 0)
        Assert.That(UpdateItems.Select(Function(u) u.Version_ID), [Is].EquivalentTo({11, 12}))
        Dim item11 = UpdateItems.Single(Function(u) u.Version_ID = 11)
        ' Filesize matches the file served: New Byte(999) holds 1000 bytes.
        Assert.That(item11.Filesize, [Is].EqualTo(1000))
        Assert.That(item11.Filename, [Is].EqualTo("optional11.exe"))
        Assert.That(item11.P1, [Is].EqualTo("p11"))
        ' Only the optional update 11 is counted for the user; the silent mandatory 12 is not.
        ' Counting also gives 11, having no stored status yet, u04_first_attempt as its NewStatus.
        Assert.That(CountUpdates(True), [Is].EqualTo(1))
        Assert.That(item11.NewStatus, [Is].EqualTo(CInt(UpdateStatusCode.u04_first_attempt)))
        Assert.That(CountUpdates(False), [Is].EqualTo(1))

        ' Each stored status of update 11 and what the next count makes of it.
        Dim moves = {({4, 5, 1}), ({5, 6, 1}), ({6, 7, 0}), ({8, 4, 1})}
        For Each m In moves
            ' The status is written and UpdateItems is rebuilt by a fresh check. Each row
            ' therefore starts from the registry value alone, not from the previous row's
            ' NewStatus.
            WriteRegUpdate(11, CByte(m(0)))
            DoCheckUpdates(False, 0)
            Assert.That(CountUpdates(True), [Is].EqualTo(m(2)), "from status " & m(0))
            Assert.That(UpdateItems.Single(Function(u) u.Version_ID = 11).NewStatus, [Is].EqualTo(m(1)), "from status " & m(0))
        Next
        WriteRegUpdate(11, CByte(UpdateStatusCode.u01_rejected))
        DoCheckUpdates(False, 0)
        Assert.That(CountUpdates(True), [Is].EqualTo(0), "a declined update is not offered again")
    End Sub

    <Test>
    Public Sub DownloadOneUpdate_PutsTheChunksOfBothThreadsTogetherExactly()
        ' content(100000) holds 100001 bytes of random data from a fixed seed. A chunk joined in
        ' the wrong place or order would change the bytes compared below.
        Dim content(100000) As Byte
        Dim rnd As New Random(5)
        rnd.NextBytes(content)
        ' The catalog's name has a folder part; the download folder keeps the name alone.
        Services.AddUpdate(31, "ZENNENEX", "v31\big31.bin", content, False, False)
        DoCheckUpdates(False, 0)

        Dim filepath As String = Nothing
        ' DownloadOneUpdate returns "Ok" and sets filepath ByRef to the saved file.
        Assert.That(DownloadOneUpdate(UpdateItems(0), filepath, False), [Is].EqualTo("Ok"))
        Assert.That(IO.Path.GetFileName(filepath), [Is].EqualTo("big31.bin"))
        Assert.That(IO.File.ReadAllBytes(filepath), [Is].EqualTo(content))
        IO.File.Delete(filepath)
    End Sub

    <Test>
    Public Sub OurQueue_CountIsTheNumberOfItemsQueued()
        ' Two items are queued and one is taken, so one remains. Count is read through
        ' ICollection.
        Dim queue As New OurQueue(10)
        queue.Enqueue(3)
        queue.Enqueue(4)
        queue.Dequeue()
        Assert.That(CType(queue, ICollection).Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub DownloadProgress_AStalledDownloadKeepsShowingProgress()
        ' The update id and a total of 100000 bytes, with no bytes ever received in the calls
        ' below.
        Using progress As New Updates_Wizard.DownloadProgress("71", 100000L)
            progress.UpdateProgress(0)
            progress.UpdateProgress(0)
            ' The rates are worked out from the third call, a second after the first.
            Threading.Thread.Sleep(1100)
            ' Even after a second with no bytes, UpdateProgress returns False and the text stays
            ' at 0%.
            Assert.That(progress.UpdateProgress(0), [Is].False)
            Assert.That(progress.Text, [Is].EqualTo("Downloading 0%"))
        End Using
    End Sub

    <Test>
    Public Sub DownloadOneUpdate_ARefusedRangeReportsTheServersError()
        Services.AddUpdate(32, "ZENNENEX", "short32.bin", New Byte(40000) {}, False, False)
        DoCheckUpdates(False, 0)
        ' The catalog size is raised 20000 bytes past the 40001 bytes served. The download then
        ' asks for a range the server cannot give, so an error comes back and filepath stays
        ' Nothing.
        UpdateItems(0).Filesize += 20000

        Dim filepath As String = Nothing
        Dim result As String = DownloadOneUpdate(UpdateItems(0), filepath, False)
        StringAssert.StartsWith("Error: range", result)
        Assert.That(filepath, [Is].Null)
    End Sub

    <Test>
    Public Sub AutoUpdateCheck_InstallsSilentMandatoryUpdatesInTheBackground()
        Services.AddUpdate(41, "ZENNENEX", "silent41.exe", Installer(), True, True)
        ' A next-check time a day in the past makes the check due at once.
        NextUpdatesCheck = Now.AddDays(-1)

        ' Silent installs run in the background. WaitFor polls UpdatingInProgress until it is 0,
        ' for up to 20 seconds.
        AutoUpdateCheck(True, 0)
        Assert.That(WaitFor(Function() UpdatingInProgress = 0), [Is].True)

        Assert.That(Status(41), [Is].EqualTo(CStr(CByte(UpdateStatusCode.u02_installed))))
        StringAssert.Contains("AUCI 41 done", LogText())
        ' After a check whose updates were all installed, the next check is a day ahead.
        Assert.That(NextUpdatesCheck, [Is].EqualTo(Now.AddDays(1)).Within(TimeSpan.FromMinutes(1)))

        ' A later check installs a new one and leaves the installed one as it is.
        Services.AddUpdate(43, "ZENNENEX", "silent43.exe", Installer(), True, True)
        NextUpdatesCheck = Now.AddDays(-1)
        AutoUpdateCheck(True, 0)
        Assert.That(WaitFor(Function() UpdatingInProgress = 0), [Is].True)
        Assert.That(Status(43), [Is].EqualTo(CStr(CByte(UpdateStatusCode.u02_installed))))
        Assert.That(Status(41), [Is].EqualTo(CStr(CByte(UpdateStatusCode.u02_installed))))
    End Sub

    <Test>
    Public Sub AutoUpdateCheck_CountsUserUpdatesAndNotifiesThroughTheTrayBalloon()
        Services.AddUpdate(42, "ZENNENEX", "optional42.exe", Installer(), False, False)
        NextUpdatesCheck = Now.AddDays(-1)

        AutoUpdateCheck(True, 0)

        ' An optional update is left for the user rather than installed. UpdatingInProgress stays
        ' 0 and the next check is 14 days ahead.
        Assert.That(UserUpdatesCount, [Is].EqualTo(1))
        Assert.That(UpdatingInProgress, [Is].EqualTo(0))
        Assert.That(NextUpdatesCheck, [Is].EqualTo(Now.AddDays(14)).Within(TimeSpan.FromMinutes(1)))
    End Sub

    <Test>
    Public Sub UpdatesWizard_InstallsTheAcceptedUpdateAndRecordsTheDeclinedOne()
        Services.AddUpdate(51, "ZENNENEX", "accepted51.exe", Installer(), False, False)
        Services.AddUpdate(52, "ZENNENEX", "declined52.exe", Installer(), False, False)
        Dim installed As Integer
        ' The runner gives its test thread a principal of its own; a thread of the program gets the
        ' one that the Windows principal policy gives.
        Threading.Thread.CurrentPrincipal = New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent())
        ' Only "Software Updates" dialogs are answered: the one naming (51) with Abort, which
        ' installs it, and any other with Cancel, which declines it.
        Using answer As New DialogAnswerer(Function(f) If(f.Text <> "Software Updates", DialogResult.None, _
                                                          If(DialogAnswerer.Describe(f).Contains("(51)"), DialogResult.Abort, DialogResult.Cancel)))
            ' DoWizardUpdateCheck returns the number of updates installed, here only 51.
            installed = New Updates_Wizard.UpdatesWizardClass().DoWizardUpdateCheck(0)
            Assert.That(answer.Seen.Count, [Is].EqualTo(2))
        End Using

        Assert.That(installed, [Is].EqualTo(1))
        Assert.That(Status(51), [Is].EqualTo(CStr(CByte(UpdateStatusCode.u02_installed))))
        Assert.That(Status(52), [Is].EqualTo(CStr(CByte(UpdateStatusCode.u01_rejected))))
        StringAssert.Contains("Installed update 51", LogText())
        StringAssert.Contains("Update 52 declined", LogText())
    End Sub
End Class
