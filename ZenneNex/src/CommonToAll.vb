''' <summary>
''' Small shared helpers: a bounded substring, a prefix byte comparison and a registry read of the
''' Windows service-pack string.
''' </summary>
Module CommonToAll
    ' This is so that we can tell our custom date format from the usual separators: \, -
    Friend DateSeparatorChars() As Char = New Char() {".", "/", ":"}

    Friend Function SafeSubstring(ByRef str As String, ByVal first As Integer, Optional ByVal len As Integer = -1) As String

        If str Is Nothing Then Return ""

        Dim StrLen As Integer = str.Length
        If first >= StrLen Then Return ""
        ' A negative len means the rest of the string, and an overlong one is clamped, e.g.
        ' "abcdef" from 4 with len 5 gives "ef".
        If len < 0 OrElse first + len > StrLen Then len = StrLen - first
        Return str.Substring(first, len)

    End Function

    ''' <summary>
    ''' Compares only the first Len bytes, so both arrays need at least that many; Len 0 returns
    ''' True.
    ''' </summary>
    Friend Function ByteArrayCompare(ByRef a1() As Byte, ByRef a2() As Byte, ByVal Len As Integer)
        Dim idx As Integer

        For idx = 0 To Len - 1
            If (a1(idx) <> a2(idx)) Then Return False
        Next idx

        Return True
    End Function

    Friend Function ReadRegSPlevel() As String

        Dim RetVal As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regSubKey As Microsoft.Win32.RegistryKey

        Try

            regKey = Microsoft.Win32.Registry.LocalMachine
            regSubKey = regKey.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            RetVal = CType(regSubKey.GetValue("CSDVersion"), String)


        Catch ex As Exception
        End Try

        ' Runs after the Try so the subkey is closed even when reading failed; RetVal then stays
        ' Nothing.
        If regSubKey IsNot Nothing Then regSubKey.Close()
        regKey.Close()

        Return RetVal
    End Function

End Module
