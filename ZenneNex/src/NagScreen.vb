' Keeps one shared dialog instance, built once by the shared constructor, which sets the message
' and attaches two links by character range. OurShowDialog shows that same instance modally, and
' the Buy link and Button1 close it by setting DialogResult on it.
Option Explicit On 
Friend Class NagScreen

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Shared NS As New NagScreen
    Shared Sub New()
        NS.LinkLabel1.Text = "Thank you for using Enhanced Windows Backup." & vbCrLf & vbCrLf & _
        "This software may be used free of charge" & vbCrLf & "(subject to the terms of the EULA)" & vbCrLf & vbCrLf & _
        "If this software is of value to you then we request that you purchase your copy for a small fee at" & vbCrLf & _
        "http://www.dorvadex.com/buy.htm " & vbCrLf & vbCrLf & _
        "After purchase you will not get this message at startup"

        ' Start offsets and lengths are character positions in the message above, so changing the
        ' text means recomputing them; LinkData identifies which link was clicked.
        NS.LinkLabel1.Links.Add(119, 4, "EULA")
        NS.LinkLabel1.Links.Add(228, 32, "Buy")

    End Sub

    Friend Shared Sub OurShowDialog()
        NS.ShowDialog()
    End Sub

    Friend Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Failures are swallowed; if the browser fails to start, DialogResult is never set and the
        ' dialog stays open.
        Try
            Select Case e.Link.LinkData
                Case "EULA"
                    EulaSolo.OurShow()
                Case "Buy"
                    System.Diagnostics.Process.Start("http://www.dorvadex.com/buy.htm")
                    System.Threading.Thread.Sleep(1000)
                    NS.DialogResult = DialogResult.OK
            End Select
        Catch
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        NS.DialogResult = DialogResult.OK
    End Sub
End Class
