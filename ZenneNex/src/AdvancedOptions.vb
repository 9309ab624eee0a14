' Edits the backup executable path, the backup window choice and whether the program starts with
' Windows. On load it waits up to about 30 seconds for OptionsMod.RegAddCheckPending to clear,
' then fills the controls from Common.Curr and reads the startup registry state. OK copies the
' fields back to Common.Curr and changes the registry only when the checkbox differs from what was
' read at load. Other buttons pick an executable, launch the saved one, or open help.
Option Strict On
Option Explicit On 

Imports Microsoft.Win32

Public Class AdvancedOptions

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Startup state captured at load, so OK can tell whether the user actually toggled the box.
    ''' </summary>
    Friend InitialRegStartup As Boolean
    Private Sub AdvancedOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SecondsWaited As Integer
        ' Polls once a second on the UI thread, at most 30 times; loading continues after that
        ' even if the check is still pending.
        Do While OptionsMod.RegAddCheckPending And SecondsWaited < 30
            Threading.Thread.Sleep(1000)
            SecondsWaited += 1
        Loop

        NTbackup_Filepath.Text = Common.Curr.NTbackup_Filepath
        NTbackupWindowBox.Items.AddRange(Common.NTbackup_Window_Values)
        ' The stored value is an index into Common.NTbackup_Window_Values, so it must lie within
        ' the items just added.
        NTbackupWindowBox.SelectedIndex = Common.Curr.NTbackup_Window

        InitialRegStartup = OptionsMod.RegStartupRead

        StartupLaunchBox.Checked = InitialRegStartup
    End Sub

    Private Sub NTBackup_Filepath_Browse_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NTBackup_Filepath_Browse_Button.Click
        Dim openFileDial As New OpenFileDialog

        openFileDial.Filter = "executable files (*.exe)|*.exe"

        If openFileDial.ShowDialog() = DialogResult.OK Then

            ' The stream is opened only to be closed again; only the chosen path is kept.
            Dim inputStream As System.IO.Stream = openFileDial.OpenFile()
            If Not inputStream Is Nothing Then inputStream.Close()
            NTbackup_Filepath.Text = openFileDial.FileName
        End If
    End Sub

    Private Sub Launch_Windows_Backup_Button_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Launch_Windows_Backup_Button.Click
        Dim OurProcess As New System.Diagnostics.Process
        ' Uses the saved path in Common.Curr rather than the text box, so a newly browsed path
        ' takes effect only after OK.
        OurProcess.StartInfo.FileName = Common.Curr.NTbackup_Filepath

        OurProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        OurProcess.StartInfo.WorkingDirectory = Common.OurDataFolder & "\Selections"
        OurProcess.Start()
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Common.Curr.NTbackup_Filepath = NTbackup_Filepath.Text
        Common.Curr.NTbackup_Window = NTbackupWindowBox.SelectedIndex

        If Not StartupLaunchBox.Checked = InitialRegStartup Then
            ' Different so change it
            If StartupLaunchBox.Checked Then
                OptionsMod.RegStartupAdd()
            Else
                OptionsMod.RegStartupRemove()
            End If
        End If

        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButt.Click
        ' Closes without copying any field to Common.Curr or touching the registry, since those
        ' writes happen only in OkButton_Click.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub HelpButt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButt.Click
        ' Opens the help file beside the executable at the "Options" keyword index.
        Help.ShowHelp(Me, Application.StartupPath + "\ZenneNex.chm", HelpNavigator.KeywordIndex, "Options")
        Exit Sub

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ntbackup_help_link.LinkClicked
        ' The label's own text is passed to Process.Start, so it must be a target the shell can
        ' open.
        System.Diagnostics.Process.Start(ntbackup_help_link.Text)
    End Sub
End Class
