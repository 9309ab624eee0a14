''' <summary>
''' A modal input box: a prompt, a help text below it and an edit box holding a default value.
''' </summary>
Public Class OurInputBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Kept as a field so that OurShow can read the entry after the dialog closes.
    ''' </summary>
    Private ReadOnly EntryBox As New TextBox

    ''' <summary>
    ''' Private, so the box can only be shown through OurShow.
    ''' </summary>
    Private Sub New(ByVal Prompt As String, ByVal Title As String, ByVal DefaultText As String, ByVal HelpText As String)
        MyBase.New()
        Dim PromptLabel As New Label
        PromptLabel.Text = Prompt
        PromptLabel.Location = New Point(12, 12)
        PromptLabel.Size = New Size(400, 20)
        Controls.Add(PromptLabel)

        Dim HelpLabel As New Label
        HelpLabel.Text = HelpText
        HelpLabel.Location = New Point(12, 36)
        ' The height follows the help text wrapped at 400 pixels, plus 8, so long help text pushes
        ' the edit box and buttons down.
        HelpLabel.Size = New Size(400, TextRenderer.MeasureText(HelpText, Font, New Size(400, 0), TextFormatFlags.WordBreak).Height + 8)
        Controls.Add(HelpLabel)

        EntryBox.Text = DefaultText
        EntryBox.Location = New Point(12, HelpLabel.Bottom + 8)
        EntryBox.Size = New Size(400, 20)
        Controls.Add(EntryBox)

        Dim OkButton As New Button
        OkButton.Text = "OK"
        OkButton.DialogResult = DialogResult.OK
        ' Both buttons sit 12 pixels below the edit box, with Cancel ending at 412 to align with
        ' the 400-pixel controls.
        OkButton.Location = New Point(246, EntryBox.Bottom + 12)
        OkButton.Size = New Size(80, 26)
        Controls.Add(OkButton)
        AcceptButton = OkButton

        Dim CancelButt As New Button
        CancelButt.Text = "Cancel"
        CancelButt.DialogResult = DialogResult.Cancel
        CancelButt.Location = New Point(332, EntryBox.Bottom + 12)
        CancelButt.Size = New Size(80, 26)
        Controls.Add(CancelButt)
        CancelButton = CancelButt

        Text = Title
        ' The client height ends 12 pixels below the buttons, so the form grows with the help
        ' text.
        ClientSize = New Size(424, OkButton.Bottom + 12)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Returns the text in the edit box when OK is pressed, or "" on Cancel.
    ''' </summary>
    Public Shared Function OurShow(ByVal Prompt As String, ByVal Title As String, ByVal DefaultText As String, ByVal HelpText As String) As String
        ' The text is read inside the Using block, before the form is disposed. OK with an empty
        ' box and Cancel both return "".
        Using box As New OurInputBox(Prompt, Title, DefaultText, HelpText)
            If box.ShowDialog() = DialogResult.OK Then Return box.EntryBox.Text
        End Using
        Return ""
    End Function
End Class
