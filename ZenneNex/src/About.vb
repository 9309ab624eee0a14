Imports System.Reflection
Imports Activation_Component.RegistrationGlobals

Public Class About
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Me.DialogResult = DialogResult.OK


    End Sub

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim thisAssembly As [Assembly] = [Assembly].GetEntryAssembly()

        Dim cS As String
        Dim Ver As String = thisAssembly.GetName.Version.ToString

        ' The designer text holds literal "\r" markers, which become real line breaks here before
        ' the version, serial number and licence are appended.
        cS = (InfoBox.Text.Replace("\r", vbNewLine) & "v") & Ver & (vbNewLine & vbNewLine & "Serial Number ") & _
              ProdSerialNumber & (vbNewLine & vbNewLine) & LicenseDescription() & vbNewLine
        InfoBox.Text = cS

        Button1.Focus()
    End Sub

    ' A buffer for the keys. 
    Dim Keys(4) As Char

    ' The secret key sequence : extrA. 
    Dim HiddenKeySequence() As Char = {"e"c, "x"c, "t"c, "r"c, "A"c}

    ' Add a key to the buffer. 
    Private Sub AddKey(ByVal ch As Char)
        ' Shift the keys up. 
        Dim i As Integer
        ' Keys holds the last five typed characters, oldest first, so after the shift Keys(4)
        ' takes the newest.
        For i = 0 To 3
            Keys(i) = Keys(i + 1)
        Next i

        ' Add the new key. 
        Keys(4) = ch
    End Sub

    ' Return True if the indicated value matches 
    ' the current key sequence. 
    Private Function CheckKeys(ByVal val() As Char) As Boolean
        Dim i As Integer
        ' The match is case-sensitive and position by position from the oldest key, so the five
        ' characters must be typed in a row. val must be no longer than Keys.
        For i = 0 To val.Length - 1
            If val(i) <> Keys(i) Then Return False
        Next i
        Return True
    End Function

    ' If the user types the secret key sequence, add the service details. 
    Private Sub Button1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Button1.KeyPress
        AddKey(e.KeyChar)
        ' Marking the key handled stops typed characters from acting on the button.
        e.Handled = True
        If CheckKeys(HiddenKeySequence) Then
            ' Display our extra secret text. 
            InfoBox.Text &= "Updates from " & UpdatesServiceSetting & vbNewLine & _
                "Activation from " & ActivationServiceSetting & vbNewLine & _
                "System Serial Number " & SystemSerialNumber

        End If

    End Sub
End Class
