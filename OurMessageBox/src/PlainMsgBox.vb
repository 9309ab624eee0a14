''' <summary>
''' A modal message box with a title, a message and one to three buttons captioned by the caller.
''' ShowDialog returns OK for button 1, Cancel for button 2 and Abort for button 3; closing the box
''' any other way gives Cancel.
''' </summary>
Public Class PlainMsgBox
    Inherits System.Windows.Forms.Form

    Private Const TextWidth As Integer = 440

    Public Sub New(ByVal Title As String, ByVal Message As String, ByVal Button1 As String, _
                   Optional ByVal Button2 As String = Nothing, Optional ByVal Button3 As String = Nothing)
        MyBase.New()
        Dim MessageLabel As New Label
        Dim textSize As Size = TextRenderer.MeasureText(Message, Font, New Size(TextWidth, 0), TextFormatFlags.WordBreak)
        MessageLabel.Location = New Point(12, 12)
        MessageLabel.Size = New Size(TextWidth, textSize.Height + 8)
        MessageLabel.Text = Message
        Controls.Add(MessageLabel)

        ' Buttons sit right-aligned below the message, in the order given.
        Dim captions() As String = New String() {Button1, Button2, Button3}
        Dim results() As DialogResult = New DialogResult() {DialogResult.OK, DialogResult.Cancel, DialogResult.Abort}
        Dim count As Integer = 0
        For i As Integer = 0 To 2
            If captions(i) IsNot Nothing Then count = i + 1
        Next
        Dim buttonTop As Integer = MessageLabel.Bottom + 12
        For i As Integer = 0 To count - 1
            Dim b As New Button
            b.Text = captions(i)
            b.DialogResult = results(i)
            b.Size = New Size(130, 26)
            b.Location = New Point(12 + TextWidth - (count - i) * 136 + 6, buttonTop)
            Controls.Add(b)
            If i = 0 Then AcceptButton = b
        Next

        Text = Title
        ClientSize = New Size(TextWidth + 24, buttonTop + 38)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
    End Sub
End Class
