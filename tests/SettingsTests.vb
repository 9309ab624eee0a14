Imports ZenneNex

''' <summary>
''' The configuration file (EWB_Config.xml) and the launch-at-login setting (ZenneNex).
''' </summary>
Public Class SettingsTests
    <SetUp>
    Public Sub SetUp()
        ' FreshInstall, then a new log file, then a data folder of the test's own. Save_Settings
        ' and Load_XML therefore read and write a config file that no other test touches.
        FreshInstall()
        NewLog()
        FreshSettings()
    End Sub

    <Test>
    Public Sub Save_SettingsThenLoad_XML_BringsBackTheJobsAndSettings()
        Dim lastRun As New Date(2026, 3, 4, 5, 6, 7, 891)
        ' Job is a value type, so the Dim alone gives an instance whose fields can be set at once,
        ' each starting at its default.
        Dim kept As Job
        kept.Valid = True : kept.Name = "Monthly docs" : kept.Frequency = "Monthly" : kept.Day = "last"
        kept.TimeOfDay = "23:15" : kept.Options = "x" : kept.Description = "My documents" : kept.Last_Run = lastRun
        kept.Keep_Type = "MBytes" : kept.Keep_Value = "500" : kept.Deletion_Policy = 2 : kept.On_Hold = True : kept.File_Index = 17
        Dim deleted As Job
        ' Valid is left False on this job. After the round trip only kept comes back, so
        ' Jobs.Length is 1.
        deleted.Name = "Deleted job"
        With Common.Curr
            ' Load_XML returns this folder with a trailing backslash added.
            .Destination_Folder = "/tmp/backups"
            .NTbackup_Filepath = "/opt/ntbackup.exe"
            .NTbackup_Window = 2
            .Jobs = {kept, deleted}
        End With
        Save_Settings()

        ' A new Settings replaces Curr, so every value checked below must have come from the file.
        Common.Curr = New Settings
        Assert.That(Load_XML(), [Is].True)

        With Common.Curr
            Assert.That(.Destination_Folder, [Is].EqualTo("/tmp/backups\"))
            Assert.That(.NTbackup_Filepath, [Is].EqualTo("/opt/ntbackup.exe"))
            Assert.That(.NTbackup_Window, [Is].EqualTo(2))
            Assert.That(.Jobs.Length, [Is].EqualTo(1))
            Dim j As Job = .Jobs(0)
            Assert.That({j.Name, j.Frequency, j.Day, j.TimeOfDay, j.Options, j.Description, j.Keep_Type, j.Keep_Value}, _
                        [Is].EqualTo({"Monthly docs", "Monthly", "last", "23:15", "x", "My documents", "MBytes", "500"}))
            ' Only whole seconds survive, so the 891 milliseconds are dropped.
            Assert.That(j.Last_Run, [Is].EqualTo(New Date(2026, 3, 4, 5, 6, 7)), "kept to the second")
            Assert.That(j.Deletion_Policy, [Is].EqualTo(2))
            Assert.That(j.On_Hold, [Is].True)
            Assert.That(j.File_Index, [Is].EqualTo(17))
            Assert.That(j.Valid, [Is].True)
        End With
        ' Load_XML also sets Prev, the copy against which Curr is compared.
        Assert.That(CBool(Common.Curr.CompareTo(Common.Prev)), [Is].True, "the loaded settings are the baseline")
    End Sub

    <Test>
    Public Sub Load_XML_WithoutAFileLoadsTheDefaultsAndKeepsAFileThatIsNotXml()
        ' Keeps the thread that re-checks the Run key 30 seconds later out of the test.
        OptionsMod.RegAddCheckPending = True
        Try
            ' With no config file, a "Warning" dialog appears. OK lets Load_XML return False with
            ' the default settings in Curr.
            Using answer As New DialogAnswerer(Function(f) If(f.Text = "Warning", DialogResult.OK, DialogResult.None))
                Assert.That(Load_XML(), [Is].False)
                Assert.That(answer.Seen, Has.One.Contains("If this is the first time that you have used Enhanced Windows Backup"))
            End Using
            ' The defaults: C:\Temp\ as the destination and no jobs at all.
            Assert.That(Common.Curr.Destination_Folder, [Is].EqualTo("C:\Temp\"))
            Assert.That(Common.Curr.Jobs, [Is].Null)

            ' Exit instead of Continue ends the program's start.
            Using answer As New DialogAnswerer(Function(f) If(f.Text = "Warning", DialogResult.Cancel, DialogResult.None))
                ' Cancelling the same warning makes Load_XML throw an exception whose message is
                ' "Ok".
                Assert.That(Sub() Load_XML(), Throws.Exception.With.Message.EqualTo("Ok"))
            End Using
        Finally
            OptionsMod.RegAddCheckPending = False
        End Try

        ' A file that is there but is not XML ends the start and stays for the user to mend.
        Dim file As String = Common.OurDataFolder & "\EWB_Config.xml"
        ' The file exists but is not XML.
        IO.File.WriteAllText(file, "Jobs: nightly, weekly")
        ' Every dialog would be answered OK, yet none appears. The unreadable file goes straight
        ' to an exception naming its path, and the file is left unchanged.
        Using answer As New DialogAnswerer(DialogResult.OK)
            Assert.That(Sub() Load_XML(), Throws.Exception.With.Message.StartsWith("The configuration file " & file & " could not be read."))
            Assert.That(answer.Seen, [Is].Empty)
        End Using
        Assert.That(IO.File.ReadAllText(file), [Is].EqualTo("Jobs: nightly, weekly"))
    End Sub

    ''' <summary>
    ''' Reads the program's value from the machine-wide Run key. It returns Nothing once the value
    ''' is removed.
    ''' </summary>
    Private Shared Function RunValue() As Object
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            Return k.GetValue("ZENNENEX")
        End Using
    End Function

    <Test>
    Public Sub LaunchAtLogin_WritesAndRemovesTheRunKeyValue()
        ' The Run value is the program's executable in Application.StartupPath, quoted, followed
        ' by /Q /START.
        OptionsMod.RegStartupAddInner()
        Assert.That(RunValue(), [Is].EqualTo("""" & Application.StartupPath & "\ZenneNex.exe"" /Q /START"))
        ' RegStartupRead is True only when the program named in the value exists. Under the test
        ' runner that file may be missing, so the expected result follows File.Exists.
        Assert.That(OptionsMod.RegStartupRead(), [Is].EqualTo(IO.File.Exists(Application.StartupPath & "/ZenneNex.exe")), _
                    "a path with no program behind it counts as absent")

        ' The value now points at a program file that sits beside the tests and exists, so the
        ' read returns True.
        Dim program As String = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "ZenneNex.exe")
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            k.SetValue("ZENNENEX", """" & program & """ /Q /START")
        End Using
        Assert.That(OptionsMod.RegStartupRead(), [Is].True)

        ' After removal the value is gone, and RegStartupRead returns False.
        OptionsMod.RegStartupRemove()
        Assert.That(RunValue(), [Is].Null)
        Assert.That(OptionsMod.RegStartupRead(), [Is].False)
    End Sub
End Class
