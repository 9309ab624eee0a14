Imports System.Reflection
Imports System.Threading

''' <summary>
''' Answers the modal dialogs that the code under test opens, as a user would: a background thread
''' watches the open forms and gives each visible one the DialogResult that Choose returns for it
''' (None leaves it open). Every answered dialog is described in Seen.
''' </summary>
Public NotInheritable Class DialogAnswerer
    Implements IDisposable

    Private ReadOnly Choose As Func(Of Form, DialogResult)
    Private ReadOnly Watcher As Thread
    Private Stopping As Boolean
    Private ReadOnly SeenList As New List(Of String)

    Public Sub New(ByVal choose As Func(Of Form, DialogResult))
        Me.Choose = choose
        Watcher = New Thread(AddressOf Watch)
        Watcher.IsBackground = True
        Watcher.Start()
    End Sub

    ''' <summary>
    ''' Answers every dialog with the same result.
    ''' </summary>
    Public Sub New(ByVal result As DialogResult)
        Me.New(Function(f) result)
    End Sub

    Public ReadOnly Property Seen() As List(Of String)
        Get
            SyncLock SeenList
                Return New List(Of String)(SeenList)
            End SyncLock
        End Get
    End Property

    Private Sub Watch()
        Dim answered As New HashSet(Of Form)
        While Not Stopping
            Dim forms() As Form = {}
            Try
                forms = Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
                ' The collection changed while it was read; the next pass reads it again.
            End Try
            For Each f As Form In forms
                If f.Visible AndAlso f.IsHandleCreated AndAlso Not answered.Contains(f) Then
                    Dim result As DialogResult = Choose(f)
                    If result <> DialogResult.None Then
                        answered.Add(f)
                        SyncLock SeenList
                            SeenList.Add(Describe(f))
                        End SyncLock
                        f.BeginInvoke(New MethodInvoker(Sub() f.DialogResult = result))
                    End If
                End If
            Next
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' The caption and the texts shown in a dialog, such as "Warning | The configuration file ...".
    ''' </summary>
    Public Shared Function Describe(ByVal f As Form) As String
        Dim texts As New List(Of String) From {f.Text}
        For Each c As Control In f.Controls
            If c.Text <> "" Then texts.Add(c.Text)
        Next
        ' The runtime's own message box draws its text instead of holding it in a control.
        Dim message As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If message IsNot Nothing Then texts.Add(CStr(message.GetValue(f)))
        Return String.Join(" | ", texts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Stopping = True
        Watcher.Join()
    End Sub
End Class

''' <summary>
''' Reaches members that the program calls from inside its own classes, such as an event handler.
''' </summary>
Public Module Reach
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Raises a handler that takes (sender, EventArgs), as a click or a form event does.
    ''' </summary>
    Public Sub Raise(ByVal target As Object, ByVal handler As String)
        CallPrivate(target, handler, target, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Forms under test are not shown, so their Activated event is raised here.
    ''' </summary>
    Public Sub Activate(ByVal f As Form)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {EventArgs.Empty})
    End Sub
End Module

''' <summary>
''' State shared by the tests: the program's parameters, a registry without the program's own keys,
''' temporary folders and the log.
''' </summary>
Public Module TestEnvironment
    Public Const ProductKey As String = "SOFTWARE\DorvaDex\ZENNENEX"
    Public Const GuidKey As String = "SOFTWARE\Classes\CLSID\{E64A8138-4B9A-44bd-9D52-DAA544FF9DE0}"

    ''' <summary>
    ''' Sets the program's parameters as PublishAppParams does (the test runner has no entry assembly
    ''' to read the version from), and removes the keys that the program writes, so the registry
    ''' holds only what a Windows installation holds.
    ''' </summary>
    Public Sub FreshInstall()
        Activation_Component.RegistrationGlobals.AppVersion = "1.0.0.0"
        Activation_Component.RegistrationGlobals.Product_ID = ZenneNex.AppParams.aProduct_ID
        Activation_Component.RegistrationGlobals.Product_tag = ZenneNex.AppParams.aProduct_Tag
        Activation_Component.RegistrationGlobals.Product_name = ZenneNex.AppParams.aProduct_name
        Activation_Component.RegistrationGlobals.Channel_Version = ZenneNex.AppParams.aChannel_Version
        Activation_Component.RegistrationGlobals.OurGuid = ZenneNex.AppParams.aGUID
        Activation_Component.RegistrationGlobals.EULA_path = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "EULA.rtf")
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\DorvaDex", False)
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(GuidKey, False)
        ' A new process starts with no serial number read yet.
        Activation_Component.RegistrationGlobals.ActCode = Nothing
        Activation_Component.RegistrationGlobals.RegistrationState = 0
        Activation_Component.RegistrationGlobals.eProductSerialNumber = 0
        Activation_Component.RegistrationGlobals.eProductSerialNumberMethod = 0
    End Sub

    ''' <summary>
    ''' Empty settings and a data folder of the test's own, as after a start that is not the first
    ''' of a new version.
    ''' </summary>
    Public Sub FreshSettings()
        Activation_Component.RegistrationGlobals.FirstRunNewVersion = False
        ZenneNex.Common.OurDataFolder = NewFolder()
        ZenneNex.Common.Curr = New ZenneNex.Settings
    End Sub

    Public Function NewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ewbtest-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Sends the log to a new file and returns its path.
    ''' </summary>
    Public Function NewLog() As String
        Logging.Logging.LogFilePath = IO.Path.Combine(NewFolder(), "EWBlog.txt")
        Return Logging.Logging.LogFilePath
    End Function

    Public Function LogText() As String
        Return If(IO.File.Exists(Logging.Logging.LogFilePath), IO.File.ReadAllText(Logging.Logging.LogFilePath), "")
    End Function

    Public Function ProductValue(ByVal name As String) As Object
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(ProductKey)
            Return If(k Is Nothing, Nothing, k.GetValue(name))
        End Using
    End Function

    ''' <summary>
    ''' Waits until condition holds, for at most the given seconds.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > until Then Return False
            Thread.Sleep(100)
        End While
        Return True
    End Function
End Module

''' <summary>
''' Runs the stand-in for the maker's web services (stubs/ServicesServer) on a free local port,
''' serving the updates in its own folder.
''' </summary>
Public NotInheritable Class ServicesStandIn
    Implements IDisposable

    Public ReadOnly UpdatesFolder As String = NewFolder()
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process

    Public Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Server = New Process()
        Server.StartInfo.FileName = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "ServicesServer.exe")
        Server.StartInfo.Arguments = """" & UpdatesFolder & """ " & Port
        Server.StartInfo.UseShellExecute = False
        Server.StartInfo.RedirectStandardOutput = True
        Server.Start()
        WaitFor(Function() Listening())
    End Sub

    Public ReadOnly Property Url() As String
        Get
            Return "http://127.0.0.1:" & Port
        End Get
    End Property

    Private Function Listening() As Boolean
        Try
            Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds an update: its file of the given bytes, and its catalog entry beside it.
    ''' </summary>
    Public Sub AddUpdate(ByVal id As Integer, ByVal tag As String, ByVal filename As String, ByVal content() As Byte, _
                         ByVal mandatory As Boolean, ByVal silent As Boolean)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.Combine(UpdatesFolder, filename)))
        IO.File.WriteAllBytes(IO.Path.Combine(UpdatesFolder, filename), content)
        IO.File.WriteAllLines(IO.Path.Combine(UpdatesFolder, id & ".update"), New String() { _
            "Version_ID=" & id, "Filename=" & filename, "Product_Tag=" & tag, "Product_Name=Enhanced Windows Backup", _
            "Description=Update " & id, "Version=1.0." & id, "M1=" & mandatory, "S1=" & silent, "Parameters=", _
            "RequiresAdmin=False", "P1=p" & id, "DateAvailable=2026-12-01"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
