Imports System.Reflection
Imports System.Threading

'''<summary>
''' Contains references for global areas such as a Startup class, GUI objects for the taskbar etc.
''' Also captures application level errors.
''' </summary>
Module MainGlobal

    'An introduction to tell them what to do when errors occur
    Friend FatalErrIntro As String = "Fatal Error in Enhanced Windows Backup, which will now terminate." _
    & vbCrLf + vbCrLf + "Please help us to improve our software by copying this message and emailing to support@helpdesk.example"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on CurrAppDomain_Exception takes effect once Main
    ''' assigns the current domain here.
    ''' </summary>
    Public WithEvents CurrAppDomain As AppDomain

    Friend Sub FatalError(ByVal loc As String, ByRef ex As System.Exception)
        ' An exception whose message is exactly "Ok" skips the dialog, but the program still exits
        ' below.
        If ex.Message <> "Ok" Then
            Dim txt As String
            txt += FatalErrIntro + vbCrLf + vbCrLf
            txt += ex.Message + vbCrLf + vbCrLf
            txt += ex.StackTrace + vbCrLf + vbCrLf
            Dim entryAssembly As Assembly = Assembly.GetEntryAssembly
            Dim errBox As OurMessageBox.ErrorTextBox
            ' The location tag and thread name show which handler caught the error and on which
            ' thread.
            txt = txt + entryAssembly.FullName + " :: " + loc + " :: " + Thread.CurrentThread.Name
            errBox = New OurMessageBox.ErrorTextBox(txt)
            errBox.ShowDialog()
        End If
        ' This runs in every case, so any call to FatalError ends the program.
        System.Windows.Forms.Application.Exit()
    End Sub

    Sub CurrAppDomain_Exception(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs) Handles CurrAppDomain.UnhandledException
        FatalError("Loc1", CType(e.ExceptionObject, System.Exception))
    End Sub

    Sub ExceptionHandler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        FatalError("Loc2", e.Exception)
    End Sub

    Public pm As Startup
    Public mf As MainForm
End Module
