Friend Module CommonToAll
    Friend DateSeparatorChars() As Char = {CChar("."), CChar("/"), CChar(":")}

    ' Quick, handy, safe substring routine - if you just want the end of the string,
    ' specify -1. If the string is empty or the start position is past the end of the
    ' string, it returns an empty string.

    Friend Function SafeSubstring(ByRef str As String, ByVal first As Integer, Optional ByVal len As Integer = -1) As String
        If str Is Nothing Then Return ""
        Dim l As Object = str.Length
        If first >= l Then Return ""
        If len < 0 OrElse first + len > l Then
            len = CInt(l - first)
        End If
        Return str.Substring(first, len)
    End Function

    ' Returns True if the two byte arrays have the same contents (in the length), else returns False
    Friend Function ByteArrayCompare(ByRef a1() As Byte, ByRef a2() As Byte, ByVal Len As Integer)
        For i As Integer = 0 To Len - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    Friend Function ReadRegSPlevel() As String
        ' Read the registry for the current OS Service Pack level (if known)
        ' The key is from MSDN so should be generally true of WinNT4 and up
        Dim lm, cv As Microsoft.Win32.RegistryKey
        Try
            lm = Microsoft.Win32.Registry.LocalMachine
            cv = lm.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            ReadRegSPlevel = CStr(cv.GetValue("CSDVersion"))
        Catch
        End Try
        If cv IsNot Nothing Then cv.Close()
        lm.Close()
    End Function

End Module
