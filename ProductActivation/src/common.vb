''' <summary>
''' Takes a substring that clips instead of throwing when the start or length runs past the end of
''' the string.
''' </summary>
Public Module common
        Public Function SafeSubstring(ByRef str As String, ByVal first As Integer, Optional ByVal len As Integer = -1) As String
            Dim strlen As Object
            strlen = str.Length

            If first >= strlen Then
                Return ""
            End If
            ' A negative len means "to the end". For example, with "abcdef", first 4 and len 5,
            ' the sum 9 exceeds 6, so len becomes 2 and "ef" is returned.
            If (len < 0) OrElse (first + len > strlen) Then
                len = CInt(strlen - first)
            End If
            Return str.Substring(first, len)
        End Function

End Module
