Imports Product_Activation

''' <summary>
''' The older activation and updates library (ProductActivation) through its public entries and its wizard, with
''' the maker's services answered by the stand-in through the proxy setting, as http_proxy does.
''' </summary>
Public Class ProductActivationTests
    ''' <summary>
    ''' A new ServicesStandIn is made for each test in SetUp and killed in TearDown, so each test
    ''' gets its own free port and an empty updates folder.
    ''' </summary>
    Private Services As ServicesStandIn
    ''' <summary>
    ''' Each message that RegStart and Check_Updates report through the callback passed in Start is
    ''' appended here. SetUp clears the list, so Has.Member and Last() see only this test's
    ''' messages.
    ''' </summary>
    Private Messages As New List(Of String)

    <SetUp>
    Public Sub SetUp()
        FreshInstall()
        Services = New ServicesStandIn
        ' Requests that use the default proxy now go to the local server's URL. The library
        ' therefore reaches it without being told the port.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy(Services.Url)
        ' These RegistrationStuff fields are apart from the RegistrationGlobals that FreshInstall
        ' resets. Clearing them stops a cached code or update state carrying over from an earlier
        ' test.
        RegistrationStuff.ActCode = Nothing
        RegistrationStuff.UpdatesChecked = Nothing
        Messages.Clear()
    End Sub

    <TearDown>
    Public Sub TearDown()
        Services.Dispose()
    End Sub

    ''' <summary>
    ''' The callback takes its message ByRef, as the library's delegate requires. It only records
    ''' the text, so no dialog is raised for the messages.
    ''' </summary>
    Private Function Start() As Boolean
        Return RegStart(501, "ZENNENEX", Activation_Component.RegistrationGlobals.EULA_path, "1.0", "download.com", _
                        Sub(ByRef m As String) Messages.Add(m), Nothing)
    End Function

    <Test>
    Public Sub RegStart_StoresTheSerialAndInstallDateThenLaterInTheWizardReturnsFalse()
        Dim started As Boolean
        ' Only the registration wizard is cancelled. Every other form gets None and is left alone,
        ' so Seen can hold nothing but the wizard.
        Using answer As New DialogAnswerer(Function(f) If(TypeOf f Is RegistrationWizardForm, DialogResult.Cancel, DialogResult.None))
            started = Start()
            Assert.That(answer.Seen, Has.One.StartsWith("Registration Wizard"))
        End Using

        ' Cancelling the wizard makes RegStart return False. The registry checks that follow show
        ' the serial number and install date were still stored.
        Assert.That(started, [Is].False)
        Assert.That(ProductValue("ProductSerialNumber"), [Is].EqualTo(CStr(RegistrationStuff.ProdSerialNumber)))
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(GuidKey)
            ' The install date is kept under the CLSID key's "Keys" value as its Ticks in decimal
            ' text.
            Assert.That(k.GetValue("Keys"), [Is].EqualTo(CStr(RegistrationStuff.OriginalInstallDate.Ticks)))
        End Using
        Dim reason As Byte
        ' reason is filled ByRef. After a start whose wizard was cancelled, the product counts as
        ' not activated with reason 1.
        Assert.That(Product_Activated(reason), [Is].False)
        Assert.That(reason, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub Wizard_RefusedOnlineRegistrationThenManualRegistrationThenABadCode()
        ' Cancelling every dialog lets Start finish, so a serial number exists. The wizard below
        ' is then built and driven directly, without being shown.
        Using answer As New DialogAnswerer(DialogResult.Cancel)
            Start()
        End Using
        Dim wizard As New RegistrationWizardForm
        ' The wizard starts at step 2. Because the form is never shown, Activate raises its
        ' Activated event, after which the country and serial boxes hold the values checked below.
        wizard.StartStep = 2
        Activate(wizard)
        Assert.That(wizard.CountryBox.Text, [Is].EqualTo("United Kingdom"))
        Assert.That(wizard.SerialNumberBox.Text, [Is].EqualTo(CStr(RegistrationStuff.ProdSerialNumber)))

        wizard.EmailBox.Text = "someone@example.org"
        wizard.CityBox.Text = "Leeds"
        ' The local server refuses online registration. The status bar reports the refusal and the
        ' wizard stays on TabPage2.
        Raise(wizard, "Next_Button_Click")
        StringAssert.StartsWith("Registration failed", wizard.StatusBar.Text)
        StringAssert.EndsWith("Refused: registration is not available here", wizard.StatusBar.Text)
        Assert.That(wizard.TabControl1.SelectedTab, [Is].SameAs(wizard.TabPage2))

        wizard.ManualCheckBox.Checked = True
        Raise(wizard, "Next_Button_Click")
        Assert.That(wizard.TabControl1.SelectedTab, [Is].SameAs(wizard.TabPage3))

        ' This code has the right grouping but does not validate. The wizard asks for it again,
        ' and no ActivationCode value is written.
        wizard.ActCodeBox.Text = "NNNNN-NNNNN-NNNNN"
        Raise(wizard, "Next_Button_Click")
        Assert.That(wizard.StatusBar.Text, [Is].EqualTo("Activation Code invalid, please re-type"))
        Assert.That(ProductValue("ActivationCode"), [Is].Null)
    End Sub

    <Test>
    Public Sub Check_Updates_RecordsEachChoiceAndInstallsTheMandatoryUpdate()
        Dim installer() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "ntbackup.exe"))
        ' Padding after the program makes it span two 1 MB chunks.
        ReDim Preserve installer(1500000)
        ' Update 61 is answered OK in its dialog and 62 is cancelled. Update 63 is mandatory and
        ' is installed with no dialog, which is why Seen counts 2.
        Services.AddUpdate(61, "ZENNENEX", "later61.exe", New Byte(99) {}, False, False)
        Services.AddUpdate(62, "ZENNENEX", "declined62.exe", New Byte(99) {}, False, False)
        ' The catalog's name has a folder part; the download keeps the name alone.
        Services.AddUpdate(63, "ZENNENEX", "v63\mandatory63.exe", installer, True, False)
        Using answer As New DialogAnswerer(DialogResult.Cancel)
            Start()
        End Using

        ' Only forms captioned "Software Updates" are answered: the one whose text holds "(61)"
        ' gets OK, every other one gets Cancel. The registry checks show that OK is stored as "0"
        ' and Cancel as "1".
        Using answer As New DialogAnswerer(Function(f) If(f.Text <> "Software Updates", DialogResult.None, _
                                                          If(DialogAnswerer.Describe(f).Contains("(61)"), DialogResult.OK, DialogResult.Cancel)))
            Check_Updates(False)
            ' Check_Updates does its work on Updates.UpdatesThread. Joining it first means Seen,
            ' the registry and Messages are complete before they are read.
            Updates.UpdatesThread.Join()
            Assert.That(answer.Seen.Count, [Is].EqualTo(2))
        End Using

        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\DorvaDex\Updates")
            Assert.That(k.GetValue("61"), [Is].EqualTo("0"), "not now")
            Assert.That(k.GetValue("62"), [Is].EqualTo("1"), "declined")
            Assert.That(k.GetValue("63"), [Is].EqualTo("2"), "installed")
        End Using
        Assert.That(Messages, Has.Member("Installing update 63"))
        ' Worked from the three updates: 3 new, 1 first install (63), 1 rejected (62) and 1
        ' postponed (61).
        Assert.That(Messages.Last(), [Is].EqualTo("Updating finished: 3 new updates, 0 previously postponed, 1 first installs, 0 retried installs, 0 already installed, 1 rejected, 0 failed, 1 postponed."))
    End Sub
End Class
