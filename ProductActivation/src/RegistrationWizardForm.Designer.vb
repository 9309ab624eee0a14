<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrationWizardForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SerialNumberBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CityBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CountryBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents EmailBox As System.Windows.Forms.TextBox
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DeclineButton As System.Windows.Forms.RadioButton
    Friend WithEvents AcceptedButton As System.Windows.Forms.RadioButton
    Friend WithEvents ActCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents StatusBar As System.Windows.Forms.Label
    Friend WithEvents LaterButton As System.Windows.Forms.Button
    Friend WithEvents ManualCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents EulaBox As System.Windows.Forms.RichTextBox
    Friend WithEvents AboutButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PurchaseToken As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RegistrationWizardForm))
        Me.LaterButton = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.EulaBox = New System.Windows.Forms.RichTextBox()
        Me.DeclineButton = New System.Windows.Forms.RadioButton()
        Me.AcceptedButton = New System.Windows.Forms.RadioButton()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ActCodeBox = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PurchaseToken = New System.Windows.Forms.TextBox()
        Me.ManualCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SerialNumberBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CityBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CountryBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.EmailBox = New System.Windows.Forms.TextBox()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.StatusBar = New System.Windows.Forms.Label()
        Me.AboutButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'LaterButton
        '
        Me.LaterButton.Location = New System.Drawing.Point(256, 384)
        Me.LaterButton.Name = "LaterButton"
        Me.LaterButton.Size = New System.Drawing.Size(56, 24)
        Me.LaterButton.TabIndex = 2
        Me.LaterButton.Text = "&Later"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.ItemSize = New System.Drawing.Size(62, 18)
        Me.TabControl1.Location = New System.Drawing.Point(9, 51)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(0, 0)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(519, 264)
        Me.TabControl1.TabIndex = 0
        Me.TabControl1.TabStop = False
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.EulaBox)
        Me.TabPage1.Controls.Add(Me.DeclineButton)
        Me.TabPage1.Controls.Add(Me.AcceptedButton)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(511, 238)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Page1"
        '
        'EulaBox
        '
        Me.EulaBox.Location = New System.Drawing.Point(0, 0)
        Me.EulaBox.Name = "EulaBox"
        Me.EulaBox.ReadOnly = True
        Me.EulaBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.EulaBox.Size = New System.Drawing.Size(512, 208)
        Me.EulaBox.TabIndex = 0
        Me.EulaBox.Text = ""
        '
        'DeclineButton
        '
        Me.DeclineButton.Checked = True
        Me.DeclineButton.Location = New System.Drawing.Point(352, 211)
        Me.DeclineButton.Name = "DeclineButton"
        Me.DeclineButton.Size = New System.Drawing.Size(64, 24)
        Me.DeclineButton.TabIndex = 1
        Me.DeclineButton.TabStop = True
        Me.DeclineButton.Text = "Decline"
        '
        'AcceptedButton
        '
        Me.AcceptedButton.Location = New System.Drawing.Point(440, 211)
        Me.AcceptedButton.Name = "AcceptedButton"
        Me.AcceptedButton.Size = New System.Drawing.Size(64, 24)
        Me.AcceptedButton.TabIndex = 2
        Me.AcceptedButton.Text = "Accept"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.Transparent
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.ActCodeBox)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(511, 238)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Page3"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(40, 208)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(440, 23)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "NB. Activation codes consist of 3 blocks of 5 capital letters separated by dashes"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(496, 48)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Please enter the activation code that you received by email after registration. If" & _
            " you do not have this code now, you can come back later by clicking the Later but" & _
            "ton "
        '
        'ActCodeBox
        '
        Me.ActCodeBox.AutoSize = False
        Me.ActCodeBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ActCodeBox.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActCodeBox.Location = New System.Drawing.Point(168, 72)
        Me.ActCodeBox.MaxLength = 17
        Me.ActCodeBox.Name = "ActCodeBox"
        Me.ActCodeBox.Size = New System.Drawing.Size(160, 20)
        Me.ActCodeBox.TabIndex = 0
        Me.ActCodeBox.Text = ""
        Me.ActCodeBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ActCodeBox.WordWrap = False
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.Transparent
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.PurchaseToken)
        Me.TabPage2.Controls.Add(Me.ManualCheckBox)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.SerialNumberBox)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.CityBox)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.CountryBox)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.EmailBox)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(511, 238)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Page2"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(192, 171)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 16)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "(optional)"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 168)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Purchase Token"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'PurchaseToken
        '
        Me.PurchaseToken.Location = New System.Drawing.Point(112, 168)
        Me.PurchaseToken.Name = "PurchaseToken"
        Me.PurchaseToken.Size = New System.Drawing.Size(72, 20)
        Me.PurchaseToken.TabIndex = 3
        Me.PurchaseToken.Text = ""
        Me.ToolTip1.SetToolTip(Me.PurchaseToken, "If you have purchased a copy of this software, then enter the purchase token that " & _
                "you were issued")
        '
        'ManualCheckBox
        '
        Me.ManualCheckBox.Location = New System.Drawing.Point(312, 58)
        Me.ManualCheckBox.Name = "ManualCheckBox"
        Me.ManualCheckBox.Size = New System.Drawing.Size(160, 24)
        Me.ManualCheckBox.TabIndex = 4
        Me.ManualCheckBox.Text = "Manual Registration"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 200)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(496, 32)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Privacy: only the information shown on this screen will be transmitted to " & _
            "DorvaDex"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(6, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(498, 42)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "If you have internet access on this computer you can register automatically now by" & _
            " completing the 3 boxes below and clicking Next. If you do not have internet acc" & _
            "ess on this PC, tick the manual registration box"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Serial Number"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'SerialNumberBox
        '
        Me.SerialNumberBox.BackColor = System.Drawing.SystemColors.ControlLight
        Me.SerialNumberBox.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SerialNumberBox.Location = New System.Drawing.Point(112, 58)
        Me.SerialNumberBox.Name = "SerialNumberBox"
        Me.SerialNumberBox.ReadOnly = True
        Me.SerialNumberBox.Size = New System.Drawing.Size(152, 20)
        Me.SerialNumberBox.TabIndex = 8
        Me.SerialNumberBox.TabStop = False
        Me.SerialNumberBox.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(56, 138)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "City"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'CityBox
        '
        Me.CityBox.Location = New System.Drawing.Point(112, 138)
        Me.CityBox.Name = "CityBox"
        Me.CityBox.Size = New System.Drawing.Size(176, 20)
        Me.CityBox.TabIndex = 2
        Me.CityBox.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(56, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Country"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'CountryBox
        '
        Me.CountryBox.Location = New System.Drawing.Point(112, 114)
        Me.CountryBox.Name = "CountryBox"
        Me.CountryBox.Size = New System.Drawing.Size(264, 21)
        Me.CountryBox.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(56, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Email"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'EmailBox
        '
        Me.EmailBox.Location = New System.Drawing.Point(112, 90)
        Me.EmailBox.Name = "EmailBox"
        Me.EmailBox.Size = New System.Drawing.Size(336, 20)
        Me.EmailBox.TabIndex = 0
        Me.EmailBox.Text = ""
        '
        'NextButton
        '
        Me.NextButton.Enabled = False
        Me.NextButton.Location = New System.Drawing.Point(384, 384)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(64, 24)
        Me.NextButton.TabIndex = 4
        Me.NextButton.Text = "&Next->"
        '
        'BackButton
        '
        Me.BackButton.Enabled = False
        Me.BackButton.Location = New System.Drawing.Point(328, 384)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(56, 24)
        Me.BackButton.TabIndex = 3
        Me.BackButton.Text = "<-&Back"
        '
        'FinishButton
        '
        Me.FinishButton.Enabled = False
        Me.FinishButton.Location = New System.Drawing.Point(464, 384)
        Me.FinishButton.Name = "FinishButton"
        Me.FinishButton.Size = New System.Drawing.Size(64, 24)
        Me.FinishButton.TabIndex = 5
        Me.FinishButton.Text = "&Finish"
        '
        'StatusBar
        '
        Me.StatusBar.BackColor = System.Drawing.Color.Transparent
        Me.StatusBar.Location = New System.Drawing.Point(8, 316)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(520, 58)
        Me.StatusBar.TabIndex = 7
        '
        'AboutButton
        '
        Me.AboutButton.Location = New System.Drawing.Point(8, 384)
        Me.AboutButton.Name = "AboutButton"
        Me.AboutButton.Size = New System.Drawing.Size(24, 24)
        Me.AboutButton.TabIndex = 1
        Me.AboutButton.Text = "?"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(544, 48)
        Me.Panel1.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Enabled = False
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(-8, 315)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(610, 62)
        Me.Label10.TabIndex = 9
        '
        'RegistrationWizardForm
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(538, 416)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.AboutButton)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.FinishButton)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.LaterButton)
        Me.Controls.Add(Me.Label10)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "RegistrationWizardForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Registration Wizard"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
