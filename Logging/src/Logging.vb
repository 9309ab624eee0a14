' Keeps a ring buffer of recent timestamped status messages, passes each to a registered display
' callback, and appends every message to a log file under the common application data folder.
' SetupLogFile has to run before AddStatusMessage so that LogFilePath is set. A mutex serialises
' the buffer updates and file writes.
Option Explicit On

Imports System.Windows.Forms

Public Module Logging
    Public LogFilePath As String
    Public Const LogBufSize As Integer = 200
    ''' <summary>
    ''' Fixed 200-slot ring: LogBufIn is the next slot to write and LogBufN counts the filled slots,
    ''' capped at 200.
    ''' </summary>
    Public LogBuffer(LogBufSize - 1) As String
    Public LogBufIn As Integer = 0
    Public LogBufN As Integer = 0
    Public Delegate Sub ShowStatusMessage_DelegType(ByRef message As String)
    Friend ShowStatusMessageDeleg As ShowStatusMessage_DelegType

    Private OurDataFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\DorvaDex"

    'Logging
    Public LogMutex As New System.Threading.Mutex

    Public Sub MainFormLog(ByVal sm As ShowStatusMessage_DelegType)
        ShowStatusMessageDeleg = sm
    End Sub

    Public Sub AddStatusMessage(ByRef s As String, Optional ByVal HideFromUI As Boolean = False)
        Dim ss As String = System.DateTime.Now.ToString & " "
        LogMutex.WaitOne()

        If Not HideFromUI Then
            LogBuffer(LogBufIn) = ss & s
            ' Wraps after slot 199, so the 201st message overwrites slot 0, which holds the oldest
            ' entry.
            If LogBufIn >= (LogBufSize - 1) Then
                LogBufIn = 0
            Else
                LogBufIn += 1
            End If
            If LogBufN < LogBufSize Then LogBufN += 1
            If ShowStatusMessageDeleg IsNot Nothing Then ShowStatusMessageDeleg(ss & s)
        End If

        ' Any file error is swallowed, so the mutex is still released below.
        Try
            Dim LogFile As New System.IO.StreamWriter(LogFilePath, True)
            LogFile.WriteLine(ss & s)
            LogFile.Close()
        Catch
        End Try
        LogMutex.ReleaseMutex()
    End Sub

    Public Sub SetupLogFile()
        LogFilePath = OurDataFolder & "\Log\EWBlog.txt"

        Dim LogFile As New System.IO.FileInfo(LogFilePath)

        ' An existing log file at the old location beside the executable is moved here; otherwise
        ' an empty log is created.
        If Not LogFile.Exists Then
            Dim OldLogFile As New System.IO.FileInfo(Application.StartupPath & "\Log\EWBlog.txt")
            If OldLogFile.Exists Then
                Dim LogDir As New System.IO.DirectoryInfo(OurDataFolder & "\Log")
                LogDir.Create()
                OldLogFile.MoveTo(LogFilePath)
            Else
                Dim LogDir As New System.IO.DirectoryInfo(OurDataFolder & "\Log")
                If Not LogDir.Exists Then
                    LogDir.Create()
                End If
                LogFile.Create().Close()
            End If
        End If

        'Get rid of old location
        Dim LogDir2 As New System.IO.DirectoryInfo(Application.StartupPath & "\Log")
        ' Recursively deletes the old folder and everything left in it.
        If LogDir2.Exists Then LogDir2.Delete(True)
    End Sub
End Module
