' Shared helpers: a substring that clamps instead of throwing, a prefix comparison of two byte
' arrays, and a read of the Windows service pack string from the registry.
Option Explicit On 
Imports Logging.Logging
Imports System.Data.SqlClient
Imports Microsoft.Win32.Registry

Module CommonToAll
    Friend DateSeparatorChars() As Char = New Char() {"."c, "/"c, ":"c}


    ''' <summary>
    ''' A null string or a start at or past the end gives an empty string, and a negative or too
    ''' long length takes the rest, so "abcdef" from 4 with length 5 gives "ef".
    ''' </summary>
    Friend Function SafeSubstring(ByRef str As String, ByVal first As Integer, Optional ByVal len As Integer = -1) As String
        If str Is Nothing Then Return ""
        Dim Strlen = str.Length
        If first >= Strlen Then Return ""
        If len < 0 OrElse first + len > Strlen Then len = Strlen - first
        Return str.Substring(first, len)
    End Function

    ''' <summary>
    ''' True when the first Len bytes match; both arrays need at least Len elements.
    ''' </summary>
    Friend Function ByteArrayCompare(ByRef a1 As Byte(), ByRef a2 As Byte(), ByVal Len As Integer)
        Dim i As Integer
        For i = 0 To Len - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    Friend Function ReadRegSPlevel() As String
        Dim retval As String
        Dim RegLMKey As Microsoft.Win32.RegistryKey
        Dim RegKey As Microsoft.Win32.RegistryKey
        Try
            RegLMKey = LocalMachine
            RegKey = RegLMKey.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            ' Any exception, such as a missing key, is swallowed and leaves the result Nothing.
            retval = CType(RegKey.GetValue("CSDVersion"), String)
        Catch
        End Try
        If RegKey IsNot Nothing Then RegKey.Close()
        RegLMKey.Close()
        Return retval
    End Function
End Module
