Imports System.Diagnostics
Imports System.Threading
Imports System.IO
Imports Microsoft.Win32
Imports Updates_Component.CommonToAll
Imports Activation_Component

Public Module UpdatesCommon

    ''' <summary>
    ''' Callback for user notices; UpdatesComponentLoad stores it and AutoUpdateCheck calls it when
    ''' manual updates are found.
    ''' </summary>
    Public Delegate Sub AppNotifyBalloon_CBK(ByRef title As String, ByRef message As String)

    ''' <summary>
    ''' Count of active update work, changed here through Interlocked; AutoUpdateCheck proceeds only
    ''' when its increment yields 1.
    ''' </summary>
    Public UpdatingInProgress As Integer

    ''' <summary>
    ''' Each update's status is stored as one registry value; 4 to 6 are the attempt states that
    ''' count as pending, and 7 ends the retries.
    ''' </summary>
    Public Enum UpdateStatusCode
        u00_new
        u01_rejected
        u02_installed
        u03_install_failed
        u04_first_attempt
        u05_retry2
        u06_retry3
        u07_failed_after_3_tries
        u08_previously_postponed
    End Enum

    ''' <summary>
    ''' Holds the last list the service offered; a failed check leaves it unchanged, and an Ok reply
    ''' with no items sets it to Nothing.
    ''' </summary>
    Public UpdateItems() As CheckUpdates.UpdateItem
    Friend SilentMandatoryCount As Integer = 0
    Public UserUpdatesCount As Integer = 0
    Friend UpdatesChecked As DateTime
    Friend NextUpdatesCheck As DateTime
    Friend UpdatesServiceUrl As String
    Friend AppNotifyBalloon As AppNotifyBalloon_CBK

    ''' <summary>
    ''' Asks the web service which updates apply to this product, serial, versions and OS; on an Ok
    ''' reply it records the check time and merges stored statuses into UpdateItems.
    ''' </summary>
    Public Sub DoCheckUpdates(ByVal CheckUpdatesAuto As Boolean, ByVal _AppCyclesCompleted As Integer)
        Dim ups() As CheckUpdates.UpdateItem

        Dim ws As New CheckUpdates.CheckUpdates
        ws.Url = UpdatesServiceUrl & "/CheckUpdates.asmx"

        Dim result As String
        Try
            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            Dim asmversion As String = asm.GetName.Version.ToString
            result = ws.CheckUpdates(Product_ID, Product_tag, ProdSerialNumberB, AppVersion, asmversion, _
                     Environment.OSVersion.Version.ToString & " " & OSname & OSedition, OS_SP_Level, _
                     Now, CheckUpdatesAuto, ups, _AppCyclesCompleted)
        Catch ex As Exception
            Logging.AddStatusMessage("Checking for updates gave client exception: " & ex.Message, False)
            ' A client-side failure returns before anything is written, so UpdatesChecked and
            ' UpdateItems keep their previous values.
            Exit Sub
        End Try

        If result.StartsWith("Ok") Then
            Dim OfferedCount As Integer
            If ups Is Nothing Then
                OfferedCount = 0
            Else
                OfferedCount = ups.Length
            End If
            ' The check time is stored for any Ok reply, even one offering nothing, which restarts
            ' the 21-day fallback in AutoUpdateCheck.
            WriteRegistryUpdatesChecked(Now)
            If OfferedCount > 0 Then
                Dim Id() As Integer
                Dim St() As Byte
                ReadRegUpdatesList(Id, St)
                If Not Id Is Nothing Then
                    Dim ui As CheckUpdates.UpdateItem
                    Dim x As Integer
                    For Each ui In ups
                        ' Stored ids are matched by Version_ID; an id absent from the registry
                        ' starts as u00_new.
                        x = Array.IndexOf(Id, ui.Version_ID)
                        If x = -1 Then
                            ui.OldStatus = UpdateStatusCode.u00_new
                        Else
                            ui.OldStatus = St(x)
                        End If
                        ' A status that no later step moves is kept as it is stored.
                        ui.NewStatus = ui.OldStatus
                    Next
                End If
                Redim UpdateItems(ups.length-1)
                ups.CopyTo(UpdateItems, 0)
            Else
                UpdateItems = Nothing
            End If
        Else
            Logging.AddStatusMessage("Check for updates unusual reply: " & result, False)
        End If

    End Sub

    ''' <summary>
    ''' Advances NewStatus for the selected items and returns how many are in an attempt state;
    ''' Manual False selects items that are both S1 and M1, and Manual True selects the rest.
    ''' </summary>
    Public Function CountUpdates(ByVal Manual As Boolean) As Integer
        Dim c As Integer
        If Not UpdateItems Is Nothing Then
            Dim ud As CheckUpdates.UpdateItem
            For Each ud In UpdateItems
                ' Xor acts as the selector: Manual False with S1 and M1 both True gives True,
                ' while Manual True with the same item gives False and skips it.
                If Manual Xor (ud.S1 And ud.M1) Then
                    ' The next status comes from OldStatus, so repeated calls give the same
                    ' result; u05_retry2 becomes u06_retry3 and is counted, while u06_retry3
                    ' becomes u07_failed_after_3_tries and is not.
                    Select Case ud.OldStatus
                        Case UpdateStatusCode.u00_new, UpdateStatusCode.u08_previously_postponed
                            ud.NewStatus = UpdateStatusCode.u04_first_attempt
                        Case UpdateStatusCode.u04_first_attempt, UpdateStatusCode.u05_retry2, UpdateStatusCode.u06_retry3
                            ud.NewStatus = ud.OldStatus + 1
                    End Select
                    If ud.NewStatus >= UpdateStatusCode.u04_first_attempt And ud.NewStatus <= UpdateStatusCode.u06_retry3 Then
                        c += 1
                    End If
                End If
            Next
        End If
        Return c
    End Function


    Private StartTime As DateTime
    Private Function Tnow() As String
        Return ((Now.Ticks - StartTime.Ticks) \ TimeSpan.TicksPerMillisecond).ToString & " "
    End Function

    Public DownloadProgressBytes As Long

    Private Const DwnThreads As Integer = 2
    Dim DwnThread(DwnThreads - 1) As Thread

    ''' <summary>
    ''' Ten buffer indices, 0 to 9, circulate between the two queues; each buffer carries at most
    ''' one BufSize chunk.
    ''' </summary>
    Private Const Buffers As Integer = 10
    ''' <summary>
    ''' The order of the members matters: DownloadOneUpdate waits while a state is below Filled, so
    ''' both Filled and DwnError end its wait.
    ''' </summary>
    Enum BufferStates
        Empty
        Filling
        Filled
        DwnError
    End Enum
    Dim BufferState(Buffers) As BufferStates
    Private Const BufSize As Integer = 16 * 1024
    Dim Buffer(Buffers)() As Byte

    Private ThreadLock As New Object
    Private DwnCancelled As Boolean
    Private DownloadError As String
    ''' <summary>
    ''' EmpBufQ holds indices free for a worker to fill; PendBufQ holds indices handed to workers,
    ''' in ascending file-offset order.
    ''' </summary>
    Private EmpBufQ As New OurQueue(Buffers)
    Private PendBufQ As New OurQueue(Buffers)
    Private DwnNext As Long
    Private DwnUi As CheckUpdates.UpdateItem
    Private ThreadsFinished As Integer = 0

    ''' <summary>
    ''' Two worker threads fetch BufSize chunks into buffers while this thread writes them in offset
    ''' order to a temp file, which is then renamed to ui.Filename's name in the temp folder.
    ''' Returns "Ok", "Cancelled" or an error message.
    ''' </summary>
    Public Function DownloadOneUpdate(ByRef ui As CheckUpdates.UpdateItem, ByRef filepath As String, ByRef Cancelled As Boolean) As String
        Dim s As String = System.IO.Path.GetTempFileName
        Dim DirPart As String = SafeSubstring(s, 
                                    0, 
                                    s.LastIndexOf("\") + 1)
        Dim outfs As System.IO.Stream = System.IO.File.Open(s, IO.FileMode.Create, IO.FileAccess.ReadWrite)

        StartTime = Now

        'Start REALLY SIMPLE version
        Dim amtdone As Long = 0
        Dim bytesreq As Long
        Dim bytesrec As Long
        DwnNext = 0
        DwnUi = ui

        ' Empty buffer queues
        While EmpBufQ.Length > 0
            EmpBufQ.Dequeue()
        End While
        While PendBufQ.Length > 0
            PendBufQ.Dequeue()
        End While
        For i = 0 To Buffers - 1
            BufferState(i) = BufferStates.Empty
            EmpBufQ.Enqueue(i)
        Next

        ThreadsFinished = 0
        DwnCancelled = False

        amtdone = 0
        DownloadError = ""

        For dwnthreadcount As Integer = 0 To DwnThreads - 1
            System.Console.WriteLine(Tnow() & "Creating thread " & dwnthreadcount)
            DwnThread(dwnthreadcount) = New Thread(AddressOf DownloadWorkerThread)
            DwnThread(dwnthreadcount).Name = dwnthreadcount & "_download_worker"
            DwnThread(dwnthreadcount).Priority = ThreadPriority.AboveNormal
            DwnThread(dwnthreadcount).Start()
        Next

        While True

            ' Uses the same size rule as the workers so each write matches the chunk in that
            ' buffer; for a Filesize of 40000 the sizes are 16384, 16384 and 7232, then 0 ends the
            ' loop.
            bytesreq = ui.Filesize - amtdone
            If bytesreq > BufSize Then bytesreq = BufSize
            If bytesreq = 0 Then Exit While

            ' The head of PendBufQ is the chunk at the lowest unwritten offset, because workers
            ' enqueue under the same lock that assigns offsets.
            Dim i As Integer = CType(PendBufQ.Dequeue, Integer)
            While BufferState(i) < BufferStates.Filled
                System.Threading.Thread.Sleep(10)
            End While

            ' On a worker error or a cancel, DwnCancelled tells the workers to stop at their next
            ' hand-out, and pending indices go back to EmpBufQ until both workers have counted
            ' themselves finished.
            If BufferState(i) = BufferStates.DwnError Or Cancelled Then
                DwnCancelled = True
                EmpBufQ.Enqueue(i)
                While ThreadsFinished < DwnThreads
                    If PendBufQ.Length > 0 Then
                        EmpBufQ.Enqueue(PendBufQ.Dequeue)
                    End If
                    System.Threading.Thread.Sleep(10)
                End While
                outfs.Close()
                If Cancelled Then
                    Return "Cancelled"
                Else
                    Return DownloadError
                End If
            End If

            outfs.Write(Buffer(i), 0, CInt(bytesreq))
            BufferState(i) = BufferStates.Empty
            EmpBufQ.Enqueue(i)

            amtdone += bytesreq

        End While

        outfs.Close()

        Thread.Sleep(1000)

        Try
            ' MoveTo fails if the destination exists, so an earlier file with that name is deleted
            ' first.
            Dim p As String = DirPart & Path.GetFileName(ui.Filename)
            Dim infi As New FileInfo(p)
            If infi.Exists Then
                infi.Delete()
            End If
            Dim outfi As New FileInfo(s)
            outfi.MoveTo(p)
        Catch ex As Exception
            Dim msg As String = "Error finalising downloaded update file. "
            Logging.AddStatusMessage(msg & ex.Message, False)
            Return msg
        End Try

        ' filepath is set only on this success path.
        filepath = DirPart & Path.GetFileName(ui.Filename)
        Return "Ok"

    End Function

    ''' <summary>
    ''' Each worker loops: it takes a free buffer, claims the next offset and size, and fetches that
    ''' chunk into the buffer. Its number comes from the first character of its thread name
    ''' ("1_download_worker" gives 1) and appears only in trace output.
    ''' </summary>
    Private Sub DownloadWorkerThread()
        Dim myident As Integer = CType(Val(Thread.CurrentThread.Name.Substring(0, 1)), Integer)
        Console.WriteLine(Tnow() & "Thread " & myident & " starting")
        While True

            'Start transfer of a portion of the file
            Dim bytesreq As Long
            Dim offset As Long
            Dim i As Integer = CType(EmpBufQ.Dequeue, Integer)
            ' Claiming an offset and enqueueing the buffer in one lock keeps PendBufQ in offset
            ' order: if worker 0 claims offset 0, worker 1 then claims 16384 and is queued behind
            ' it.
            SyncLock ThreadLock
                offset = DwnNext
                bytesreq = DwnUi.Filesize - DwnNext
                If bytesreq > BufSize Then
                    bytesreq = BufSize
                End If
                DwnNext = DwnNext + bytesreq
                BufferState(i) = BufferStates.Filling
                PendBufQ.Enqueue(i)
            End SyncLock
            ' A zero-size claim means the whole file has been handed out; its index stays in
            ' PendBufQ in the Filling state and is not written.
            If bytesreq = 0 Or DwnCancelled Then
                Console.WriteLine(Tnow() & "Thread " & myident & " finished")
                Exit While
            End If

            Dim t0 As DateTime = Now

            'Start download via soap - get data array
            ReDim Buffer(i)(0)
            Dim ws As New Updates_Component.DownloadUpdate.DownloadUpdate
            ws.Url = UpdatesServiceUrl & "/DownloadUpdate.asmx"

            Dim response As String
            Try
                response = ws.DownloadUpdate(Product_ID, ProdSerialNumberB, _
                    DwnUi.Version_ID, DwnUi.P1, bytesreq, offset, Buffer(i))
            Catch ex As Exception
                Console.WriteLine(Tnow() & "Thread " & myident & " exception during download")
                BufferState(i) = BufferStates.DwnError
                If Not DwnCancelled Then
                    DwnCancelled = True
                    DownloadError = ex.Message
                End If
                Exit While
            End Try

            SyncLock ThreadLock
                DownloadProgressBytes += bytesreq
            End SyncLock

            If response <> "Ok" Then
                Console.WriteLine(Tnow() & "Thread " & myident & " download result not Ok - " & response)
                BufferState(i) = BufferStates.DwnError
                If Not DwnCancelled Then
                    DwnCancelled = True
                    DownloadError = response
                End If
                Exit While
            End If

            Console.WriteLine(Tnow() & "Thread:" & myident & _
                                        " Buffer:" & i & _
                                        " Offset:" & offset & _
                                        " Msecs:" & ((Now.Ticks - t0.Ticks)\ TimeSpan.TicksPerMillisecond) & _
                                        " completed download ok")
            ' Set last, once the data is in the buffer, so the writer reads only a complete chunk.
            BufferState(i) = BufferStates.Filled
        End While
        ' Counted with Interlocked because the workers finish independently; DownloadOneUpdate's
        ' cancel path waits for this to reach DwnThreads.
        Interlocked.Increment(ThreadsFinished)
    End Sub

    ''' <summary>
    ''' Runs the downloaded file with ui.Parameters, hidden when S1 is set, and waits for it to
    ''' exit. A start failure returns a message, while a non-zero exit code is only logged, so the
    ''' update is still marked u02_installed and its file deleted.
    ''' </summary>
    Public Function InstallUpdate(ByVal ui As CheckUpdates.UpdateItem, ByRef filepath As String) As String
        Dim proc As New Process
        proc.StartInfo.FileName = filepath
        If ui.S1 Then
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        Else
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        End If
        proc.StartInfo.Verb = "open"
        proc.StartInfo.Arguments = ui.Parameters

        Dim r As Integer
        Try
            proc.Start()
            proc.WaitForExit()
            r = proc.ExitCode
        Catch ex As Exception
            Dim msg As String = "Error whilst running update. "
            Logging.AddStatusMessage(msg & ex.Message, False)
            Return msg
        End Try

        If r <> 0 Then
            Logging.AddStatusMessage("Warning: update installer returned non-zero exit code " & r, False)
        End If

        WriteRegUpdate(ui.Version_ID, UpdateStatusCode.u02_installed)

        ' Do some tidying up
        Thread.Sleep(1000)
        Dim infi As New FileInfo(filepath)
        If infi.Exists Then
            infi.Delete()
        End If

        Return "Ok"
    End Function


    ''' <summary>Should be called by the main program at component load.</summary>
    Public Sub UpdatesComponentLoad(ByRef _AppNotifyBalloon As AppNotifyBalloon_CBK)

        ' The setting picks the service base URL; any value other than the named ones is used
        ' directly as the URL.
        Select Case RegistrationGlobals.UpdatesServiceSetting
            Case "dev"
                UpdatesServiceUrl = "http://devhost.example/dorvadex_dev"
            Case "live", "default live"
                UpdatesServiceUrl = "http://www.dorvadex.example"
            Case Else
                UpdatesServiceUrl = RegistrationGlobals.UpdatesServiceSetting
        End Select

        ReadUpdatesTimeRegValues()
        AppNotifyBalloon = _AppNotifyBalloon

    End Sub


    ''' <summary>
    ''' Writes the status under the vendor's Updates key in the local machine hive, with the update
    ''' id as the value name; SetValue stores a Byte as a string, which ReadRegUpdatesList parses
    ''' back with Val. Errors are not caught here.
    ''' </summary>
    Public Sub WriteRegUpdate(ByVal id As Integer, ByVal Status As Byte)
        Dim lm As RegistryKey = Registry.LocalMachine
        Dim software As RegistryKey = lm.OpenSubKey("SOFTWARE", True)
        Dim vendor As RegistryKey = software.CreateSubKey("DorvaDex")
        Dim updates As RegistryKey = vendor.CreateSubKey("Updates")
        updates.SetValue(id, Status)
        updates.Close()
        vendor.Close()
        software.Close()
        lm.Close()
    End Sub


    ''' <summary>
    ''' Loads both timing values, stored as tick counts, from the product key; if that key cannot be
    ''' opened, UpdatesChecked and NextUpdatesCheck keep their values.
    ''' </summary>
    Friend Sub ReadUpdatesTimeRegValues()
        Dim lm As RegistryKey
        Dim software As RegistryKey
        Dim vendor As RegistryKey
        Dim product As RegistryKey
        Try
            lm = Registry.LocalMachine
            software = lm.OpenSubKey("SOFTWARE")
            vendor = software.OpenSubKey("DorvaDex")
            product = vendor.OpenSubKey(Product_tag)
        Catch
        End Try
        If Not product Is Nothing Then
            Dim s As String

            Try
                s = CStr(product.GetValue("UpdatesChecked"))
                ' A value containing a date separator leaves UpdatesChecked as it is; any read or
                ' parse failure falls to the catch and becomes tick 0.
                If s.IndexOfAny(DateSeparatorChars) <> -1 Then
                    UpdatesChecked = UpdatesChecked
                Else
                    UpdatesChecked = New DateTime(CLng(s))
                End If
            Catch
                UpdatesChecked = New DateTime(0)
            End Try

            Try
                s = CStr(product.GetValue("NextUpdatesCheck"))
                NextUpdatesCheck = New DateTime(CLng(s))
            Catch ex As Exception
                NextUpdatesCheck = New DateTime(0)
            End Try

            product.Close()
            vendor.Close()
            software.Close()
            lm.Close()
        Else
            If Not vendor Is Nothing Then vendor.Close()
            If Not software Is Nothing Then software.Close()
        End If
    End Sub


    ''' <summary>
    ''' Returns parallel arrays of update ids (the value names) and their statuses; an empty Updates
    ''' key returns True with Index left as passed, and an open or parse failure returns False.
    ''' </summary>
    Private Function ReadRegUpdatesList(ByRef Index() As Integer, ByRef Status() As Byte) As Boolean
        Dim lm As RegistryKey
        Dim software As RegistryKey
        Dim vendor As RegistryKey
        Dim updates As RegistryKey
        Try
            lm = Registry.LocalMachine
            software = lm.OpenSubKey("SOFTWARE")
            vendor = software.OpenSubKey("DorvaDex")
            updates = vendor.OpenSubKey("Updates")
            Dim vn() As String = updates.GetValueNames()
            If vn.Length = 0 Then
                GoTo ReadSuccess
            End If
            ReDim Index(vn.Length - 1)
            For i As Integer = 0 To vn.Length - 1
                Index(i) = CType(vn(i), Integer)
            Next
        Catch
            If Not updates Is Nothing Then updates.Close()
            If Not vendor Is Nothing Then vendor.Close()
            If Not software Is Nothing Then software.Close()
            Return False
        End Try

        ReDim Status(Index.Length - 1)
        For i As Integer = 0 To Index.Length - 1
            ' Val reads the stored string, so a non-numeric value gives status 0, which is
            ' u00_new.
            Status(i) = CType(Val(updates.GetValue(CStr(Index(i)))), Byte)
        Next
ReadSuccess:
        updates.Close()
        vendor.Close()
        software.Close()
        lm.Close()

        Return True
    End Function

    Friend Sub WriteRegistryUpdatesChecked(ByVal D As DateTime)
        UpdatesChecked = D
        Try
            Dim lm As RegistryKey = Registry.LocalMachine
            Dim software As RegistryKey = lm.OpenSubKey("SOFTWARE", True)
            Dim vendor As RegistryKey = software.CreateSubKey("DorvaDex")
            Dim product As RegistryKey = vendor.CreateSubKey(Product_tag)
            product.SetValue("UpdatesChecked", D.Ticks)
            product.Close()
            vendor.Close()
            software.Close()
            lm.Close()
        Catch ex As Exception
            Logging.AddStatusMessage("Error writing updates checked info to registry " & ex.Message, False)
        End Try
    End Sub

    Friend Sub WriteRegistryNextUpdatesCheck(ByVal days As Long)
        ' Adds whole days in ticks; 14 days adds 14 × 864,000,000,000 = 12,096,000,000,000 ticks.
        Dim tse As Long = Now.Ticks + (TimeSpan.TicksPerDay * days)
        NextUpdatesCheck = New DateTime(tse)
        Try
            Dim lm As RegistryKey = Registry.LocalMachine
            Dim software As RegistryKey = lm.OpenSubKey("SOFTWARE", True)
            Dim vendor As RegistryKey = software.CreateSubKey("DorvaDex")
            Dim product As RegistryKey = vendor.CreateSubKey(Product_tag)
            product.SetValue("NextUpdatesCheck", tse)
            product.Close()
            vendor.Close()
            software.Close()
            lm.Close()
        Catch ex As Exception
            Logging.AddStatusMessage("Error writing next updates check to registry " & ex.Message, False)
        End Try
    End Sub


End Module
