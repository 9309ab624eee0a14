' A Windows form that edits one scheduled job held in Curr.Jobs. Load_Data must run before the
' form is shown: it fills the lists, copies the job at the given index into the controls and keeps
' that index in ji, which every later method reads and writes. The frequency choice decides which
' day and time controls are enabled, and the deletion policy decides the keep controls. On Save,
' SaveJob validates the input and writes back only what differs, and the button handler turns its
' result into the form's DialogResult, refreshing mf when the job changed.
Imports Activation_Component.RegistrationGlobals

Public Class JobEditor
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Index into Curr.Jobs of the job being edited; it stays 0 until Load_Data sets it.
    ''' </summary>
    Private ji As Integer
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " FUNCTIONS "


    ''' <summary>
    ''' Returns a boxed Boolean and is skipped for "Hourly". For example "09:30" has length 5, hour
    ''' 9 and minute 30 and matches "##:##", so it passes. "24:00" fails the hour check and "9:30"
    ''' fails the length check; on failure it warns and puts focus back in TimeBox.
    ''' </summary>
    Private Function TimeValid() As Object
        TimeValid = True
        If FrequencyBox.Text <> "Hourly" Then
            If Not (TimeBox.Text.Length = 5 And Val(Microsoft.VisualBasic.Left(TimeBox.Text, 2)) >= 0 _
            And Val(Microsoft.VisualBasic.Left(TimeBox.Text, 2)) < 24 And Val(Mid(TimeBox.Text, 4, 2)) >= 0 And _
            Val(Mid(TimeBox.Text, 4, 2)) < 60 And TimeBox.Text Like "##:##") Then
                TimeValid = False
                MessageBox.Show("Time setting is invalid or not set. Format is hh:mm", Product_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TimeBox.Focus()
            End If
        End If
    End Function
    ''' <summary>
    ''' For weekly frequencies DayBox is refilled with DaysOfWeek and falls back to "Sun" when its
    ''' text is not one of them. For monthly it uses DaysOfMonth and falls back to "1st". Any
    ''' unknown frequency text is cleared.
    ''' </summary>
    Private Sub DayTimeBoxEnable()
        With FrequencyBox
            Select Case .Text
                Case "Every Minute"
                    DayBox.Enabled = False
                    TimeBox.Enabled = False
                Case "Hourly"
                    DayBox.Enabled = False
                    TimeBox.Enabled = False
                Case "Daily", "Every 2 days"
                    DayBox.Enabled = False
                    TimeBox.Enabled = True
                Case "Weekly", "Every 2 weeks"
                    DayBox.Enabled = True
                    TimeBox.Enabled = True
                    DayBox.Items.Clear()
                    DayBox.Items.AddRange(DaysOfWeek)
                    If Array.IndexOf(DaysOfWeek, DayBox.Text) < 0 Then DayBox.Text = "Sun"

                Case "Weekdays"
                    DayBox.Enabled = False
                    TimeBox.Enabled = True
                Case "Monthly"
                    DayBox.Enabled = True
                    TimeBox.Enabled = True
                    DayBox.Items.Clear()
                    DayBox.Items.AddRange(DaysOfMonth)
                    If Array.IndexOf(DaysOfMonth, DayBox.Text) < 0 Then DayBox.Text = "1st"
                Case Else
                    DayBox.Enabled = False
                    TimeBox.Enabled = False
                    .Text = ""
            End Select
        End With
        ' An empty DayBox when disabled means the saved Day is blank for frequencies that use no
        ' day.
        If Not DayBox.Enabled Then DayBox.Text = ""
    End Sub
    Private Sub DeletionPolicyBoxEnable()
        ' Index 0 of DeletionPolicies turns the keep settings off, so their controls are disabled.
        If DeletionPolicyBox.SelectedIndex = 0 Then
            KeepTypeBox.Enabled = False
            KeepValueBox.Enabled = False
        Else
            KeepTypeBox.Enabled = True
            KeepValueBox.Enabled = True
        End If
    End Sub

    Public Sub Load_Data(ByVal J As Integer, ByVal NewJob As Boolean)
        FrequencyBox.Items.AddRange(FreqString)
        DeletionPolicyBox.Items.AddRange(DeletionPolicies)
        KeepTypeBox.Items.AddRange(KeepTypes)

        ' From here on JobNameBox.Enabled doubles as the "new job" flag used by SaveJob and
        ' JobEditor_Activated.
        ji = J      'Set global so that everything else in this Form refers to this job

        If NewJob = False Then
            'changing existing job
            JobNameBox.Enabled = False
        End If

        JobNameBox.Text = Curr.Jobs(ji).Name
        ' Setting this text raises TextChanged, which runs DayTimeBoxEnable before DayBox is
        ' loaded.
        FrequencyBox.Text = Curr.Jobs(ji).Frequency
        TimeBox.Text = Curr.Jobs(ji).TimeOfDay

        DayBox.Text = Curr.Jobs(ji).Day
        OptionsBox.Text = Curr.Jobs(ji).Options

        ' Last_Run is only shown when it is later than FirstDate, so a job that has never run
        ' leaves the box empty.
        If Curr.Jobs(ji).Last_Run > FirstDate Then Last_Run_box.Text = Curr.Jobs(ji).Last_Run
        KeepTypeBox.Text = Curr.Jobs(ji).Keep_Type
        KeepValueBox.Text = Curr.Jobs(ji).Keep_Value
        DeletionPolicyBox.SelectedIndex = Curr.Jobs(ji).Deletion_Policy
        DescriptionBox.Text = Curr.Jobs(ji).Description
        OnHoldBox.Checked = Curr.Jobs(ji).On_Hold

        ' Run again after all values are loaded, so the enabled state and the day list match the
        ' loaded frequency and day.
        DayTimeBoxEnable()
        DeletionPolicyBoxEnable()

    End Sub
    ''' <summary>
    ''' Compares every editable field with the stored job. SaveJob uses the result to choose between
    ''' Yes (written) and OK (nothing to write).
    ''' </summary>
    Private Function Settings_Changed() As Boolean
        If Curr.Jobs(ji).Name <> JobNameBox.Text Or Curr.Jobs(ji).Frequency <> FrequencyBox.Text Or _
           Curr.Jobs(ji).Day <> DayBox.Text Or Curr.Jobs(ji).TimeOfDay <> TimeBox.Text Or _
           Curr.Jobs(ji).Options <> OptionsBox.Text Or Curr.Jobs(ji).Description <> DescriptionBox.Text Or _
            Curr.Jobs(ji).Keep_Value <> KeepValueBox.Text Or Curr.Jobs(ji).Keep_Type <> KeepTypeBox.Text Or _
            Curr.Jobs(ji).Deletion_Policy <> DeletionPolicyBox.SelectedIndex Or _
            Curr.Jobs(ji).On_Hold <> OnHoldBox.Checked Then
            Settings_Changed = True
        Else
            Settings_Changed = False
        End If
    End Function
    ''' <summary>
    ''' Returns No when validation fails, so the form stays open; Yes after writing changed fields;
    ''' OK when nothing differs. Name checks run only for a new job, because the name box is
    ''' disabled when editing.
    ''' </summary>
    Private Function SaveJob() As DialogResult
        Dim c As System.CharEnumerator
        If JobNameBox.Enabled Then
            'Ensure name is valid
            If Len(JobNameBox.Text) < 4 Then
                MessageBox.Show("Must enter a name for the job with at least 4 chars", Product_name, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Windows.Forms.DialogResult.No
            End If

            ' Each character is checked in turn: "Backup_1" passes, while "Back.up" is rejected at
            ' the '.'.
            c = JobNameBox.Text.GetEnumerator
            Do While c.MoveNext
                If Not (Char.IsLetterOrDigit(c.Current) Or c.Current = "_" Or _
                        c.Current = "-" Or c.Current = " ") Then
                    MessageBox.Show("Job name may only include letters, digits, underscores, hyphens & spaces", "Warning", MessageBoxButtons.OK)
                    Return Windows.Forms.DialogResult.No
                End If
            Loop

            'Ensure that no other job has this name
            Dim j As GlobalVars.Job
            For Each j In Curr.Jobs
                If j.Valid Then
                    ' The match ignores case, so "Nightly" clashes with an existing "NIGHTLY".
                    If JobNameBox.Text.ToUpper = j.Name.ToUpper Then
                        MessageBox.Show("There is already a job with the same name, please choose a different name", Product_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return DialogResult.No
                    End If
                End If
            Next
        End If

        ' The frequency must be exactly one of FreqString, because the box also accepts typed
        ' text.
        If Array.IndexOf(FreqString, FrequencyBox.Text) < 0 Then
            MessageBox.Show("You must select a Frequency for this job", Product_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return DialogResult.No
        End If

        If TimeBox.Enabled AndAlso Not TimeValid() Then
            Return DialogResult.No
        End If
        If DeletionPolicyBox.SelectedIndex > 0 Then
            ' The keep value must be at least 3: "2" is rejected and "3" accepted, and non-numeric
            ' text gives Val 0 and is rejected too.
            If KeepTypeBox.Text = "" Or Val(KeepValueBox.Text) < 3 Then

                MessageBox.Show("Please enter a 'keep' value for the deletion policy of > 2" + Chr(13) + _
                    "and select whether it refers to files or capacity in the drop down box", Product_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return DialogResult.No
            End If
        End If


        ' Disabled fields are blanked before comparing, so leftover text in them neither counts as
        ' a change nor gets stored.
        If (Not TimeBox.Enabled) Then TimeBox.Text = ""
        If (Not DayBox.Enabled) Then DayBox.Text = ""
        If Settings_Changed() Then

            Curr.Jobs(ji).Name = JobNameBox.Text
            Curr.Jobs(ji).Frequency = FrequencyBox.Text
            Curr.Jobs(ji).Day = DayBox.Text
            Curr.Jobs(ji).TimeOfDay = TimeBox.Text
            Curr.Jobs(ji).Options = OptionsBox.Text
            Curr.Jobs(ji).Description = DescriptionBox.Text

            Curr.Jobs(ji).Keep_Value = KeepValueBox.Text
            Curr.Jobs(ji).Keep_Type = KeepTypeBox.Text
            Curr.Jobs(ji).Deletion_Policy = DeletionPolicyBox.SelectedIndex
            Curr.Jobs(ji).On_Hold = OnHoldBox.Checked
            ' A new job starts with File_Index 1.
            If JobNameBox.Enabled Then
                'New job
                Curr.Jobs(ji).File_Index = 1
            End If
            Return DialogResult.Yes
        Else
            Return DialogResult.OK
        End If

    End Function
#End Region


    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' On No the handler exits without setting DialogResult, which keeps the modal form open
        ' for correction. Setting any other result closes it.
        Dim Result As DialogResult = SaveJob()
        Select Case Result
            Case DialogResult.No
                Exit Sub
            Case DialogResult.Yes
                mf.Fill_Form()
        End Select
        DialogResult = Result

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Closes without touching Curr.Jobs; edits made in the controls are discarded.
        DialogResult = DialogResult.Cancel
    End Sub
    Private Sub JobEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub FrequencyBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FrequencyBox.TextChanged
        ' Keeps the day and time controls in step as the user changes the frequency.
        DayTimeBoxEnable()
    End Sub

    Private Sub DeletionPolicyBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeletionPolicyBox.SelectedIndexChanged
        DeletionPolicyBoxEnable()
    End Sub
    Private Sub MyHelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyHelpButton.Click
        ' Opens the help file in the application folder at its "Job Editor" keyword.
        Help.ShowHelp(Me, Application.StartupPath + "\ZenneNex.chm", HelpNavigator.KeywordIndex, "Job Editor")
    End Sub

    Private Sub JobEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Focus goes to the first field the user can edit: the name for a new job, otherwise the
        ' description.
        If JobNameBox.Enabled Then
            JobNameBox.Focus()
        Else
            DescriptionBox.Focus()
        End If
    End Sub
End Class
