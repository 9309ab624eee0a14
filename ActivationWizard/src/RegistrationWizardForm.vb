Imports Microsoft.Win32
Imports Activation_Component
Imports System.Threading

''' <summary>
''' A three-step wizard: accept the license, register through a web service or manually, then enter
''' an activation code. The first page comes from the stored registration state or from StartStep.
''' Each forward step writes the next state through RegistrationGlobals, so a later run resumes at
''' that step.
''' </summary>
Public Class RegistrationWizardForm
    Public Form_open As Boolean
    Public Delegate Sub About_CBK()
    ''' <summary>
    ''' The current page, 1 to 3; the Next and Back handlers branch on it.
    ''' </summary>
    Dim WizardStep As Byte = 0
    ''' <summary>
    ''' When nonzero, overrides the stored registration state in choosing the first page and adds an
    ''' already-registered notice.
    ''' </summary>
    Dim mStartStep As Byte = 0
    Dim Heading As Label
    ''' <summary>
    ''' Activated fires every time the form regains focus, so this counter limits the one-time setup
    ''' to the first activation.
    ''' </summary>
    Dim ActivatedCount As Byte = 0
    ''' <summary>
    ''' True while ActCodeBox shows its grey placeholder, so that the first focus clears it.
    ''' </summary>
    Dim ClearActBox As Boolean
    Friend About As About_CBK

    Dim RegEmail As String
    Dim RegCountry As String
    Dim RegCity As String

    ''' <summary>
    ''' This constructor leaves About as Nothing. It also skips choosing the service URL, running
    ''' ActivationInit and loading the saved registration details.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Picks the activation service URL from ActivationServiceSetting: "dev" and the two live
    ''' settings map to fixed addresses, and any other value is used as the URL itself. It then
    ''' initialises the activation globals and loads the saved email, country and city for step 2.
    ''' </summary>
    Public Sub New(ByVal _About As About_CBK)
        MyBase.New()
        InitializeComponent()

        Select Case Activation_Component.RegistrationGlobals.ActivationServiceSetting
            Case "dev"
                Activation_Component.RegistrationGlobals.ActivationServiceUrl = "http://lap.example/dorvadex_dev"
            Case "live", "default live"
                Activation_Component.RegistrationGlobals.ActivationServiceUrl = "http://www.dorvadex.example"
            Case Else
                Activation_Component.RegistrationGlobals.ActivationServiceUrl = Activation_Component.RegistrationGlobals.ActivationServiceSetting
        End Select


        Me.About = _About

        Activation_Component.RegistrationGlobals.ActivationInit()
        ' Fills RegEmail, RegCountry and RegCity, which Init_Step2 later copies into the boxes.
        Call ReadRegWizStep2Stuff()

    End Sub

    Public Property StartStep() As Byte
        Get
            Return mStartStep
        End Get
        Set(ByVal Value As Byte)
            mStartStep = Value
        End Set
    End Property


    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Loads the license text for page 1 from the path held in RegistrationGlobals.
        EulaBox.LoadFile(Activation_Component.RegistrationGlobals.EULA_path)
        TabControl1.BackColor = System.Drawing.Color.Transparent
    End Sub

    Private Sub RegistrationWizardForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Set here and cleared again by the Closing handler.
        Form_open = True

        ActivatedCount += 1
        ' Heading is created inside this block and every Init_Step method sets its text, so no
        ' step can be initialised before the first activation.
        If ActivatedCount = 1 Then


            ' The label covers the top 22 pixels of TabControl1 at its full width, and
            ' BringToFront keeps it above the tabs.
            Heading = New Label()
            Me.Controls.Add(Heading)
            Heading.BringToFront()
            Heading.Location = TabControl1.Location
            Heading.Width = TabControl1.Width
            Heading.Height = 22
            Heading.Name = "Heading"
            Dim f16 As Drawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 12)
            Heading.Font = f16
            Heading.Enabled = True
            Heading.TabIndex = 99
            Heading.TabStop = False

            ' Read list of countries and add to country box
            CountryBox.Items.AddRange(Countries.CountryList)

            Dim stgp As Byte
            stgp = Activation_Component.RegistrationGlobals.RegistrationState
            ' An explicit StartStep wins over the stored state; for example, state 4 with
            ' StartStep 2 opens step 2.
            If mStartStep <> 0 Then stgp = mStartStep
            ' get the registration state from the registry and initialise 
            Select Case stgp
                ' States 0 and 1 open the license page, 2 opens the registration page, and any
                ' higher value opens the activation page.
                Case 0, 1
                    Call Init_Step1()

                Case 2
                    Call Init_Step2()
                    If mStartStep <> 0 Then
                        StatusBar.Text = "This software is already registered and activated. If you re-register you will need to also re-activate afterwards with the new activation code you receive by email."
                    End If

                Case Else ' 3,4,5,6 
                    Call Init_Step3()
                    If mStartStep <> 0 Then
                        StatusBar.Text = "This software is already registered and activated. You may enter a new activation code if you wish"
                    End If

            End Select
            StatusBar.Refresh()
        End If

    End Sub

    Private Sub Later_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LaterButton.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub Init_Step1()
        Heading.Text = " Step 1 - License Terms"
        FinishButton.Enabled = False
        NextButton.Enabled = False
        BackButton.Enabled = False
        TabControl1.SelectedTab = TabPage1
        WizardStep = 1
        StatusBar.Text = ""
        StatusBar.Refresh()
    End Sub


    Private Sub Init_Step2()
        Heading.Text = " Step 2 - Registration"
        FinishButton.Enabled = False
        NextButton.Enabled = True
        BackButton.Enabled = True
        TabControl1.SelectedTab = TabPage2
        WizardStep = 2
        EmailBox.Text = RegEmail
        CountryBox.Text = RegCountry
        CityBox.Text = RegCity
        ManualCheckBox.Checked = False
        SerialNumberBox.Text = CStr(Activation_Component.RegistrationGlobals.ProdSerialNumber)
        StatusBar.Text = "Please provide a valid email address so that we can send you an activation code to enable your software."
        StatusBar.Refresh()
    End Sub

    Private Sub Init_Step3()
        Heading.Text = " Step 3 - Activation"
        FinishButton.Enabled = False
        NextButton.Enabled = True
        BackButton.Enabled = True
        TabControl1.SelectedTab = TabPage3
        WizardStep = 3
        ClearActBox = True
        ActCodeBox.Text = "XXXXX-XXXXX-XXXXX"
        ActCodeBox.ForeColor = System.Drawing.Color.LightGray
        LaterButton.Focus()
        StatusBar.Text = ""
        StatusBar.Refresh()
    End Sub


    Private Sub Next_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click

        Select Case WizardStep

            Case 1 ' validate acceptance of licence terms and progress to step 2
                ' Next is enabled only once AcceptedButton is checked, and this check still guards
                ' the write of state 2.
                If AcceptedButton.Checked Then
                    Activation_Component.RegistrationGlobals.WriteRegistryRegistrationState(2)
                    ' Progress to step 2
                    Call Init_Step2()
                End If

            Case 2 ' step 2 validation and attempted autoregistration
                If ManualCheckBox.Checked = False Then
                    If EmailBox.Text.Length < 7 Or EmailBox.Text.IndexOf("@") <= 0 Or EmailBox.Text.IndexOf(".") <= 0 Then
                        StatusBar.Text = "Please supply a valid email address"
                        StatusBar.Refresh()
                        Exit Sub
                    End If
                    If CountryBox.Text.Length = 0 Then
                        StatusBar.Text = "Please select your country"
                        StatusBar.Refresh()
                        Exit Sub
                    End If
                    If CityBox.Text.Length < 3 Then
                        StatusBar.Text = "Please state your city of residence"
                        StatusBar.Refresh()
                        Exit Sub
                    End If
                    Dim purToken As Integer
                    Try
                        ' A blank token leaves purToken at 0; anything CInt cannot convert lands
                        ' in the Catch and stops the step.
                        If PurchaseToken.Text <> "" Then
                            purToken = CInt(PurchaseToken.Text) ' save purchase token for later
                        End If
                    Catch ex As Exception
                        StatusBar.Text = "Purchase Token must be blank or a six digit number"
                        StatusBar.Refresh()
                        Exit Sub
                    End Try

                    ' The details are stored before the server call, so they are kept and
                    ' prefilled next time even if registration fails.
                    WriteRegWizStep2Stuff()

                    ' Next stays disabled during the synchronous call so it cannot be clicked
                    ' twice; the failure branch enables it again.
                    NextButton.Enabled = False
                    StatusBar.Text = "Please wait, connecting to remote server via internet"
                    StatusBar.Refresh()
                    Dim AReg As New AutoReg_Dev.AutoReg()
                    ' The proxy is pointed at the chosen service root plus "/AutoReg.asmx".
                    AReg.Url = Activation_Component.RegistrationGlobals.ActivationServiceUrl & "/AutoReg.asmx"

                    Dim retstr As String
                    Try
                        retstr = AReg.NewAutoRegister(Activation_Component.RegistrationGlobals.ProdSerialNumberB, _
                            Activation_Component.RegistrationGlobals.Product_ID, _
                            Activation_Component.RegistrationGlobals.Product_tag, _
                            Activation_Component.RegistrationGlobals.AppVersion, _
                            EmailBox.Text, _
                            CountryBox.Text, _
                            CityBox.Text, _
                            Activation_Component.RegistrationGlobals.Channel_Version, _
                            Activation_Component.RegistrationGlobals.OriginalInstallDate, _
                            purToken, _
                            System.Environment.OSVersion.Version.ToString & " " & _
                            Activation_Component.RegistrationGlobals.OSname & _
                            Activation_Component.RegistrationGlobals.OSedition, _
                            Activation_Component.RegistrationGlobals.OS_SP_Level, _
                            Activation_Component.RegistrationGlobals.SerialNumDerivationString)

                    Catch ex As Exception
                        ' Client-side exceptions become a reply that does not start with "Ok", so
                        ' they take the same failure branch as a server refusal.
                        retstr = "CLIENT- " & ex.Message
                        If Not ex.InnerException Is Nothing Then
                            retstr = retstr & " " & ex.InnerException.Message
                        End If

                    End Try

                    ' Only a reply starting with "Ok" counts as success; on failure the whole
                    ' reply is shown to the user.
                    If Not retstr.StartsWith("Ok") Then
                        StatusBar.Text = "Registration failed, please check and try again. If it fails again, then please try later or use manual registration. " & retstr
                        StatusBar.Refresh()
                        NextButton.Enabled = True
                        Exit Sub
                    End If
                    StatusBar.Text = "Successfully registered, your activation code has been emailed to you."
                    StatusBar.Refresh()
                    ' Keeps the success message on screen for two seconds, because Init_Step3
                    ' clears the status bar.
                    Thread.Sleep(2000) ' 2 secs

                    ' Update registration state
                    ' Progress to step 3
                    Activation_Component.RegistrationGlobals.WriteRegistryRegistrationState(3)

                    ' Delete activation code if we are re-registering (it will be invalidated on server)
                    Activation_Component.RegistrationGlobals.WriteRegistryActivationCode("")

                End If

                ' Manual registration also reaches this call without contacting the server or
                ' writing state 3, so the stored state stays 2.
                Call Init_Step3()

            Case 3 'try to activate 
                ' Product_Activated checks the code placed in ActCode and reports the reason for
                ' any failure through activ.
                Activation_Component.RegistrationGlobals.ActCode = ActCodeBox.Text
                Dim activ As Byte
                If Activation_Component.RegistrationGlobals.Product_Activated(activ) Then
                    ' Update  message on screen              
                    Dim details As String = Activation_Component.RegistrationGlobals.LicenseDescription
                    StatusBar.Text = "Successfully activated, " & details & " Please click Finish"
                    StatusBar.Refresh()
                    ' Update registry with entered code 
                    Activation_Component.RegistrationGlobals.WriteRegistryActivationCode(ActCodeBox.Text)
                    ' Update the registration state
                    Activation_Component.RegistrationGlobals.WriteRegistryRegistrationState(4)

                    FinishButton.Enabled = True
                    NextButton.Enabled = False

                Else ' Product_Activated was false
                    ' Reason codes: 4 expired, 1 and 2 invalid, 3 wrong system, 5 wrong version.
                    ' Any other value leaves the status bar text unchanged.
                    Select Case activ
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
                    Thread.Sleep(1000)
                    ' ClearActBox is already False at this point, so refocusing keeps the typed
                    ' code for correction.
                    ActCodeBox.Focus()
                End If
        End Select

    End Sub

    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub AcceptButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptedButton.CheckedChanged
        StatusBar.Text = " Thank you for accepting the license terms, please click Next"
        StatusBar.Refresh()
        NextButton.Enabled = True
    End Sub

    Private Sub DeclineButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeclineButton.CheckedChanged
        StatusBar.Text = " As you do not wish to accept the licence terms, please click the later button to exit"
        StatusBar.Refresh()
        NextButton.Enabled = False
    End Sub

    Private Sub ActCodeBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActCodeBox.GotFocus
        ' The placeholder is cleared only once; later focus keeps whatever the user typed.
        If ClearActBox Then
            ClearActBox = False
            StatusBar.Text = ""
            ActCodeBox.Text = ""
            ActCodeBox.ForeColor = Color.Black
        End If
    End Sub

    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        ' Each step returns to the previous page; page 1 has Back disabled.
        Select Case WizardStep
            Case 4 ' back from finish
                Call Init_Step3()
            Case 3 ' back from step3
                Call Init_Step2()
            Case 2 ' back from step2
                Call Init_Step1()
        End Select
    End Sub

#Region "register_stuff"

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualCheckBox.CheckedChanged
        ' Manual registration disables and empties the three detail boxes, and Next then skips
        ' validation and the server call. Unchecking re-enables the boxes but does not restore
        ' their text.
        If ManualCheckBox.Checked Then
            EmailBox.Enabled = False
            EmailBox.Text = ""
            CountryBox.Enabled = False
            CountryBox.Text = ""
            CityBox.Enabled = False
            CityBox.Text = ""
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
        ' call the delegate passed in the constructor
        If Not About Is Nothing Then
            Call About.Invoke()
        End If
    End Sub

    Private Sub RegistrationWizardForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Form_open = False
    End Sub

    Private Sub ReadRegWizStep2Stuff()
        ' Keys are in HKLM\SOFTWARE\DorvaDex\productname
        ' email, country, city
        Dim regkey As RegistryKey
        Dim regkey2, regkey3 As RegistryKey
        ' A missing key makes OpenSubKey return Nothing, and the next call then throws into the
        ' empty Catch, leaving the fields unchanged. Values missing from an existing key become ""
        ' through CStr.
        Try
            regkey = Registry.LocalMachine
            regkey2 = regkey.OpenSubKey("SOFTWARE\DorvaDex", True)
            regkey3 = regkey2.OpenSubKey(Activation_Component.RegistrationGlobals.Product_tag)
            RegEmail = CStr(regkey3.GetValue("RegEmail"))
            RegCountry = CStr(regkey3.GetValue("RegCountry"))
            RegCity = CStr(regkey3.GetValue("RegCity"))

        Catch
            'fail silently, means we haven't registered yet.
        Finally
            ' Keys opened before a failure are still closed here.
            If Not regkey3 Is Nothing Then regkey3.Close()
            If Not regkey2 Is Nothing Then regkey2.Close()
            regkey.Close()
        End Try

    End Sub

    ''' <summary>
    ''' CreateSubKey opens or creates each level, so the first registration builds the whole path.
    ''' The Reg* fields are updated along with the registry, so going Back to step 2 shows what was
    ''' sent. Nothing here catches exceptions, so a registry error reaches the Next click handler.
    ''' </summary>
    Public Sub WriteRegWizStep2Stuff()
        ' Keys are in HKLM\SOFTWARE\DorvaDex\productname
        ' email, country, city
        Dim regkey As RegistryKey
        Dim regkey2, regkey3 As RegistryKey
        regkey = Registry.LocalMachine
        regkey2 = regkey.OpenSubKey("SOFTWARE", True)
        regkey3 = regkey2.CreateSubKey("DorvaDex")
        Dim RegistryKey As RegistryKey = regkey3.CreateSubKey(Activation_Component.RegistrationGlobals.Product_tag)

        RegEmail = EmailBox.Text
        RegistryKey.SetValue("RegEmail", RegEmail)
        RegCountry = CountryBox.Text
        RegistryKey.SetValue("RegCountry", RegCountry)
        RegCity = CityBox.Text
        RegistryKey.SetValue("RegCity", RegCity)
        RegistryKey.Close()
        regkey3.Close()
        regkey2.Close()
        regkey.Close()

    End Sub

#End Region

End Class
