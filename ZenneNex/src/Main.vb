Imports System.Threading

Class Main
    <STAThread()> _
    Shared Sub Main()
        ' Assign this first, so errors from any thread reach FatalError through the Handles
        ' clause.
        CurrAppDomain = AppDomain.CurrentDomain
        ' This catches errors raised on the UI thread while the message loop is running.
        AddHandler Application.ThreadException, AddressOf ExceptionHandler
        Try
            MainInner()
        Catch ex As Exception
            FatalError("Loc3", ex)
        End Try
    End Sub

    Shared Sub MainInner()
        ' This name appears in the fatal error text.
        Thread.CurrentThread.Name = "ZenneNex_Main"
        'Firstly do a check for multiple instances of a single instance app.
        Dim procs As Process() = Process.GetProcessesByName("ZenneNex")
        ' The list includes this process, so more than one entry means another copy is running.
        If procs IsNot Nothing AndAlso procs.Length > 1 Then
            MessageBox.Show("Enhanced Windows Backup is already running. Look for the Enhanced Windows Backup icon in the notification area (system tray) and double click it to make Enhanced Windows Backup pop-up.")
        Else
            pm = New Startup 'this needs to go first as it checks registration etc.
            If Not pm.Quiet Then
                'In Main any forms that need to be launched when you double-click the program.
                'Show this first in case something in startup balks.
                pm.Launch_MainForm(True)
            End If
            Engine.Start_Engine(60)
            ' No form is passed, so closing the window leaves the loop running until
            ' Application.Exit is called.
            Application.Run()
        End If
    End Sub
End Class
