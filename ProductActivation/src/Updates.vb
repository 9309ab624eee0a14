Option Explicit On

Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32


Public Module Updates
    Friend UpdateIDs() As Integer
    Friend UpdateStatus() As Byte
    Friend UpdatesThread As Threading.Thread
    Friend CheckUpdatesAuto As Boolean
    Private Sub DoCheckUpdates()
        ' OK, we need to check for any new updates available:
        Dim CheckUpdates As New Product_Activation.CheckUpdates_Live.CheckUpdates

        Dim result As String
        Try
            AddStatusMessage("Checking for updates")
            Dim a As System.Reflection.Assembly
            a = System.Reflection.Assembly.GetExecutingAssembly
            Dim AssemblyVersion As String
            AssemblyVersion = a.GetName.Version.ToString
            Dim U() As Product_Activation.CheckUpdates_Live.UpdateItem
            result = CheckUpdates.CheckUpdates(Product_ID, Product_tag, ProdSerialNumberB, AppVersionString, AssemblyVersion, System.Environment.OSVersion.Version.ToString & " " & OSname & OSedition, OS_SP_Level, Now, CheckUpdatesAuto, U)
            If result.StartsWith("Ok") = False Then
                ' Problem
                AddStatusMessage("Check for updates unusual reply: " & result)
                Exit Sub
            End If

            Dim count = 0
            If U Is Nothing Then
                count = 0
            Else
                count = U.Length
            End If

            Dim msg = "Checked for updates Ok, " & count & " updates available"
            If count > 0 Then msg = msg & "- processing"

            AddStatusMessage(msg)

            If count = 0 Then Exit Sub

            ReadRegUpdatesList()

            ' Having checked what new updates are offered, we now need to check which ones
            ' we actually need/install. For each run, we have a chache of provided updates.
            ' Each item that we check and update (or postpone, decline or defer) needs to
            ' mgirt a record set so we know whether to skip them next time, or whether something
            ' has not been done yet:

            ' Status codes:   Meaning
            '              0  User sais "Not now"
            '              1  User says "Decline"
            '              2  Install done and successful
            '              3  Install failed - no more retries
            '              4  No record yet
            '         5 or 6  Install started (retried next time)

            Dim count_OtherDone = 0
            Dim count_RejectedByUser = 0
            Dim count_PostponedNow = 0
            Dim count_Failures = 0
            Dim count_Retried As Integer = 0
            Dim count_FirstInstall As Integer = 0
            Dim count_M1 As Integer = 0
            Dim count_PreviouslyPostponed As Integer = 0
            Dim i As Integer
            For i = 0 To U.Length - 1
                Dim ind = -1 ' <- Update not in list
                If UpdateIDs IsNot Nothing Then ind = System.Array.IndexOf(UpdateIDs, U(i).Version_ID)
                Dim UpStat
                If ind = -1 Then
                    UpStat = 4
                Else
                    UpStat = UpdateStatus(ind)
                End If

                Select Case UpStat
                    Case 0 ' User postpones
                        ind = -1
                        UpStat = 4
                        count_PreviouslyPostponed += 1
                    Case 1 ' User says "Decline"
                        count_RejectedByUser += 1
                    Case 2 ' Already installed
                        count_OtherDone += 1
                    Case 3 ' Failure
                        count_Failures += 1
                    Case 4 ' Not Installed yet
                        count_FirstInstall += 1
                    Case Is < 7
                        UpStat += 1 ' Retry
                        count_Retried += 1
                    Case Else
                        UpStat = 3 ' Give up - no more retries - but its a failure.
                        count_Failures += 1
                End Select

                If UpStat = 4 Then ' Ask the user, unless the update is mandatory
                    If U(i).M1 Then
                        ' Mandetory
                        ' User wants to install!
                        count_M1 += 1
                        UpStat = 5
                    Else
                        ' Optional update
                        Dim msg2 = "New update/software available (" & CStr(U(i).Version_ID) & ") :" & vbCrLf _
                                & vbCrLf & U(i).Product_Name & "  v" & SafeSubstring(U(i).Version, 0, 3) & vbCrLf _
                                & vbCrLf & U(i).Description
                        Dim MyBox As New OurMessageBox.PlainMsgBox("Software Updates", msg2, "Not now", "Decline", "Download and Install")
                        Select Case MyBox.ShowDialog()
                            Case DialogResult.OK
                                ' Not Now
                                UpStat = 0
                                count_PostponedNow += 1
                            Case DialogResult.Cancel
                                ' Decline
                                UpStat = 1
                                count_RejectedByUser += 1
                            Case DialogResult.Abort
                                ' User wants to install!
                                UpStat = 5
                                count_M1 += 1
                        End Select
                    End If
                End If

                If ind = -1 OrElse UpStat <> UpdateStatus(ind) Then
                    WriteRegUpdate(CInt(U(i).Version_ID), CByte(UpStat))
                End If
                If UpStat >= 5 Then
                    ' Download!
                    Dim T = (Left(System.Environment.SystemDirectory, 3) & "ss8371682930.dat")
                    Using fs = File.Open(T, FileMode.Create, FileAccess.Write)
                    Dim buffer(1024 * 1024) As Byte  ' Chunk size
                    Dim DU As New Product_Activation.DownloadUpdate_Live.DownloadUpdate
                    Dim offset As Long = 0
                    Do While offset < U(i).Filesize
                        Dim length = U(i).Filesize - offset
                        If length > 1024 * 1024 Then length = 1024 * 1024
                        result = DU.DownloadUpdate(Product_ID, ProdSerialNumberB, U(i).Version_ID, U(i).P1, CLng(length), offset, buffer)
                        If result <> "Ok" Then
                            AddStatusMessage("Error downloading update: " & result)
                            Exit Sub
                        End If
                        fs.Write(buffer, 0, CInt(length))
                        offset = offset + length
                    Loop
                    ' Done!
                    fs.Close()
                    End Using

                    Dim fname = (Left(System.Environment.SystemDirectory, 3) & Path.GetFileName(U(i).Filename))
                    Dim FA As New FileInfo(fname)
                    If FA.Exists Then FA.Delete()

                    Dim FI As New FileInfo(T)
                    FI.MoveTo(fname)
                    AddStatusMessage("Installing update " & U(i).Version_ID)
                    Dim Proc As New Process
                    Proc.StartInfo.FileName = fname

                    If U(i).S1 Then
                        Proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    Else
                        Proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal ' Normal - not hidden
                    End If
                    Proc.StartInfo.Verb = "open"
                    Proc.StartInfo.Arguments = U(i).Parameters
                    Proc.Start()
                    Proc.WaitForExit()

                    Dim FD As New FileInfo(fname)
                    If FD.Exists Then FD.Delete()

                    ' A failed install keeps its "install started" status, so it is retried next time.
                    If Proc.ExitCode = 0 Then WriteRegUpdate(CInt(U(i).Version_ID), 2)
                End If
            Next
            AddStatusMessage("Updating finished: " & count_FirstInstall & " new updates, " & count_PreviouslyPostponed & " previously postponed, " & count_M1 & " first installs, " & count_Retried & " retried installs, " & count_OtherDone & " already installed, " & count_RejectedByUser & " rejected, " & count_Failures & " failed, " & count_PostponedNow & " postponed.")
        Catch ex As Exception
            AddStatusMessage("Checking for updates gave client exception: " & ex.Message)
            Exit Sub
        End Try
    End Sub
    Private Function ReadRegUpdatesList() As Boolean
        ' This BSaves even more regkey reading time as it separates open,close,etc from reading name.
        ' Open Registry 
        Dim RegKey As Microsoft.Win32.RegistryKey
        Dim SoftwareKey As RegistryKey
        Dim VendorKey As Microsoft.Win32.RegistryKey
        Dim UpdatesKey As Microsoft.Win32.RegistryKey
        Dim UpdatesNames() As String
        Try
            ' You must get the Local_machine object or else you wont see the '
            ' If your just doing CUR_user then you can just start at     '
            ' OpenSubKey. START SMALL AND WORK YOUR WAY DOWN. IT WONT WORK 
            ' AS IT TAKES LONGER TO GET CU_USER :(
            ' SOFTWARE\\Microsoft\\...
            ' Getting the LM This has ALL HKEY_LOCAL_MACHINE Registry Keys.
            RegKey = Registry.LocalMachine
            SoftwareKey = RegKey.OpenSubKey("SOFTWARE")
            VendorKey = SoftwareKey.OpenSubKey("DorvaDex")
            UpdatesKey = VendorKey.OpenSubKey("Updates")

            UpdatesNames = UpdatesKey.GetValueNames
            If UpdatesNames.Length = 0 Then
                GoTo CloseRegList
            End If

            ReDim UpdateIDs(UpdatesNames.Length - 1)
            Dim i As Integer
            For i = 0 To UpdatesNames.Length - 1
                UpdateIDs(i) = CInt(UpdatesNames(i))
            Next
        Catch
            If UpdatesKey IsNot Nothing Then UpdatesKey.Close()
            If VendorKey IsNot Nothing Then VendorKey.Close()
            If SoftwareKey IsNot Nothing Then SoftwareKey.Close()
            Return False
        End Try

        ' Use rather than Registry.GetKeyValue because it slows it down another 6ms:

        ReDim UpdateStatus(UpdateIDs.Length - 1)
        For i As Integer = 0 To UpdateIDs.Length - 1
            UpdateStatus(i) = CByte(Val(UpdatesKey.GetValue(CStr(UpdateIDs(i)))))
        Next

CloseRegList:
        UpdatesKey.Close()
        VendorKey.Close()
        SoftwareKey.Close()
        RegKey.Close()
        Return True ' Mini-Success
    End Function
    Private Sub WriteRegUpdate(ByVal id As Integer, ByVal Status As Byte)
        Dim RegKey As Microsoft.Win32.RegistryKey
        Dim SoftwareKey As Microsoft.Win32.RegistryKey
        Dim VendorKey As Microsoft.Win32.RegistryKey
        Dim UpdatesKey As Microsoft.Win32.RegistryKey

        ' Create subkey DorvaDex
        ' Create subkey of DorvaDex for the updates.
        RegKey = Registry.LocalMachine
        SoftwareKey = RegKey.OpenSubKey("SOFTWARE", True)
        VendorKey = SoftwareKey.CreateSubKey("DorvaDex")
        UpdatesKey = VendorKey.CreateSubKey("Updates")

        ' Write data to subkey:
        UpdatesKey.SetValue(CStr(id), Status)

        UpdatesKey.Close()
        VendorKey.Close()
        SoftwareKey.Close()
        RegKey.Close()
    End Sub
    Private Sub WriteRegistryUpdatesChecked(ByVal D As Date)
        UpdatesChecked = D
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            Dim SoftwareKey As Microsoft.Win32.RegistryKey
            Dim VendorKey As Microsoft.Win32.RegistryKey
            Dim ProductKey As Microsoft.Win32.RegistryKey

            ' Create subkey DorvaDex
            ' Create subkey of DorvaDex for this product.
            RegKey = Registry.LocalMachine
            SoftwareKey = RegKey.OpenSubKey("SOFTWARE", True)
            VendorKey = SoftwareKey.CreateSubKey("DorvaDex")
            ProductKey = VendorKey.CreateSubKey(Product_tag)

            ' Write data to subkey:
            ProductKey.SetValue("UpdatesChecked", D.Ticks \ TimeSpan.TicksPerSecond)

            ProductKey.Close()
            VendorKey.Close()
            SoftwareKey.Close()
            RegKey.Close()
        Catch ex As Exception
            MessageBox.Show("Error writing to registry", "DorvaDex Updates", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End Try
    End Sub
    Public Sub Check_Updates(ByVal AutoCheck As Boolean)
        Dim Interval As Long = TimeSpan.FromDays(21).Ticks

        ' If already checking - don't start again:
        If UpdatesThread IsNot Nothing AndAlso UpdatesThread.IsAlive Then
            AddStatusMessage("Cannot start a new updates check now as the previous one is still running")
            Exit Sub
        End If

        Dim Manual = Not AutoCheck
        Dim Overdue = ((Now.Ticks - UpdatesChecked.Ticks) > Interval)
        Dim CheckNow = Manual Or (Overdue And ((Now.Ticks - OriginalInstallDate.Ticks) > Interval))
        If CheckNow Then
            WriteRegistryUpdatesChecked(Now)
            CheckUpdatesAuto = AutoCheck
            UpdatesThread = New System.Threading.Thread(AddressOf DoCheckUpdates)
            UpdatesThread.Name = "DorvaDex_Updates"
            UpdatesThread.Start()
        End If
    End Sub

End Module
