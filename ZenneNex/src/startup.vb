' Startup's constructor runs the whole launch in a fixed order. It sets up the log, reads
' command-line switches, and loads the two service settings from the config file, falling back to
' defaults. It then publishes the app parameters, initializes the activation and updates
' components, and shows the registration wizard when the product is not activated. After that it
' moves an old Selections folder and builds the tray icon and menu. Tray handlers start or stop
' the engine or open the shared main form, and most are ignored while the registration form is
' open. Early exits throw an exception with the message "Ok" instead of returning.
Option Strict On
Option Explicit On 
Imports System.Threading
Imports System.Configuration
Imports NotifyBalloon
Imports Updates_Component.UpdatesCommon
Imports Activation_Component.RegistrationGlobals
Imports Logging.Logging
Imports System.Management
Imports System.Text

Public Class Startup

    ''' <summary>
    ''' Declared WithEvents so the DoubleClick handler attaches once the constructor assigns a new
    ''' NotifyIcon.
    ''' </summary>
    Friend WithEvents SysTrayIcon As NotifyIcon
    Friend SysTrayMenu As ContextMenu
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind their Click handlers when the
    ''' constructor creates these items.
    ''' </summary>
    Friend WithEvents TrayMenuStart, _
                        TrayMenuOpen, _
                        TrayMenuStop As MenuItem
    Friend TrayMenuSep1 As MenuItem

    ''' <summary>
    ''' Set to True by the /Q or /QUIET switch.
    ''' </summary>
    Public Quiet As Boolean

    ''' <summary>
    ''' Set to True by the /START switch; this class only records it.
    ''' </summary>
    Friend command_line_start_engine As Boolean
    Friend Balloon1 As New NotifyIconBalloon


    ''' <summary>
    ''' Handed to the updates component as an AppNotifyBalloon_CBK delegate, so that component can
    ''' raise an info balloon over the tray icon.
    ''' </summary>
    Public Sub sAppNotifyBalloon(ByRef title As String, ByRef message As String)

        Me.Balloon1.ShowBalloon(SysTrayIcon, title, message, NotifyIconBalloon.NotifyFlags.Info)

    End Sub

    ''' <summary>
    ''' Appends each byte as two uppercase hex digits, so {10, 255} gives "0AFF" and an empty array
    ''' gives an empty string.
    ''' </summary>
    Public Function BytesToHex(ByVal arr() As Byte) As String
        Dim b As Byte
        Dim hex As New StringBuilder

        For Each b In arr
            hex.AppendFormat("{0:X2}", b)
        Next
        Return hex.ToString()
    End Function

    ''' <summary>
    ''' Passed to the registration wizard as a delegate; the dialog is modal and is disposed once it
    ''' closes.
    ''' </summary>
    Public Sub LaunchAboutForm()
        Dim aboutForm As New About
        aboutForm.ShowDialog()
        aboutForm.Dispose()
    End Sub

    ''' <summary>
    ''' Ignored while the registration form is open, so the engine cannot start underneath it.
    ''' </summary>
    Private Sub TrayMenuStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TrayMenuStart.Click
        If RegWiz.Form_open = False Then
            Start_Engine(1)

        End If
    End Sub

    Private Sub TrayMenuStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TrayMenuStop.Click
        If RegWiz.Form_open = False Then
            Stop_Engine()
        End If
    End Sub

    ''' <summary>
    ''' Creates the shared mf only when none exists and registration is not open, so repeated calls
    ''' never open a second main window.
    ''' </summary>
    Public Sub Launch_MainForm(ByVal StartupLaunch As Boolean)
        If mf Is Nothing And RegWiz.Form_open = False Then
            mf = New MainForm(StartupLaunch)
            mf.Show()
        End If

    End Sub

    ''' <summary>
    ''' An existing main form is restored and raised only after it reports loaded; before that, the
    ''' click does nothing.
    ''' </summary>
    Private Sub TrayMenuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TrayMenuOpen.Click
        If mf Is Nothing Then
            Launch_MainForm(False)
        Else
            If mf.loaded Then
                mf.WindowState = FormWindowState.Normal
                mf.BringToFront()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Unlike Open, a double-click never restores an existing window, because Launch_MainForm
    ''' returns at once when mf is set.
    ''' </summary>
    Private Sub SysTrayIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles SysTrayIcon.DoubleClick
        Launch_MainForm(False)
    End Sub
    Public Sub New()
        'set up log file for use by all other threads
        Logging.SetupLogFile()
        Dim s, head, command_line As String
        Dim switches() As String
        Dim ASM As System.Reflection.Assembly
        Dim mystream As System.IO.Stream
        Dim separator As String = " "


        'get product version from assembly info instad of as a constant as this can get out of date

        Dim ourassembly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        ' Uses the full four-part assembly version for the startup log line.
        head = "Enhanced Windows Backup v" & ourassembly.GetName.Version.ToString
        AddStatusMessage(head & " starting", False)

        'pick up command lines
        command_line = Microsoft.VisualBasic.Command()
        ' Upper-casing makes the switches case-insensitive, and splitting on single spaces yields
        ' empty items for repeated spaces, which the empty case skips.
        switches = command_line.ToUpper.Split(separator.ToCharArray)
        For Each s In switches
            Select Case s.ToUpper
                Case "/START"
                    command_line_start_engine = True
                Case "/Q", "/QUIET"
                    Quiet = True
                ' Opens the help file, then throws "Ok" so the rest of construction is skipped.
                Case "/?"
                    Dim myprocess As New Process
                    With myprocess
                        .StartInfo.FileName = Application.StartupPath & "\ZenneNex.chm"
                        .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                        .Start()
                    End With
                    Throw New Exception("Ok")
                Case ""

                ' Unknown switches are only logged and do not stop startup.
                Case Else
                    AddStatusMessage("unknown command line parameter: " & s, False)
            End Select
        Next s

        Try
            ' Fewer than two appSettings entries counts as a failed read and sends control to the
            ' defaults below.
            If ConfigurationSettings.AppSettings.Count < 2 Then
                Throw New Exception("Settings missing from zennenex.exe.config")
            End If
            With ConfigurationSettings.AppSettings
                UpdatesServiceSetting = .Item("UpdatesService")
                ActivationServiceSetting = .Item("ActivationService")
            End With


        Catch ex As Exception
            AddStatusMessage("Error: failed to read app.config. Defaults will be used. " & ex.Message, False)
            ' we carry on with the defaults then

            UpdatesServiceSetting = "default live"
            ActivationServiceSetting = "default live"
        End Try
        ' read app parameters
        PublishAppParams()

        'Initialization must be done in this order
        'load the registration component organizational info
        'display registration form if needed so end user can modify/enter org info


        'Instantiate the Registration Component
        ActivationInit()

        ' Wraps sAppNotifyBalloon so the updates component can call back into this tray icon.
        Dim myDelegate As New AppNotifyBalloon_CBK(AddressOf sAppNotifyBalloon)

        'initialize updates component
        UpdatesComponentLoad(myDelegate)

        'instantiate Updates wizard

        UpWiz = New Updates_Wizard.UpdatesWizardClass
        ' The count read from the registry is handed to the startup update check.
        AppCyclesCompleted = ReadRegBackupsCompleted()
        UpWiz.StartupUpdateCheck(AppCyclesCompleted)


        'instantiate registration Wizard with a delegate to launch about

        RegWiz = New Activation_Wizard.RegistrationWizardForm(AddressOf LaunchAboutForm)
        Dim activation_status As Byte
        ' Product_Activated fills activation_status by reference; if the product is not activated
        ' and the user cancels the wizard, startup ends with "Ok".
        If Product_Activated(activation_status) = False Then
            If RegWiz.ShowDialog = DialogResult.Cancel Then
                Throw New Exception("Ok")
            End If
        End If
        ' Startup continues whether Load_XML returns True or False.
        If Load_XML = False Then
        End If
        'move selections from pre version 70400 location to cmdat location
        Dim folder As String = OurDataFolder & "\Selections"

        ' Runs only on a new version's first run, and moves the old folder only when the new one
        ' is missing, so existing selections in the data folder are never replaced.
        If FirstRunNewVersion Then
            Dim Dinfo As New System.IO.DirectoryInfo(folder)
            If Dinfo.Exists = False Then
                Dim folder2 As String = Application.StartupPath & "\Selections"
                Dim Dinfo2 As New System.IO.DirectoryInfo(folder2)
                If Dinfo2.Exists Then
                    'directory exists in old location
                    'move it to new location
                    AddStatusMessage("Moving existing selections folder and files to new location at " & folder, False)
                    Dinfo2.MoveTo(folder)

                End If

            End If
        End If


        SysTrayIcon = New NotifyIcon

        ASM = System.Reflection.Assembly.GetExecutingAssembly()

        ' The resource name must match the embedded icon's namespace-qualified name; the stream is
        ' closed once the Icon is built from it.
        mystream = ASM.GetManifestResourceStream("ZenneNex.DiskIcon16.ico")
        Me.SysTrayIcon.Icon = New Icon(mystream)
        mystream.Close()

        Me.SysTrayIcon.Text = "Enhanced Windows Backup"
        SysTrayMenu = New ContextMenu

        TrayMenuOpen = New MenuItem("Open")
        ' A "-" caption renders as a menu separator.
        TrayMenuSep1 = New MenuItem("-")
        TrayMenuStart = New MenuItem("Start")
        TrayMenuStop = New MenuItem("Stop")

        SysTrayMenu.MenuItems.Add(Me.TrayMenuOpen)
        SysTrayMenu.MenuItems.Add(Me.TrayMenuSep1)
        SysTrayMenu.MenuItems.Add(Me.TrayMenuStart)
        SysTrayMenu.MenuItems.Add(Me.TrayMenuStop)

        Me.SysTrayIcon.ContextMenu = SysTrayMenu
        ' Shown last, after the icon, text and menu are all attached.
        SysTrayIcon.Visible = True


    End Sub

    ''' <summary>
    ''' CByte throws OverflowException for steps outside 0 to 255; after the wizard closes,
    ''' activation status decides between opening the main form and exiting.
    ''' </summary>
    Friend Sub LaunchRegistrationWizard(ByVal RegStep As Integer)
        Dim activation_status As Byte

        RegWiz.StartStep = CByte(RegStep)
        RegWiz.ShowDialog()


        If Product_Activated(activation_status) = True Then
            Launch_MainForm(False)
        Else
            ExitApp()
        End If

    End Sub
    ''' <summary>
    ''' Releases the updates wizard and tray objects and closes the main form, then waits for
    ''' background work before ending.
    ''' </summary>
    Public Sub ExitApp()
        'clean up resources
        Dim counter As Integer
        If UpWiz IsNot Nothing Then
            UpWiz = Nothing
        End If
        If SysTrayMenu IsNot Nothing Then
            SysTrayMenu.Dispose()
        End If
        If SysTrayIcon IsNot Nothing Then
            SysTrayIcon.Dispose()
        End If
        If mf IsNot Nothing Then

            mf.Close()

        End If
        ' Waits at most 300 one-second sleeps, about five minutes, while updates or a registration
        ' check are pending; the notice is shown only on the first pass.
        Do While counter < 300 And (UpdatingInProgress > 0 Or RegAddCheckPending)
            If counter = 0 Then
                MessageBox.Show("The application is currently performing background activities " & _
                                   "and may remain active in the background for up to 5 minutes.", Product_name)

            End If
            'display message to user

            ' tell timer thread for updates to close and wait
            System.Threading.Thread.Sleep(1000)
            counter += 1
        Loop
        ' Reached after either the work finishes or the wait times out, so exit always ends with
        ' the "Ok" exception.
        Throw New Exception("Ok")
    End Sub


End Class
