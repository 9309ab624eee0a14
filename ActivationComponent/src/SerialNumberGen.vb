Imports System.IO, System.Runtime.InteropServices
Imports Scripting
Friend Module SerialNumberGen

    ' Generates SystemSerialNumber, the system serial number
    ' which encompasses all of the system but not the product at all
    ' and SerialNumDerivationString the raw system ID in text form
    ' Called at start-up to get an update of the serial number. Will generate a 'new' system
    ' serial number if data has changed - network cards, drivers, hardware changes &c.
    Friend Sub GenSystemSerialNumber(ByRef _SystemSerialNumberB() As Byte, ByRef _SystemSerialNumber As Long, ByRef _SerialNumDerivationString As String)
        Dim bitsequence() As Integer, ch As Char

        ' For example, "C:\Windows\system32" gives 'C'.
        ch = CChar(SafeSubstring(System.Environment.SystemDirectory, 0, 1))

        ' We use a hard disk serial number to give a disk-based derivation of the system serial number.
        ' We find the current drive letter of the system drive by looking at the system directory, extracting the
        ' drive letter, using FSO to find the drive &c. The system drive serial number is four bytes long.
        Dim fs As New FileSystemObjectClass()
        Dim hdsern As Long
        Dim hdsern_bytes(7) As Byte
        Dim hdsern_string As String
        ' If no ready drive matches, the disk bytes stay zero.
        For Each dd As Drive In fs.Drives
            If dd.DriveLetter = ch AndAlso dd.IsReady Then
                hdsern = dd.SerialNumber
                ' Writes the 32-bit volume serial in machine byte order to bytes 0-3. Bytes 4-7
                ' stay zero.
                BitConverter.GetBytes(CInt(hdsern)).CopyTo(hdsern_bytes, 0)
                hdsern_string = Format(hdsern, "X8")
                Exit For
            End If
        Next

        ' Bytes 4-15 of the derivation are later overwritten by the MAC or account parts.
        hdsern_bytes.CopyTo(SerialNumDerivation, 0)
        ' The fixed seed 8920 makes the disk shuffle the same for every product.
        GenBitSequence(32, 8920, bitsequence)
        BitShuffle(hdsern_bytes, _SystemSerialNumberB, 32, True, bitsequence)

        Select Case ProductSerialNumberMethod

            Case 0, 1 ' Legacy values  - they are not the same but have the same effect
                ' Under PSNM 0 and 1 we use a system MAC address to make the system serial numbers different from system to system
                Dim objwmi As Object = GetObject("winmgmts:\\.\root\cimv2")
                Dim obj As Object
                Dim mac As String
                obj = objwmi.ExecQuery("Select * from Win32_NetworkAdapter")


                For Each objitem As Object In obj
                    If Not IsDBNull(objitem.AdapterType) Then
                        ' The search starts at index 1, so "Ethernet" matches. Only the first
                        ' matching adapter is used.
                        If objitem.AdapterType.IndexOf("thernet", 1) >= 0 Then
                            mac = CStr(objitem.MACAddress)
                            Exit For
                        End If
                    End If
                Next

                ' With no Ethernet adapter found, the serial is derived from the disk alone.
                If Len(mac) > 0 Then
                    Dim MACB() As Byte = MACtoByteArray(mac)
                    For i As Integer = 0 To MACB.Length - 1
                        ' Stored least significant octet first in derivation bytes 4-9.
                        SerialNumDerivation(i + 4) = MACB(MACB.Length - 1 - i)
                    Next
                    For i As Integer = 0 To 3
                        ' XORs in the four most significant MAC octets.
                        _SystemSerialNumberB(i) = CType(_SystemSerialNumberB(i) Xor MACB(i), Byte)
                    Next
                End If
                ' Both legacy values leave the method at 1.
                ProductSerialNumberMethod = 1

            Case 2
                Dim buf(7) As Byte
                Dim x As Long
                Dim users As Microsoft.Win32.RegistryKey
                Try
                    users = Microsoft.Win32.Registry.Users
                    Dim sn() As String = users.GetSubKeyNames
                    For Each i As String In sn
                        ' Uses the first account SID under HKEY_USERS with this prefix. Its next
                        ' three numbers are each stored and XORed together. For example,
                        ' "S-1-5-21-111-222-333-1001" gives 111 Xor 222 Xor 333 = 508.
                        If i.StartsWith("S-1-5-21-") Then
                            Dim j As String = SafeSubstring(i, 9)
                            Dim k As Integer
                            Dim m As Long
                            For index As Integer = 0 To 2
                                k = j.IndexOf("-")
                                ' With no further dash, k is -1 and SafeSubstring returns the rest
                                ' of the string.
                                m = CLng(SafeSubstring(j, 0, k))

                                BitConverter.GetBytes(m).CopyTo(buf, 0)
                                ' The low four bytes of each number go to derivation bytes 4-7,
                                ' 8-11 and 12-15.
                                Array.Copy(buf, 0, SerialNumDerivation, (index * 4) + 4, 4)

                                x = x Xor m
                                j = SafeSubstring(j, k + 1)
                            Next
                            BitConverter.GetBytes(x).CopyTo(buf, 0)
                            For index As Integer = 0 To 3
                                _SystemSerialNumberB(index) = CType(_SystemSerialNumberB(index) Xor buf(index), Byte)
                            Next
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    ' After a failure nothing is XORed in, so the serial depends on the disk only
                    ' while the method stays 2.
                    Logging.Logging.AddStatusMessage("Warning: couldn't generate part 2 under PSNM 2", False)
                Finally
                    users.Close()
                End Try
        End Select

        _SystemSerialNumber = ByteArrayToLong(_SystemSerialNumberB, 0, 4)
        Dim toencrypt() As Byte
        Encrypt(SerialNumDerivation, toencrypt, 16)
        _SerialNumDerivationString = Convert.ToBase64String(toencrypt)
    End Sub

    ' Generate the product serial number from the system serial number and the product id
    Friend Sub GenProdSerialNumber(ByVal _product_id As Integer, ByRef _SystemSerialNumberB() As Byte, ByRef _ProdSerialNumber As Long, ByRef _ProdSerialNumberB() As Byte)
        ' Add a CRC of the system serial number, then shuffle it over a product-specific shuffle sequence just to make it look a little different
        Dim bitsequence() As Integer
        Dim us(3) As Byte
        Dim CRC As Short
        ' The six bytes are four serial bytes followed by a CRC-16 (starting from 0), low byte
        ' first.
        _SystemSerialNumberB.CopyTo(us, 0)
        ReDim Preserve us(5)
        For i As Byte = 0 To 3
            ' Crc the first four bytes of the systemserialnumber
            CRC = Crc16(us(i), CRC)
        Next
        ' Store and place the CRC value 
        us(4) = CByte(CRC And 255)
        us(5) = CByte((CRC >> 8) And 255)
        '----------------------------------------------------
        ' Shuffle the original array to get a product serial number
        GenBitSequence(48, _product_id, bitsequence)
        ReDim _ProdSerialNumberB(7)
        BitShuffle(us, _ProdSerialNumberB, 48, True, bitsequence)
        ' ToInt64 needs all eight bytes. Bytes 6-7 are zeroed by the ReDim and cut off
        ' afterwards.
        _ProdSerialNumber = BitConverter.ToInt64(_ProdSerialNumberB, 0)
        ReDim Preserve _ProdSerialNumberB(5)
    End Sub

    ''' <summary>
    ''' 1-based positions of the twelve hex digits in "aa-bb-cc-dd-ee-ff". Any one-character
    ''' separator is skipped.
    ''' </summary>
    Private MACnibbles() As Integer = {1, 2, 4, 5, 7, 8, 10, 11, 13, 14, 16, 17}

    Private Function Nibble(ByVal s As String) As Byte
        ' Convert a hex string (of only one byte length) into a number between 0 and 15
        If s Is Nothing OrElse s.Length = 0 Then Return 0
        ' '0'-'9' give 0-9 and 'A'-'F' give 10-15.
        Nibble = CByte(Asc(s) - 48)
        If Nibble > 9 Then Nibble -= 7
    End Function

    Private Function MACtoLong(ByVal s As String) As Long
        ' convert a MAC string in the form "12-34-56-78-90-ab" to a 48 bit number
        Dim n As Integer
        MACtoLong = 0
        For Each n In MACnibbles
            MACtoLong = MACtoLong << 4
            ' For example, "12-34-56-78-90-AB" gives &H1234567890AB. Missing characters count as
            ' 0.
            MACtoLong += Nibble(Mid(s, n, 1))
        Next
    End Function

    Private Function MACstrip(ByVal s As String) As String
        'Concatenate all of the hex numbers in the MAC address (removing dots or dashes) to a form
        'that can be turned into one long number
        Dim n As Integer
        For Each n In MACnibbles
            MACstrip &= Mid(s, n, 1)
        Next
    End Function

    Private Function MACtoByteArray(ByVal s As String) As Byte()
        ' s is in the form aa-bb-cc-dd-ee-ff or AA-BB-CC-DD-EE-FF or aa/bb/cc/dd/ee/ff &c
        '               1234567890123456789
        ' Get the MAC address in the form of a binary byte array, most significant octet first
        Dim i As Integer = 0
        Dim result(5) As Byte
        Do While i < MACnibbles.Length
            ' For example, "12-34-56-78-90-AB" gives {&H12, &H34, &H56, &H78, &H90, &HAB}.
            result(i \ 2) = CByte((Nibble(Mid(s, MACnibbles(i), 1)) << 4) + Nibble(Mid(s, MACnibbles(i + 1), 1)))
            i += 2
        Loop
        Return result
    End Function

End Module
