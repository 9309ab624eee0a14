''' <summary>
''' Shows error text in a read-only box that the user can select and copy from, with an OK button.
''' </summary>
Public Class ErrorTextBox
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal ErrorText As String)
        MyBase.New()
        Dim Box As New TextBox
        Box.Multiline = True
        Box.ReadOnly = True
        Box.ScrollBars = ScrollBars.Vertical
        Box.Location = New Point(12, 12)
        Box.Size = New Size(560, 300)
        ' Lines end in CR LF on Windows; a lone LF is widened so the box breaks the line here too.
        Box.Text = ErrorText.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Controls.Add(Box)

        Dim OkButton As New Button
        OkButton.Text = "OK"
        OkButton.DialogResult = DialogResult.OK
        OkButton.Size = New Size(90, 26)
        OkButton.Location = New Point(482, 324)
        Controls.Add(OkButton)
        AcceptButton = OkButton

        Text = "Error"
        ClientSize = New Size(584, 362)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
    End Sub
End Class
