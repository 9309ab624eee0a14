Friend Module CommonToAll

    Friend DateSeparatorChars() As Char = New Char() {"."c, "/"c, ":"c}

    ''' <summary>
    ''' Clamps instead of throwing: a null string or a start past the end gives "", and a negative
    ''' or overlong length takes the rest; SafeSubstring("abcdef", 4, 5) gives "ef".
    ''' </summary>
    Friend Function SafeSubstring(ByRef str As String, ByVal first As Integer, Optional ByVal len As Integer = -1) As String
        If str Is Nothing Then Return ""
        Dim strlen = str.Length
        If first >= strlen Then Return ""
        If len < 0 OrElse first + len > strlen Then len = strlen - first
        Return str.Substring(first, len)
    End Function
    ''' <summary>
    ''' Compares only the first Len bytes; both arrays must hold at least Len bytes, and Len zero
    ''' gives True.
    ''' </summary>
    Friend Function ByteArrayCompare(ByRef a1() As Byte, ByRef a2() As Byte, ByVal Len As Integer)
        For i As Integer = 0 To Len - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    Friend Function ReadRegSPlevel() As String
        'This function reads the service pack level from the registry.
        Dim key As Microsoft.Win32.RegistryKey
        Dim subKey As Microsoft.Win32.RegistryKey
        Dim spLevel As String
        Try
            key = Microsoft.Win32.Registry.LocalMachine 'start with HKLM
            subKey = key.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion") 'OK, this is the "Service Pack" key path

            spLevel = CStr(subKey.GetValue("CSDVersion")) 'get the value of the "Service Pack" key
        Catch ' if we fail because of permissions or some other reason

        End Try
        If subKey IsNot Nothing Then subKey.Close()
        key.Close()
        Return spLevel
    End Function

End Module
