Imports ZenneNex

''' <summary>
''' The job editor, the selections editor and the main window's job list and status log (ZenneNex, Logging).
''' </summary>
Public Class EditorTests
    ''' <summary>
    ''' The destination is a new folder with a trailing backslash, the same text that
    ''' MainForm_Fill_FormListsTheValidJobs expects to see back in Destination_Folder.Text.
    ''' </summary>
    <SetUp>
    Public Sub SetUp()
        FreshInstall()
        FreshSettings()
        Common.Curr.Destination_Folder = NewFolder() & "\"
    End Sub

    ''' <summary>
    ''' Slot 1 is loaded as a new job. Seven entries are tried in order, and each must return
    ''' DialogResult.No and show exactly one more message, the i-th containing messages(i). Only
    ''' then does keep value 3 save.
    ''' </summary>
    <Test>
    Public Sub SaveJob_RefusesEachBadEntryThenStoresANewJob()
        ' "DAILY BACKUP" in the third row differs from this name only in case, so that row shows
        ' that the duplicate-name check ignores case.
        Dim existing As Job
        existing.Valid = True : existing.Name = "Daily backup" : existing.Frequency = "Daily" : existing.TimeOfDay = "01:00"
        Dim added As Job
        added.Last_Run = Activation_Component.RegistrationGlobals.FirstDate
        ' As Add_Job leaves the new job's slot for the editor.
        Common.Curr.Jobs = {existing, added}
        Dim editor As New JobEditor
        editor.Load_Data(1, True)

        Using answer As New DialogAnswerer(DialogResult.OK)
            ' Each row holds name, frequency, time, keep type and keep value. Each row gets past
            ' the checks the row before it failed: "abc" is three characters, "bad/name" has a
            ' slash, then no frequency, a one-digit hour in "7:30", hour 24, and keep value 2
            ' where 3 is later accepted.
            Dim refusals = {({"abc", "", "", "", ""}), _
                            ({"bad/name", "", "", "", ""}), _
                            ({"DAILY BACKUP", "", "", "", ""}), _
                            ({"Weekly copy", "", "", "", ""}), _
                            ({"Weekly copy", "Daily", "7:30", "", ""}), _
                            ({"Weekly copy", "Daily", "24:00", "", ""}), _
                            ({"Weekly copy", "Daily", "07:30", "Files", "2"})}
            Dim messages = {"at least 4 chars", "may only include letters", "already a job with the same name", _
                            "must select a Frequency", "Time setting is invalid", "Time setting is invalid", "'keep' value"}
            For i As Integer = 0 To refusals.Length - 1
                Dim r = refusals(i)
                editor.JobNameBox.Text = r(0)
                editor.FrequencyBox.Text = r(1)
                editor.TimeBox.Text = r(2)
                ' Index 0 is used when no keep type is given and 1 otherwise; the saved job's
                ' Deletion_Policy is DeleteOldest, which is what index 1 gives.
                editor.DeletionPolicyBox.SelectedIndex = If(r(3) = "", 0, 1)
                editor.KeepTypeBox.Text = r(3)
                editor.KeepValueBox.Text = r(4)
                ' SaveJob is private, so it is reached by reflection. The failure message carries
                ' name, time and keep value so a failing row can be told apart.
                Assert.That(CallPrivate(editor, "SaveJob"), [Is].EqualTo(DialogResult.No), r(0) & " " & r(2) & " " & r(4))
                Assert.That(answer.Seen.Count, [Is].EqualTo(i + 1))
                StringAssert.Contains(messages(i), answer.Seen(i))
            Next

            editor.KeepValueBox.Text = "3"
            Assert.That(CallPrivate(editor, "SaveJob"), [Is].EqualTo(DialogResult.Yes))
        End Using
        ' The new job fills slot 1: Day stays empty for a Daily job, and File_Index is 1.
        Dim j As Job = Common.Curr.Jobs(1)
        Assert.That({j.Name, j.Frequency, j.TimeOfDay, j.Day, j.Keep_Type, j.Keep_Value}, [Is].EqualTo({"Weekly copy", "Daily", "07:30", "", "Files", "3"}))
        Assert.That(j.Deletion_Policy, [Is].EqualTo(CInt(Common.DeletionPolicy.DeleteOldest)))
        Assert.That(j.File_Index, [Is].EqualTo(1))
    End Sub

    ''' <summary>
    ''' In the saved file, an item marked "Yes" gets " /Exclude" after its path, an item marked " "
    ''' is written as the bare path, and the ticked System State box adds a final SystemState line.
    ''' LoadFile must rebuild the same rows, with " " again for items that are not excluded.
    ''' </summary>
    <Test>
    Public Sub SelectionsEditor_SavesTheBksThatLoadFileReadsBack()
        Dim path As String = Common.OurDataFolder & "\Selections\Nightly.bks"
        Dim editor As New SelectionsEditor
        editor.Filepath = path
        editor.BackupList.Items.Add("C:\Data\").SubItems.Add(" ")
        editor.BackupList.Items.Add("C:\Data\Temp\").SubItems.Add("Yes")
        editor.BackupList.Items.Add("C:\notes.txt").SubItems.Add(" ")
        editor.SystemStateCheckBox.Checked = True
        Raise(editor, "OkButton_Click")

        ' Comparing bytes checks the UTF-16 encoding and the CRLF endings too;
        ' Encoding.Unicode.GetBytes adds no byte-order mark, so the file must have none either.
        Assert.That(IO.File.ReadAllBytes(path), [Is].EqualTo(Text.Encoding.Unicode.GetBytes( _
            "C:\Data\" & vbCrLf & "C:\Data\Temp\ /Exclude" & vbCrLf & "C:\notes.txt" & vbCrLf & "SystemState" & vbCrLf)))

        Dim reader As New SelectionsEditor
        Assert.That(reader.LoadFile(path), [Is].True)
        Assert.That(reader.BackupList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text), _
                    [Is].EqualTo({"C:\Data\| ", "C:\Data\Temp\|Yes", "C:\notes.txt| "}))
        Assert.That(reader.SystemStateCheckBox.Checked, [Is].True)
    End Sub

    ''' <summary>
    ''' With "C:\Data\" already listed, the same path must be refused with a message yet return
    ''' True. A folder below it must ask about excluding, get Yes and set exclude to "Yes". An
    ''' unrelated folder must set " " without any dialog, so Seen stays at two.
    ''' </summary>
    <Test>
    Public Sub ProcessAdd_RefusesADuplicateAndOffersToExcludeAnItemBelowAnother()
        Dim editor As New SelectionsEditor
        editor.BackupList.Items.Add("C:\Data\").SubItems.Add(" ")
        Dim exclude As String = Nothing
        ' Only a dialog whose description mentions "exclude" gets Yes; every other dialog gets OK.
        Using answer As New DialogAnswerer(Function(f) If(DialogAnswerer.Describe(f).Contains("exclude"), DialogResult.Yes, DialogResult.OK))
            Assert.That(editor.ProcessAdd("C:\Data\", exclude, Nothing), [Is].True, "duplicate")
            StringAssert.Contains("This item is aleady in the list", answer.Seen(0))
            Assert.That(editor.ProcessAdd("C:\Data\Temp\", exclude, Nothing), [Is].False)
            Assert.That(exclude, [Is].EqualTo("Yes"))
            Assert.That(editor.ProcessAdd("C:\Other\", exclude, Nothing), [Is].False)
            Assert.That(exclude, [Is].EqualTo(" "))
            Assert.That(answer.Seen.Count, [Is].EqualTo(2))
        End Using
    End Sub

    ''' <summary>
    ''' Rows for valid jobs keep their array index (" 0", " 2"), so the invalid job at 1 leaves a
    ''' gap. Fresh, whose Last_Run is FirstDate, gets no last-run column at all; its empty day and
    ''' time still show as empty columns.
    ''' </summary>
    <Test>
    Public Sub MainForm_Fill_FormListsTheValidJobs()
        Dim ran As Job
        ran.Valid = True : ran.Name = "Ran" : ran.Frequency = "Weekly" : ran.Day = "Mon" : ran.TimeOfDay = "02:00"
        ran.Last_Run = New Date(2026, 1, 2, 3, 4, 5)
        Dim gone As Job
        gone.Name = "Gone"
        Dim fresh As Job
        fresh.Valid = True : fresh.Name = "Fresh" : fresh.Frequency = "Hourly"
        fresh.Last_Run = Activation_Component.RegistrationGlobals.FirstDate
        Common.Curr.Jobs = {ran, gone, fresh}
        Dim form As New MainForm
        form.Fill_Form()

        Dim rows = form.Job_List.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
        Assert.That(rows, [Is].EqualTo({" 0|Ran|Weekly|Mon|02:00|" & CStr(ran.Last_Run), " 2|Fresh|Hourly||"}))
        Assert.That(form.Destination_Folder.Text, [Is].EqualTo(Common.Curr.Destination_Folder))
    End Sub

    ''' <summary>
    ''' The share folder /tmp/no-such-share is never created, so the root check fails; the message
    ''' must be shown once and the destination box turns red.
    ''' </summary>
    <Test>
    Public Sub MainForm_RefusesADestinationWhoseRootDoesNotExist()
        Dim form As New MainForm
        Using answer As New DialogAnswerer(DialogResult.OK)
            Assert.That(CallPrivate(form, "Validate_Dest_Folder", "\\tmp\no-such-share\Backups\"), [Is].False)
            Assert.That(answer.Seen, Has.One.Contains("The backup destination drive or network share does not exist."))
        End Using
        Assert.That(form.Destination_Folder.ForeColor, [Is].EqualTo(Color.Red))
    End Sub

    <Test>
    Public Sub StatusLog_KeepsTheLast200LinesThatTheMainWindowReplaysNewestFirst()
        Dim log As String = NewLog()
        Logging.Logging.AddStatusMessage("hidden", True)
        For i As Integer = 1 To 205
            Logging.Logging.AddStatusMessage("line " & i)
        Next
        Dim form As New MainForm
        Activate(form)
        Logging.Logging.AddStatusMessage("after opening")
        Logging.Logging.MainFormLog(Nothing)

        ' Each item is cut to begin at "line ". For "after opening" IndexOf gives -1, so
        ' Substring(0) keeps the whole text, which is why only its end is checked.
        Dim shown = form.ListBox1.Items.Cast(Of String)().Select(Function(t) t.Substring(t.IndexOf(" line ") + 1)).ToArray()
        Assert.That(shown.Length, [Is].EqualTo(201))
        Assert.That(shown(0), Does.EndWith(" after opening"))
        Assert.That(shown.Skip(1), [Is].EqualTo(Enumerable.Range(6, 200).Reverse().Select(Function(i) "line " & i)))
        ' 207 file lines are the hidden message, the 205 numbered lines and "after opening".
        Assert.That(IO.File.ReadAllLines(log).Length, [Is].EqualTo(207))
        Assert.That(IO.File.ReadAllLines(log)(0), Does.EndWith(" hidden"))
    End Sub

    ''' <summary>
    ''' OurDataFolder is a private shared field, so it is set by reflection. The log under the data
    ''' folder, holding "current", must become LogFilePath unchanged, while the Log folder beside
    ''' the application goes along with its file.
    ''' </summary>
    <Test>
    Public Sub SetupLogFile_KeepsTheDataFolderLogAndRemovesTheOldLogFolderWithItsFile()
        Dim dataFolder As String = NewFolder()
        GetType(Logging.Logging).GetField("OurDataFolder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, dataFolder)
        IO.Directory.CreateDirectory(dataFolder & "/Log")
        IO.File.WriteAllText(dataFolder & "/Log/EWBlog.txt", "current")
        Dim oldFolder As String = Application.StartupPath & "/Log"
        IO.Directory.CreateDirectory(oldFolder)
        IO.File.WriteAllText(oldFolder & "/EWBlog.txt", "old")

        Logging.Logging.SetupLogFile()
        Assert.That(IO.File.ReadAllText(Logging.Logging.LogFilePath), [Is].EqualTo("current"))
        Assert.That(IO.Directory.Exists(oldFolder), [Is].False)
    End Sub
End Class
