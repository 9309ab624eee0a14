Imports Activation_Component
Imports Activation_Component.RegistrationGlobals

''' <summary>
''' The activation state that the program's start builds (ActivationComponent), and the
''' registration wizard that it shows while the product is not activated (ActivationWizard). No
''' test makes an activation code.
''' </summary>
Public Class ActivationTests
    ''' <summary>
    ''' Each test runs FreshInstall and NewLog first, so the first ActivationInit of a test finds no
    ''' install date from an earlier one and LogText holds only this test's lines.
    ''' </summary>
    <SetUp>
    Public Sub SetUp()
        FreshInstall()
        NewLog()
    End Sub

    ''' <summary>
    ''' The first ActivationInit must stamp the install date near Now and raise FirstRunNewVersion.
    ''' The second must read that same date back instead of writing a new one, and the value Keys
    ''' under GuidKey must hold the first date's Ticks as text.
    ''' </summary>
    <Test>
    Public Sub ActivationInit_WritesTheInstallDateOnceAndReadsItBack()
        ActivationInit()
        Dim firstDate As Date = OriginalInstallDate
        Assert.That(firstDate, [Is].EqualTo(Now).Within(TimeSpan.FromMinutes(1)))
        Assert.That(FirstRunNewVersion, [Is].True)
        Assert.That(ProductValue("ProductSerialNumber"), [Is].EqualTo(CStr(ProdSerialNumber)))

        ' The 50 ms pause is what makes a second write visible: a fresh Now would differ from
        ' firstDate by about 50 ms, well past the 1 ms tolerance below.
        Threading.Thread.Sleep(50)
        ActivationInit()
        ' Read back through a Double, so within a microsecond.
        Assert.That(OriginalInstallDate, [Is].EqualTo(firstDate).Within(TimeSpan.FromMilliseconds(1)))
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(GuidKey)
            Assert.That(k.GetValue("Keys"), [Is].EqualTo(CStr(firstDate.Ticks)))
        End Using
    End Sub

    ''' <summary>
    ''' After a normal init, the stored serial is set to serial + 1 and RegistrationState to 4. The
    ''' next ActivationInit must show the warning dialog, log the change, put the state back to Open
    ''' and store the current serial (serial, not serial + 1) again.
    ''' </summary>
    <Test>
    Public Sub ActivationInit_ChangedSerial_WarnsAndResetsTheStateToOpen()
        ActivationInit()
        Dim serial As Long = ProdSerialNumber
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(ProductKey, True)
            k.SetValue("ProductSerialNumber", serial + 1)
            k.SetValue("RegistrationState", 4)
        End Using

        ' The answerer clicks OK on the warning so ActivationInit is not left waiting on a modal
        ' dialog; Seen keeps each dialog's text, and only its start is matched.
        Using answer As New DialogAnswerer(DialogResult.OK)
            ActivationInit()
            Assert.That(answer.Seen, Has.Some.StartsWith("Warning | The serial number of your system seems to have changed"))
        End Using
        Assert.That(RegistrationState, [Is].EqualTo(CByte(RegistryState.Open)))
        Assert.That(ProductValue("ProductSerialNumber"), [Is].EqualTo(CStr(serial)))
        StringAssert.Contains("Warning: Serial Number has changed.", LogText())
    End Sub

    ''' <summary>
    ''' Three kinds of bad code, each with its expected reason: no code at all and a two-group code
    ''' both give FailReason_Invalid, while a full three-group code that gets past the format check
    ''' but decrypts to nothing gives FailReason_InvalidForProduct.
    ''' </summary>
    <Test>
    Public Sub Product_Activated_GivesTheFailReasonForEachBadCode()
        ActivationInit()
        Dim reason As Byte
        ActCode = Nothing
        Assert.That(Product_Activated(reason), [Is].False)
        Assert.That(reason, [Is].EqualTo(FailReason_Invalid))

        ActCode = "NCBJE-AGHSK"
        Assert.That(Product_Activated(reason), [Is].False)
        Assert.That(reason, [Is].EqualTo(FailReason_Invalid))

        ' Seventeen characters of the code alphabet that decrypt to nothing.
        ActCode = "NNNNN-NNNNN-NNNNN"
        Assert.That(Product_Activated(reason), [Is].False)
        Assert.That(reason, [Is].EqualTo(FailReason_InvalidForProduct))
    End Sub

    ''' <summary>
    ''' The service URL is put into ActivationServiceSetting before the form is constructed;
    ''' StartStep picks the tab the wizard opens on: 0 is the licence, 2 registration and 3 the
    ''' activation code.
    ''' </summary>
    Private Function NewWizard(ByVal startStep As Byte, ByVal serviceUrl As String) As Activation_Wizard.RegistrationWizardForm
        ActivationServiceSetting = serviceUrl
        Dim wizard As New Activation_Wizard.RegistrationWizardForm(Nothing)
        wizard.StartStep = startStep
        Activate(wizard)
        Return wizard
    End Function

    ''' <summary>
    ''' On the licence page Next starts disabled; ticking AcceptedButton and clicking Next must move
    ''' to TabPage2, fill in the serial number, store RegistrationState "2" and load the country
    ''' list.
    ''' </summary>
    <Test>
    Public Sub Wizard_AcceptingTheLicence_ShowsStep2WithTheSerialNumber()
        Dim wizard = NewWizard(0, "live")
        Assert.That(wizard.TabControl1.SelectedTab, [Is].SameAs(wizard.TabPage1))
        Assert.That(wizard.NextButton.Enabled, [Is].False)

        wizard.AcceptedButton.Checked = True
        Raise(wizard, "Next_Button_Click")

        Assert.That(wizard.TabControl1.SelectedTab, [Is].SameAs(wizard.TabPage2))
        Assert.That(wizard.SerialNumberBox.Text, [Is].EqualTo(CStr(ProdSerialNumber)))
        Assert.That(ProductValue("RegistrationState"), [Is].EqualTo("2"))
        Assert.That(wizard.CountryBox.Items, Has.Member("United Kingdom"))
    End Sub

    <Test>
    Public Sub Wizard_Registration_ChecksTheFieldsThenReportsTheServersRefusal()
        Using services As New ServicesStandIn
            Dim wizard = NewWizard(2, services.Url)
            wizard.EmailBox.Text = "someone"
            Raise(wizard, "Next_Button_Click")
            Assert.That(wizard.StatusBar.Text, [Is].EqualTo("Please supply a valid email address"))

            wizard.EmailBox.Text = "someone@example.org"
            wizard.CountryBox.Text = "Norway"
            wizard.CityBox.Text = "Oslo"
            Raise(wizard, "Next_Button_Click")

            StringAssert.StartsWith("Registration failed, please check and try again.", wizard.StatusBar.Text)
            StringAssert.EndsWith("Refused: registration is not available here", wizard.StatusBar.Text)
            Assert.That(wizard.TabControl1.SelectedTab, [Is].SameAs(wizard.TabPage2))
            Assert.That(ProductValue("RegEmail"), [Is].EqualTo("someone@example.org"))
            Assert.That(ProductValue("RegistrationState"), [Is].Null)
        End Using
    End Sub

    ''' <summary>
    ''' On the activation page a code that decrypts to nothing must give the re-type message, keep
    ''' Finish disabled and store no ActivationCode value.
    ''' </summary>
    <Test>
    Public Sub Wizard_Activation_RejectsABadCodeAndStoresNothing()
        Dim wizard = NewWizard(3, "live")
        wizard.ActCodeBox.Text = "NNNNN-NNNNN-NNNNN"
        Raise(wizard, "Next_Button_Click")

        Assert.That(wizard.StatusBar.Text, [Is].EqualTo("Activation Code invalid, please re-type"))
        Assert.That(wizard.FinishButton.Enabled, [Is].False)
        Assert.That(ProductValue("ActivationCode"), [Is].Null)
    End Sub
End Class
