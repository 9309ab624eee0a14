''' <summary>
''' Progress window for a single download. The caller passes in the byte count, and the form shows
''' percent, sizes, transfer rate and time left, then returns whether the user has asked to cancel.
''' The cancel flag is set by the button or by closing the form, and it is reported on the next
''' UpdateProgress call.
''' </summary>
Public Class DownloadProgress

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim Cancelled As Boolean
    Dim TotalBytes As Long
    Dim Started As Date
    Dim count As Integer
    Dim TimeLastUpdatedRates As Date
    Const MegaByte As Long = 1024 * 1024

    Public Sub New(ByRef Name As String, ByRef _TotalBytes As Long)
        MyBase.New()
        InitializeComponent()
        TitleLabel.Text = "Downloading update " + Name
        TotalBytes = _TotalBytes
        count = 0
    End Sub

    ''' <summary>
    ''' Above one megabyte it shows MB with one decimal; below that it shows whole KB from 100 KB
    ''' up, otherwise KB with one decimal, so 150,000 gives "146 KB" and 50,000 gives "48.8 KB".
    ''' </summary>
    Private Function SizeStr(ByRef Bytes As Long) As String
        If Bytes > MegaByte Then
            Return Format(Bytes / MegaByte, "0.0") + " MB"
        Else
            Dim KB As Integer = CInt(Bytes \ 1024)
            If KB > 99 Then Return KB & " KB"
            Return Format(Bytes / 1024.0, "0.0") + " KB"
        End If
    End Function

    ''' <summary>
    ''' Whole minutes are split off only above 60 seconds, so 125 gives "2 min 5 sec ".
    ''' </summary>
    Private Function TimeStr(ByVal secs As Long) As String
        Dim retval As String
        If secs > 60 Then
            Dim min As Integer
            min = CInt(secs \ 60)
            retval = CStr(min) + " min "
            secs -= min * 60
        End If
        retval = retval + CStr(secs) + " sec "
        Return retval
    End Function

    Public Function UpdateProgress(ByVal DownloadedBytes As Long) As Boolean
        Dim percent As Integer = CInt((DownloadedBytes * 100) \ TotalBytes)
        Me.Text = "Downloading " + CType(percent, String) + "%"
        Bar.Value = percent
        ProgressLabel1.Text = "Downloaded  " + SizeStr(DownloadedBytes) + " of  " + SizeStr(TotalBytes)
        count += 1
        ' The first call starts the clock for the average rate.
        If count = 1 Then
            Started = Now
            TimeLastUpdatedRates = Now
        End If
        ' Rates are recomputed at most once a second and not before the third call. The rate is
        ' the average since the first call, with one added to the elapsed seconds so that the
        ' first second cannot divide by zero.
        If count > 2 And Now.Ticks - TimeLastUpdatedRates.Ticks >= TimeSpan.TicksPerSecond Then
            TimeLastUpdatedRates = Now
            Dim TimeTakenSecs As Integer = CInt(Now.Ticks \ TimeSpan.TicksPerSecond - Started.Ticks \ TimeSpan.TicksPerSecond)
            Dim BytesLeft As Long = TotalBytes - DownloadedBytes
            Dim CurrentBytesPerSec As Integer = CInt(DownloadedBytes \ (TimeTakenSecs + 1))
            If CurrentBytesPerSec > 0 Then ProgressLabel2.Text = "Estimated time left  " + TimeStr(BytesLeft \ CurrentBytesPerSec)
            ProgressLabel3.Text = "Transfer rate  " + SizeStr(CurrentBytesPerSec) + "/Sec"
        End If
        Me.Refresh()
        Return Cancelled
    End Function

    Private Sub CancelButt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButt.Click
        Cancelled = True
        CancelButt.Enabled = False
    End Sub

    Private Sub DownloadProgress_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Cancelled = True
    End Sub

End Class
