' Keeps a machine-wide Run registry entry so the program launches at login with the /Q /START
' arguments. RegStartupAdd writes the entry through RegStartupAddInner, then starts a background
' thread running RegAddCheck. That thread waits, uses RegStartupRead to confirm the entry still
' points at an existing file, and offers the user one retry if it does not. RegStartupRemove
' deletes the entry. The shared RegAddCheckPending flag stops a second add and check while a check
' is still waiting.
Imports Activation_Component

Public Module OptionsMod

#Region " Startup/Shutdown "

  ''' <summary>
  ''' Stays True from when a check thread is started until that thread finishes, at least 30 seconds
  ''' later; while it is True, RegStartupAdd does nothing.
  ''' </summary>
  Friend RegAddCheckPending As Boolean
  Private RegAddCheckThread As Threading.Thread

  Public Sub RegStartupAdd()

    If RegAddCheckPending = True Then Exit Sub

    RegStartupAddInner()

    ' The check runs on its own thread so the 30-second wait and any message box do not block the
    ' caller.
    RegAddCheckThread = New Threading.Thread(AddressOf RegAddCheck)
    RegAddCheckThread.Name = "regadd_check"
    RegAddCheckThread.Start()
    RegAddCheckPending = True

  End Sub

  Private Sub RegAddCheck()

    'will be called when backup thread starts .. so can wait a little while prior to this
    'thread checking that the Run Key is still there
    Threading.Thread.Sleep(30000)
    ' False both when the value is gone and when it names a file that no longer exists.
    If RegStartupRead() = False Then
      If MessageBox.Show("It is possible that protection software on your computer " _
                   & "(e.g. anti-spyware/virus/malware/adware) has stopped Enhanced Windows Backup" _
                   & " from adding the 'run' registry key that it needs in order to allow Enhanced Windows Backup" _
                   & " to startup automatically when you log in. This does not mean that your protection software has detected that " _
                   & "Enhanced Windows Backup is committing any of these breaches, but often protection " _
                   & "software simply blocks all attempts to add an entry to the 'run' registry key as a matter of policy." & vbCrLf & vbCrLf _
                   & "If you do not allow Enhanced Windows Backup to add this key, then your backups may not take place at the times you have chosen. If your protection software gives you the option then we recommend that you tell it to allow " _
                   & "Enhanced Windows Backup to add this key." & vbCrLf & vbCrLf _
                   & "Would you like Enhanced Windows Backup to try to add the registry key again now ?", _
                   RegistrationGlobals.Product_name, MessageBoxButtons.YesNo, _
                   MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
        'user wants to have another go at adding the key
        RegStartupAddInner()
      End If
    End If

    ' Cleared after the prompt as well, so a retry made from the prompt is not checked again, but
    ' the next RegStartupAdd call writes and checks afresh.
    RegAddCheckPending = False

  End Sub

  Friend Sub RegStartupAddInner()

    Dim reg_key As Microsoft.Win32.RegistryKey = Nothing
    Dim subkey_reg As Microsoft.Win32.RegistryKey = Nothing

    Try
      reg_key = Microsoft.Win32.Registry.LocalMachine
      ' Opened writable, which needs rights under HKEY_LOCAL_MACHINE; any failure here or in
      ' SetValue ends in the error message below.
      subkey_reg = reg_key.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
      subkey_reg.SetValue(RegistrationGlobals.Product_tag, ControlChars.Quote & Application.StartupPath & "\ZenneNex.exe" _
                           & ControlChars.Quote & " /Q /START")

    Catch ex As Exception
      MessageBox.Show("Error enabling Enhanced Windows Backup to launch at startup", _
                      RegistrationGlobals.Product_name, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      If Not subkey_reg Is Nothing Then subkey_reg.Close()
      If Not reg_key Is Nothing Then reg_key.Close()
    End Try

  End Sub

  Friend Sub RegStartupRemove()

    Dim reg_key As Microsoft.Win32.RegistryKey = Nothing
    Dim subkey_reg As Microsoft.Win32.RegistryKey = Nothing

    Try
      reg_key = Microsoft.Win32.Registry.LocalMachine
      subkey_reg = reg_key.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
      ' Any failure, such as the value being absent, is ignored by returning; Finally still closes
      ' both keys.
      subkey_reg.DeleteValue(RegistrationGlobals.Product_tag)

    Catch ex As Exception
      Return
    Finally
      If Not subkey_reg Is Nothing Then subkey_reg.Close()
      If Not reg_key Is Nothing Then reg_key.Close()
    End Try

  End Sub

  Friend Function RegStartupRead() As Boolean

    Dim reg_key As Microsoft.Win32.RegistryKey = Nothing
    Dim subkey_reg As Microsoft.Win32.RegistryKey = Nothing
    Dim target_file As String
    Dim trim_chars() As Char = {ControlChars.Quote, " "c}
    Dim file_info As System.IO.FileInfo

    Dim result As Boolean = False
    Try
      reg_key = Microsoft.Win32.Registry.LocalMachine
      subkey_reg = reg_key.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)

      ' If the value is missing, GetValue gives Nothing and TrimStart throws, so the empty Catch
      ' leaves result False.
      target_file = CStr(subkey_reg.GetValue("ZENNENEX"))
      target_file = target_file.TrimStart(trim_chars)
      ' Example: `"C:\App\ZenneNex.exe" /Q /START` loses its leading quote, is cut before the
      ' first " /", then loses its trailing space and quote, leaving `C:\App\ZenneNex.exe`.
      target_file = CommonToAll.SafeSubstring(target_file, 0, target_file.IndexOf(" /"))
      target_file = target_file.TrimEnd(trim_chars)
      file_info = New System.IO.FileInfo(target_file)
      ' True only when the parsed path names an existing file.
      result = file_info.Exists

    Catch ex As Exception
    Finally
      If Not subkey_reg Is Nothing Then subkey_reg.Close()
      If Not reg_key Is Nothing Then reg_key.Close()
    End Try

    Return result

  End Function

#End Region

End Module
