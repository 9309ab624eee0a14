' A three-step registration and activation wizard: it shows the licence terms, sends the user's
' registration details to a remote service, and then checks an activation code. The tabs are moved
' only through the Init_Step methods, which set the heading, the button states and WizardStep; the
' Next and Back handlers dispatch on that field. Progress is kept between runs through
' WriteRegistryRegistrationState and the ActivationCode registry value, and on first activation
' RegistrationState (or a nonzero StartStep) picks the page to open on. The form closes with OK
' from Finish or Cancel from Later.
Partial Class RegistrationWizardForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Current page number: Init_Step1 to Init_Step3 set it to 1, 2 or 3, and Next_Button_Click and
    ''' BackButton_Click branch on it.
    ''' </summary>
    Private WizardStep As Byte = 0
    ''' <summary>
    ''' Backing field for StartStep. Zero means no override, so the stored RegistrationState decides
    ''' the opening page.
    ''' </summary>
    Private mStartStep As Byte = 0
    Private Heading As Label
    ' local variable(s) to hold property value(s)
    ' property value(s)
    Public Property StartStep() As Byte
        Get
            ' used when retrieving value of a property
            StartStep = mStartStep
        End Get
        Set(ByVal Value As Byte)
            ' used when assigning a value to the property
            mStartStep = Value
        End Set
    End Property
    Private ActivatedCount As Byte = 0
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If the licence file cannot be loaded, the exception is swallowed and the box stays
            ' empty, so the form still opens.
            EulaBox.LoadFile(EULA_path)
        Catch
        End Try
        TabControl1.BackColor = Color.Transparent

    End Sub

    Private Sub RegistrationWizardForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ActivatedCount = ActivatedCount + 1 ' Activated event occurs more than once, but we only need to read data when we first come to focus
        If ActivatedCount = 1 Then
            ' The heading label is created in code before any Init_Step call, because every
            ' Init_Step method writes Heading.Text. It is laid over the top 22 pixels of the tab
            ' control and brought to the front.
            Heading = New Label()
            Me.Controls.Add(Heading)
            Heading.BringToFront()
            Heading.Location = TabControl1.Location
            Heading.Width = TabControl1.Width
            Heading.Height = 22
            Heading.Name = "Heading"
            Heading.Font = New Font("Microsoft Sans Serif", 12)
            Heading.Enabled = True
            Heading.TabIndex = 99
            Heading.TabStop = False
            CountryBox.Items.AddRange(Countries.CountryList)
            ' For example, with RegistrationState 3 and StartStep 0 the wizard opens on
            ' Activation, while StartStep 2 forces Registration whatever is stored.
            Dim DefaultStep As Byte = RegistrationState
            If mStartStep <> 0 Then DefaultStep = mStartStep
            Select Case DefaultStep
                ' States 0 and 1 both begin at the licence page, so the terms must be accepted
                ' again.
                Case 0, 1
                    Init_Step1() ' starting Registration or accept Eula
                Case 2
                    Init_Step2()
                    ' The re-register warning appears only when the caller forced a start step,
                    ' not when the stored state led here.
                    If mStartStep <> 0 Then StatusBar.Text = "This software is already registered and activated. If you re-register you will need to also re-activate afterwards with the new activation code you receive by email."
                Case Else
                    Init_Step3()
                    If mStartStep <> 0 Then StatusBar.Text = "This software is already registered and activated. You may enter a new activation code if you wish"
            End Select
            StatusBar.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' The code is written to HKLM\SOFTWARE\DorvaDex\&lt;Product_tag&gt;. CreateSubKey opens the
    ''' keys if they already exist. Any registry exception, such as one caused by missing write
    ''' access, is not caught here.
    ''' </summary>
    Private Sub WriteRegistryActivationCode(ByRef Code As String)
        ' The shared ActCode is updated before the registry write, so it changes even if that
        ' write later throws.
        ActCode = Code
        Dim MyRegistry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim MySoftware As Microsoft.Win32.RegistryKey = MyRegistry.OpenSubKey("SOFTWARE", True)
        Dim MyCompControl As Microsoft.Win32.RegistryKey = MySoftware.CreateSubKey("DorvaDex")
        Dim MyProductControl As Microsoft.Win32.RegistryKey = MyCompControl.CreateSubKey(Product_tag)
        ' The keys are closed innermost first, which mirrors the order they were opened in.
        MyProductControl.SetValue("ActivationCode", Code)
        MyProductControl.Close()
        MyCompControl.Close()
        MySoftware.Close()
        MyRegistry.Close()
    End Sub
    Private Sub Later_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LaterButton.Click
        ' Cancel tells the caller the wizard was left before Finish.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Dispose()
    End Sub
#Region "Form View Screen updates"
    Private Sub Init_Step1()
        Heading.Text = " Step 1 - License Terms"
        ' Next stays disabled until AcceptButton_CheckedChanged turns it on.
        FinishButton.Enabled = False
        NextButton.Enabled = False
        BackButton.Enabled = False
        TabControl1.SelectedTab = TabPage1
        WizardStep = 1
        StatusBar.Text = ""
        StatusBar.Refresh()
    End Sub
    Private Sub Init_Step2() ' asks reg details
        Heading.Text = " Step 2 - Registration"
        FinishButton.Enabled = False
        NextButton.Enabled = True
        BackButton.Enabled = True
        TabControl1.SelectedTab = TabPage2
        WizardStep = 2
        CountryBox.Text = "United Kingdom"
        ' Clearing the manual flag runs CheckBox1_CheckedChanged if the box was ticked, so the
        ' location boxes are enabled again.
        ManualCheckBox.Checked = False
        SerialNumberBox.Text = ProdSerialNumber
        StatusBar.Text = ""
        StatusBar.Refresh()
    End Sub
    Private Sub Init_Step3()
        Heading.Text = " Step 3 - Activation"
        FinishButton.Enabled = False
        NextButton.Enabled = True
        BackButton.Enabled = True
        TabControl1.SelectedTab = TabPage3
        WizardStep = 3
        ' The grey "XXXXX-XXXXX-XXXXX" text is a placeholder. ClearActBox lets ActCodeBox_GotFocus
        ' wipe it on the first focus, and focus goes to LaterButton so the placeholder is not
        ' cleared as soon as the page opens.
        ClearActBox = True
        ActCodeBox.Text = "XXXXX-XXXXX-XXXXX"
        ActCodeBox.ForeColor = Color.LightGray
        LaterButton.Focus()
        StatusBar.Text = ""
        StatusBar.Refresh()
    End Sub

#End Region
#Region "Button Click Event handlers"
    Private Sub Next_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Select Case WizardStep
            Case 1
                ' Declining only disables Next, so this check stops a Next click when the terms
                ' were not accepted.
                If AcceptedButton.Checked Then
                    WriteRegistryRegistrationState(2)
                    Init_Step2()
                End If
            Case 2
                ' With manual registration ticked, the checks and the server call are skipped and
                ' the code falls straight to Init_Step3.
                If Not (ManualCheckBox.Checked) Then
                    If EmailBox.Text.Length < 7 Or EmailBox.Text.IndexOf("@") <= 0 Or EmailBox.Text.IndexOf(".") <= 0 Then
                        StatusBar.Text = "Please supply a valid email address"
                        StatusBar.Refresh()
                        Return
                    End If
                    If CountryBox.Text.Length = 0 Then
                        StatusBar.Text = "Please select your country"
                        StatusBar.Refresh()
                        Return
                    End If
                    If CityBox.Text.Length < 3 Then
                        StatusBar.Text = "Please state your city of residence"
                        StatusBar.Refresh()
                        Return
                    End If
                    ' PToken stays 0 when the purchase token box is blank.
                    Dim PToken As Integer
                    Try
                        If PurchaseToken.Text <> "" Then
                            PToken = CInt(PurchaseToken.Text)
                        End If
                    Catch ex As Exception
                        StatusBar.Text = "Purchase Token must be blank or a six digit number"
                        StatusBar.Refresh()
                        ' Exit Select leaves the handler without reaching Init_Step3, so the user
                        ' stays on Registration.
                        Exit Select
                    End Try
                    ' Next is disabled during the blocking server call and re-enabled only if it
                    ' fails.
                    NextButton.Enabled = False
                    StatusBar.Text = "Please wait, connecting to remote server via internet"
                    StatusBar.Refresh()
                    Dim securereg As New AutoReg_Live.AutoReg
                    Dim Status As String
                    Try
                        ' The remote call runs on the UI thread. Any exception becomes a status
                        ' string starting "CLIENT- ", with the inner message appended when there
                        ' is one.
                        Status = securereg.AutoReg(ProdSerialNumberB, Product_ID, Product_tag, AppVersionString, EmailBox.Text, CountryBox.Text, CityBox.Text, Channel_Version, OriginalInstallDate, PToken, Environment.OSVersion.Version.ToString & " " & OSname & OSedition, OS_SP_Level)
                    Catch ex As Exception
                        Status = "CLIENT- " & ex.Message
                        If Not ex.InnerException Is Nothing Then Status &= " " & ex.InnerException.Message
                    End Try
                    ' Only a reply starting with "Ok" counts as success. The "CLIENT- " strings
                    ' from the catch always fall into this failure branch.
                    If Not Status.StartsWith("Ok") Then
                        StatusBar.Text = "Registration failed, please check and try again. If it fails again, then please try later or use manual registration. " & Status
                        StatusBar.Refresh()
                        NextButton.Enabled = True
                        Return
                    Else
                        StatusBar.Text = "Successfully registered"
                        StatusBar.Refresh()
                        System.Threading.Thread.Sleep(2000) ' give plenty of time to read notice, then clear it
                        ' After a successful registration, the state moves to 3 and the stored
                        ' activation code is blanked, so an older code no longer counts for the
                        ' new registration.
                        WriteRegistryRegistrationState(3)
                        WriteRegistryActivationCode("")
                    End If
                End If
                Init_Step3()
            Case 3
                ' ActCode is set from the box before Product_Activated runs. Result holds the
                ' outcome code read by the failure branch below.
                ActCode = ActCodeBox.Text
                Dim Result As Byte
                If Product_Activated(Result) Then
                    Dim Dscr As String = LicenseDescription()
                    StatusBar.Text = "Successfully activated, " & Dscr & " Please click Finish"
                    StatusBar.Refresh()
                    ' The code is saved and the state set to 4 only after activation succeeds.
                    ' Only then does Finish become available.
                    WriteRegistryActivationCode(ActCodeBox.Text)
                    WriteRegistryRegistrationState(4)
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    ' A Result not listed here leaves the previous status text showing.
                    Select Case Result
                        Case 4
                            StatusBar.Text = "Software has expired, purchase new license at www.dorvadex.example/buy.htm"
                        Case 1, 2
                            StatusBar.Text = "Activation Code invalid, please re-type"
                        Case 3
                            StatusBar.Text = "Activation Code not valid for this system"
                        Case 5
                            StatusBar.Text = "The activation code is not valid for this version"
                    End Select
                    StatusBar.Refresh()
                    ' The pause keeps the error visible before focus returns to the code box.
                    ' ClearActBox is already false by then, so the typed code is kept.
                    System.Threading.Thread.Sleep(1000)
                    ActCodeBox.Focus()
                End If
        End Select

    End Sub
    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        ' OK tells the caller that activation completed.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Dispose()
    End Sub
#End Region
#Region "key control changed events"
    Private Sub AcceptButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptedButton.CheckedChanged
        StatusBar.Text = " Thank you for accepting the license terms, please click Next"
        StatusBar.Refresh()
        NextButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Declining only disables Next. Later is the only way out of this page.
    ''' </summary>
    Private Sub DeclineButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeclineButton.CheckedChanged
        StatusBar.Text = " As you do not wish to accept the licence terms, please click the later button to exit"
        StatusBar.Refresh()
        NextButton.Enabled = False
    End Sub
    Private ClearActBox As Boolean
    ''' <summary>
    ''' Because ClearActBox is set only by Init_Step3, the placeholder is cleared once per visit to
    ''' the Activation page.
    ''' </summary>
    Private Sub ActCodeBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActCodeBox.GotFocus
        If ClearActBox Then
            ClearActBox = False
            StatusBar.Text = ""
            ActCodeBox.Text = ""
            ActCodeBox.ForeColor = Color.Black
        End If
    End Sub
#End Region
    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        ' Each step goes back exactly one page. Going back to step 1 turns Next off again until
        ' the terms are re-accepted.
        Select Case WizardStep
            Case 4
                Init_Step3()
            Case 3
                Init_Step2()
            Case 2
                Init_Step1()
        End Select
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualCheckBox.CheckedChanged
        ' greyout the location boxes
        If ManualCheckBox.Checked Then
            EmailBox.Enabled = False : EmailBox.Text = ""
            CountryBox.Enabled = False : CountryBox.Text = ""
            CityBox.Enabled = False : CityBox.Text = ""
            StatusBar.Text = "You have selected manual registration. Note down the serial number and register manually using a web browser at http://www.dorvadex.example/register.htm, then click the Next button to go to the Activation step."
            StatusBar.Refresh()
        Else
            EmailBox.Enabled = True
            CountryBox.Enabled = True
            CityBox.Enabled = True
            StatusBar.Text = ""
            StatusBar.Refresh()
        End If
    End Sub
    Private Sub AboutButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutButton.Click
        ' call the function supplied by the main program which will display the About box
        If Not About Is Nothing Then About.Invoke()
    End Sub


End Class
