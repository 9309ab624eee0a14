''' <summary>
''' Holds shared lookup tables of display strings and day counts, plus process-wide state: the
''' current and previous Settings, a first-main-form flag, and references to the job editor,
''' selections editor and the two wizards. As module members, every form reads and writes the same
''' single copy.
''' </summary>
Module Common
    Friend FreqString() As String = New String() {"Every Minute", "Hourly", "Daily", "Every 2 days", "Weekdays", "Weekly", "Every 2 weeks", "Monthly"}
    Friend DaysOfWeek() As String = New String() {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
    Friend DaysOfMonth() As String = New String() {"1st", "2nd", "3rd", "7th", "14th", "21st", "28th", "last"}
    ''' <summary>
    ''' Index 0 is a placeholder so a month number 1 to 12 indexes directly, e.g. DaysInMonth(2) =
    ''' 28; February is always 28 here.
    ''' </summary>
    Friend DaysInMonth() As Integer = New Integer() {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
    Friend DeletionPolicies() As String = New String() {"no deletion", "delete oldest", "linear spread"}
    ''' <summary>
    ''' Job.Deletion_Policy holds the index into DeletionPolicies, so 0 ("no deletion") deletes nothing.
    ''' </summary>
    Friend Enum DeletionPolicy
        DeleteOldest = 1
        LinearSpread = 2
        ''' <summary>
        ''' Members after LinearSpread count on from it, so Random = 3 and Defined = 6.
        ''' </summary>
        Random
        LiveRandom
        PrelimRandom
        Defined
        Unknown
    End Enum
    Friend KeepTypes() As String = New String() {"Files", "GBytes", "MBytes"}
    Friend NTbackup_Window_Values() As String = New String() {"Normal", "Hidden", "Minimized", "Maximized"}

    Public OurDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DorvaDex"          ' This is our common data area
    Friend Curr As New Settings
    Friend Prev As New Settings

    Friend DoneFirstMainForm As Boolean = False

    Friend je As JobEditor
    Friend se As SelectionsEditor
    Friend SelectionsEditorCount As Integer

    Friend RegWiz As Activation_Wizard.RegistrationWizardForm
    Friend UpWiz As Updates_Wizard.UpdatesWizardClass


End Module
