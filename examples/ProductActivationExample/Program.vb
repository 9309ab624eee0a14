' An example caller of the ProductActivation library: it starts the activation check for
' Enhanced Windows Backup, checks for updates and prints the licence. While the product is not
' activated, RegStart shows the library's registration wizard; Later makes it return False.
Imports System.Threading

Module Program
    Private ReadOnly Messages As New List(Of String)
    Private ReadOnly CheckDone As New ManualResetEvent(False)

    ''' <summary>
    ''' The messages with which an update check ends.
    ''' </summary>
    Private ReadOnly FinalMessages() As String = {"Updating finished", "Checked for updates Ok, 0 updates", _
        "Check for updates unusual reply", "Checking for updates gave client exception", "Error downloading update", _
        "Cannot start a new updates check"}

    Private Sub Status(ByRef message As String)
        Console.WriteLine("status: " & message)
        Dim m As String = message
        If FinalMessages.Any(Function(f) m.StartsWith(f)) Then CheckDone.Set()
    End Sub

    <STAThread>
    Sub Main()
        Dim eula As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EULA.rtf")
        Dim activated As Boolean = RegStart(501, "ZENNENEX", eula, "1.0", "download.com", AddressOf Status, Nothing)
        Console.WriteLine("RegStart returned " & activated & If(activated, "", ": the product is not activated"))

        Check_Updates(False)
        Console.WriteLine(If(CheckDone.WaitOne(TimeSpan.FromMinutes(5)), "Update check finished", "Update check still running"))
        Console.WriteLine("Licence: " & LicenseDescription())
    End Sub
End Module
