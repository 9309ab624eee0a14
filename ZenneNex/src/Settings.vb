' Keeps the backup configuration in an XML file in the data folder. Load_XML reads the file into
' Curr, using Load_Settings for the Settings block and Load_Job for each job, then copies Curr
' into Prev with CopyTo. Save_Settings writes Curr back to the same file and refreshes Prev, so
' Settings.CompareTo can later check Curr against that snapshot field by field. A file that is
' absent or malformed falls back to SetDefaults. BackupListViewItemComparer orders list view rows
' by the text of one column.
Imports Activation_Component

''' <summary>
''' Sorts with String.Compare on the text of one sub-item, so numbers are ordered as text: "10"
''' comes before "9". The column index must exist on every item compared.
''' </summary>
Friend Class BackupListViewItemComparer
    Implements IComparer

    ''' <summary>
    ''' Sub-item index to compare; 0 is the item's own text.
    ''' </summary>
    Private col As Integer

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer)
        col = column
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
    End Function
End Class

Public Class Settings

    Public NTbackup_Filepath As String
    Public Destination_Folder As String
    Public NTbackup_Window As Integer
    Public Jobs() As Job

    ''' <summary>
    ''' Copies the three scalar fields and builds a new Jobs array of the same length, filled
    ''' element by element. When this object's Jobs is Nothing, b.Jobs keeps whatever it already
    ''' held.
    ''' </summary>
    Public Sub CopyTo(ByRef b As Settings)

        b.Destination_Folder = Me.Destination_Folder
        b.NTbackup_Filepath = Me.NTbackup_Filepath
        b.NTbackup_Window = Me.NTbackup_Window
        If Not Me.Jobs Is Nothing Then
            Dim i, count As Integer
            count = Me.Jobs.Length
            ' ReDim to count - 1 gives exactly count slots; a zero-length source gives an empty
            ' array.
            ReDim b.Jobs(count - 1)
            For i = 0 To count - 1
                b.Jobs(i) = Me.Jobs(i)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the three scalar fields match, both job arrays are present or both
    ''' absent, their lengths are equal and each pair of jobs at the same index matches on all
    ''' thirteen listed fields. Jobs are matched by position, so reordering the same jobs counts as
    ''' a difference.
    ''' </summary>
    Public Function CompareTo(ByRef b As Settings)
        Dim Result As Boolean = False
        If Me.Destination_Folder = b.Destination_Folder AndAlso _
            Me.NTbackup_Filepath = b.NTbackup_Filepath AndAlso _
            Me.NTbackup_Window = b.NTbackup_Window AndAlso _
            (Me.Jobs Is Nothing) = (b.Jobs Is Nothing) Then
            If Not Me.Jobs Is Nothing Then
                If Me.Jobs.Length <> b.Jobs.Length Then   ''  different numbers of jobs
                    Return Result
                End If
                Dim i As Integer
                For i = 0 To Me.Jobs.Length - 1
                    If (Me.Jobs(i).Frequency <> b.Jobs(i).Frequency) Or _
                        (Me.Jobs(i).Name <> b.Jobs(i).Name) Or _
                        (Me.Jobs(i).Options <> b.Jobs(i).Options) Or _
                        (Me.Jobs(i).TimeOfDay <> b.Jobs(i).TimeOfDay) Or _
                        (Me.Jobs(i).Day <> b.Jobs(i).Day) Or _
                        (Me.Jobs(i).Description <> b.Jobs(i).Description) Or _
                        (Me.Jobs(i).Last_Run <> b.Jobs(i).Last_Run) Or _
                        (Me.Jobs(i).Keep_Type <> b.Jobs(i).Keep_Type) Or _
                        (Me.Jobs(i).Keep_Value <> b.Jobs(i).Keep_Value) Or _
                        (Me.Jobs(i).Deletion_Policy <> b.Jobs(i).Deletion_Policy) Or _
                        (Me.Jobs(i).On_Hold <> b.Jobs(i).On_Hold) Or _
                        (Me.Jobs(i).File_Index <> b.Jobs(i).File_Index) Or _
                        (Me.Jobs(i).Valid <> b.Jobs(i).Valid) _
                       Then

                        Return Result
                    End If
                Next
            End If
            Result = True
        End If
        Return Result
    End Function

    Public Sub SetDefaults()

        Me.Destination_Folder = "C:\Temp\"
        ' Points at ntbackup.exe in the Windows system folder.
        Me.NTbackup_Filepath = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\ntbackup.exe"
        Me.NTbackup_Window = 1
        Me.Jobs = Nothing

    End Sub
End Class

Module SettingsFile

    ''' <summary>
    ''' Name is read outside any Try, so a job node without a Name element throws out of Load_Job.
    ''' Every other field has its own Try, so a missing or unconvertible element leaves that field
    ''' unchanged, or sets the default given in its Catch, and loading goes on.
    ''' </summary>
    Public Sub Load_Job(ByVal xmljob As Xml.XmlNode, ByRef J As Job)
        J.Name = xmljob("Name").InnerText
        Try
            J.TimeOfDay = xmljob("Time_Of_Day").InnerText
        Catch
        End Try
        Try
            J.Day = xmljob("Day").InnerText
        Catch
        End Try
        Try
            J.Frequency = xmljob("Frequency").InnerText
        Catch
        End Try
        Try
            J.Options = xmljob("Options").InnerText
        Catch
        End Try
        Try
            Dim x As String = xmljob("Last_Run").InnerText
            ' A separator found after the first character marks a date string. Anything else is
            ' read as whole seconds, which is the form Save_Settings writes.
            If x.IndexOfAny(CommonToAll.DateSeparatorChars) > 0 Then
                J.Last_Run = CType(x, Date)

            Else
                ' Seconds become ticks: a stored 60 gives 600,000,000 ticks, one minute past
                ' DateTime.MinValue.
                J.Last_Run = New Date(CType(x, Long) * TimeSpan.TicksPerSecond)

            End If

        Catch
            ' A missing or unparsable Last_Run falls back to RegistrationGlobals.FirstDate.
            J.Last_Run = RegistrationGlobals.FirstDate
        End Try
        Try
            J.Keep_Value = xmljob("Keep_Value").InnerText
        Catch
        End Try
        Try

            J.Keep_Type = xmljob("Keep_Type").InnerText
        Catch
        End Try
        Try

            J.Deletion_Policy = CType(xmljob("Deletion_Policy").InnerText, Integer)
        Catch
        End Try
        Try
            J.On_Hold = CType(xmljob("On_Hold").InnerText, Boolean)
        Catch
            J.On_Hold = False
        End Try
        Try
            J.File_Index = CType(xmljob("File_Index").InnerText, Integer)
        Catch
            ' A missing File_Index becomes 1. Save_Settings omits values of 0 or less, so a saved
            ' 0 reloads as 1.
            J.File_Index = 1
        End Try
        Try
            J.Description = xmljob("Description").InnerText
        Catch
        End Try
        J.Valid = True
    End Sub

    ''' <summary>
    ''' Each field is read on its own. A missing element or a bad integer keeps the value S already
    ''' held.
    ''' </summary>
    Public Sub Load_Settings(ByVal xml As Xml.XmlNode, ByRef S As Settings)
        Try
            S.Destination_Folder = xml("Destination_Folder").InnerText
            ' Forces a trailing backslash so a file name can be appended directly: "D:\Backups"
            ' becomes "D:\Backups\".
            If Not S.Destination_Folder.EndsWith("\") Then
                S.Destination_Folder &= "\"
            End If
        Catch
        End Try
        Try
            S.NTbackup_Filepath = xml("NTbackup_Filepath").InnerText
        Catch
        End Try
        Try
            S.NTbackup_Window = CType(xml("NTbackup_Window").InnerText, Integer)
        Catch
        End Try
    End Sub


    Public Function Load_XML() As Boolean
        Dim ok As Boolean = False
        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, external DTDs and entities named in the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        Dim F As String = OurDataFolder & "\EWB_Config.xml"
        ' On the first run of a new version, a config file left in the startup folder is moved
        ' into the data folder, unless one is already there.
        If RegistrationGlobals.FirstRunNewVersion Then
            Dim file As New IO.FileInfo(F)
            If file.Exists = False Then
                ' move file from previous version to the new location
                Dim f2 As String = Application.StartupPath & "\EWB_Config.xml"
                Dim file2 As New IO.FileInfo(f2)
                If file2.Exists Then
                    Dim m As String = "Moving existing config file to new location at " & F
                    Logging.Logging.AddStatusMessage(m, False)
                    file2.MoveTo(F)
                End If
            End If
        End If
        Try
            xmlDoc.Load(F)
            ok = True
        Catch ex As Exception
            ' A file that is there but can't be read is left as it is: loading the defaults over
            ' it would overwrite the stored jobs at the next save.
            If IO.File.Exists(F) Then Throw New Exception("The configuration file " & F & " could not be read. " & ex.Message, ex)
            ' A missing file prompts the user only when this is not a first run. Any dialog result
            ' above DialogResult.OK throws to the caller.
            If Not RegistrationGlobals.FirstRunNewVersion Then
                Dim m As String = "The configuration file could not be found." & vbCrLf & vbCrLf & "If this is the first time that you have used Enhanced Windows Backup, then don't worry, click Continue. The configuration that you create will be saved automatically and you will not see this message again."
                Dim box As New OurMessageBox.PlainMsgBox("Warning", m, "Continue", "Exit")
                If box.ShowDialog() > DialogResult.OK Then
                    Throw New Exception("Ok")
                End If
            End If

        End Try
        If ok Then
            Try
                ' A missing Settings or Jobs block is absorbed by its inner Try, leaving what Curr
                ' already holds.
                Dim xP As Xml.XmlNode = xmlDoc
                Dim xn As Xml.XmlNode = xP("Config")
                Try
                    Load_Settings(xn("Settings"), Curr)
                Catch

                End Try
                Try
                    Dim i As Integer = 0
                    For Each xj As Xml.XmlNode In xn("Jobs").ChildNodes
                        ' Grows the array by one slot per child node. A job that throws ends the
                        ' loop: its partly loaded slot stays, and later nodes are not read.
                        ReDim Preserve Curr.Jobs(i)
                        Load_Job(xj, Curr.Jobs(i))
                        i += 1
                    Next
                Catch

                End Try
            Catch
                MessageBox.Show("The xml settings file is not formatted correctly and has been discarded", RegistrationGlobals.Product_name)
                ok = False

            End Try
        End If
        ' On failure Curr gets defaults and Prev is not refreshed; the startup registration runs
        ' either way on failure, but on success only on the first run of a new version.
        If Not ok Then
            Curr.SetDefaults()
            RegStartupAdd()
        Else
            Curr.CopyTo(Prev)
            If RegistrationGlobals.FirstRunNewVersion Then
                RegStartupAdd()
            End If
            ' save populated Curr object for comparison later
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Writes only jobs whose Valid is True. Empty strings, a zero Deletion_Policy, a False On_Hold
    ''' and a File_Index of 0 or less are left out. On reload, a missing On_Hold becomes False and a
    ''' missing Deletion_Policy leaves the job's existing value.
    ''' </summary>
    Public Sub Save_Settings()

        ' The local takes the module-level Curr so the rest of the method reads the same object.
        Dim Curr As Settings = ZenneNex.Curr
        Dim xmlDoc As New Xml.XmlDocument
        Dim xnMain As Xml.XmlNode
        Dim xmlBackups, xmlMain As Xml.XmlElement, xn As Xml.XmlElement
        Dim i As Integer

        xnMain = xmlDoc.AppendChild(xmlDoc.CreateElement("Config"))
        xmlBackups = xnMain.AppendChild(xmlDoc.CreateElement("Jobs"))
        For i = 0 To If(Curr.Jobs Is Nothing, -1, Curr.Jobs.GetLength(0) - 1)
            If Curr.Jobs(i).Valid Then
                xn = xmlDoc.CreateElement("Backup_Definition")
                xmlMain = xmlDoc.CreateElement("Name")
                xmlMain.InnerText = Curr.Jobs(i).Name
                xn.AppendChild(xmlMain)
                If Curr.Jobs(i).TimeOfDay <> "" Then
                    xmlMain = xmlDoc.CreateElement("Time_Of_Day")
                    xmlMain.InnerText = Curr.Jobs(i).TimeOfDay
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Day <> "" Then
                    xmlMain = xmlDoc.CreateElement("Day")
                    xmlMain.InnerText = Curr.Jobs(i).Day
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Frequency <> "" Then
                    xmlMain = xmlDoc.CreateElement("Frequency")
                    xmlMain.InnerText = Curr.Jobs(i).Frequency
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Options <> "" Then
                    xmlMain = xmlDoc.CreateElement("Options")
                    xmlMain.InnerText = Curr.Jobs(i).Options
                    xn.AppendChild(xmlMain)
                End If
                xmlMain = xmlDoc.CreateElement("Last_Run")
                ' Integer division stores whole seconds and drops the rest: 12,345,678,901 ticks
                ' are saved as 1234.
                xmlMain.InnerText = Curr.Jobs(i).Last_Run.Ticks \ TimeSpan.TicksPerSecond
                xn.AppendChild(xmlMain)
                If Curr.Jobs(i).Keep_Type <> "" Then
                    xmlMain = xmlDoc.CreateElement("Keep_Type")
                    xmlMain.InnerText = Curr.Jobs(i).Keep_Type
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Keep_Value <> "" Then
                    xmlMain = xmlDoc.CreateElement("Keep_Value")
                    xmlMain.InnerText = Curr.Jobs(i).Keep_Value
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Deletion_Policy <> 0 Then
                    xmlMain = xmlDoc.CreateElement("Deletion_Policy")
                    xmlMain.InnerText = Curr.Jobs(i).Deletion_Policy
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).On_Hold Then
                    xmlMain = xmlDoc.CreateElement("On_Hold")
                    xmlMain.InnerText = Curr.Jobs(i).On_Hold
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).File_Index > 0 Then
                    xmlMain = xmlDoc.CreateElement("File_Index")
                    xmlMain.InnerText = Curr.Jobs(i).File_Index
                    xn.AppendChild(xmlMain)
                End If
                If Curr.Jobs(i).Description <> "" Then
                    xmlMain = xmlDoc.CreateElement("Description")
                    xmlMain.InnerText = Curr.Jobs(i).Description
                    xn.AppendChild(xmlMain)
                End If
                xmlBackups.AppendChild(xn)
            End If
        Next
        ' Settings follows Jobs, but Load_XML looks both up by name, so their order does not
        ' matter.
        xmlBackups = xnMain.AppendChild(xmlDoc.CreateElement("Settings"))
        xmlMain = xmlDoc.CreateElement("NTbackup_Filepath")
        xmlMain.InnerText = Curr.NTbackup_Filepath
        xmlBackups.AppendChild(xmlMain)
        xmlMain = xmlDoc.CreateElement("NTbackup_Window")
        xmlMain.InnerText = Curr.NTbackup_Window
        xmlBackups.AppendChild(xmlMain)
        xmlMain = xmlDoc.CreateElement("Destination_Folder")
        xmlMain.InnerText = Curr.Destination_Folder
        xmlBackups.AppendChild(xmlMain)

        Dim f As String = OurDataFolder & "\EWB_Config.xml"
        ' Overwrites the file in the data folder, the same path Load_XML reads; a write failure
        ' propagates to the caller.
        xmlDoc.Save(f)

        ' Refreshing Prev makes Curr.CompareTo(Prev) True until Curr is next edited.
        Curr.CopyTo(Prev)


    End Sub

End Module
