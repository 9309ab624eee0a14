Imports System.IO
Public Module RegistrationGlobals
    ' Some application wide global variables for registration/activation

    Public LicenseType As Integer ' Various license types - see coding spreadsheet for details
    Public SystemSerialNumber As Long ' System serial number
    Public ProdSerialNumber As Long ' Product serial number
    Public RegistrationState As Byte ' Registration states - open, licensed, beta etc
    Public ActCode As String ' Activation code
    Friend LastVersion As String ' Last registered/activation time version (detect upgrades/new installs)
    ' Almost but not quite unused - when version changes, if OriginalInstallDate is no longer defined it
    ' will be set to the current date. Warning - it should be set by mucking with the registry, not just
    ' by deleting all info &c
    Public OriginalInstallDate As Date
    Friend ExpireDate As Date = Nothing ' Current license expiration date (if expired, set product to unlicensed before exit)
    Friend MaximumVersion As Byte ' Latest versions allowed by validation routines
    Friend SystemSerialNumberB() As Byte = {0, 0, 0, 0} ' Byte array form of system serial number
    Public ProdSerialNumberB() As Byte ' Byte form of product serial number
    Public Product_ID As Integer ' IN Visual Studio, unique product identifier for this application (Project/Properties/Application/Tag)
    Public Product_tag As String ' Unique text Product tag
    Public Product_name As String ' Unique text product name

    Public BetaVersion As Integer ' 0 if a product version, >0 if a beta copy, the beta number

    Public EULA_path As String ' Rest of path to EULA.RTF
    Public AppVersion As String ' Application full test version

    Public VersionMajor As Byte ' Major version number times 16
    Public VersionMinor As Byte ' Minor version number
    Public Channel_Version As String ' Channel version test - the 'M.n' or 'M.nx' part of the full version number
    Public OS_SP_Level As String = "" ' OS level, if relevant
    Public OSedition As String ' Which edition of Windows (Professional, server &c)
    Public OSname As String ' Which version of Windows - 95, Me, NT4, Win2k &c
    Friend eProductSerialNumberMethod As Integer ' Derivation method used for last generated serial number
    Friend ProductSerialNumberMethod As Integer ' New derivation method to use (can only be bigger) 
    Friend eProductSerialNumber As Long ' Last serial number generated for this system (by any version)
    Friend SerialNumDerivation(15) As Byte ' Raw serial number derivation so it can be re-validifyed
    Public SerialNumDerivationString As String  ' Base64 encoded raw serial number derivation - string form for the registry - use to see what another system's PSN derivation was
    Public ActivationServiceUrl As String
    Public OurGuid As String
    Public UpdatesServiceSetting As String
    Public ActivationServiceSetting As String

    Public FirstRunNewVersion As Boolean ' It is a new install or application upgrade
    Public FirstDate As Date = #1/1/2000# ' Pretty unlikely date for anything to have been done before

    Public Const FailReason_Invalid As Integer = 1
    Public Const FailReason_InvalidForProduct As Integer = 2
    Public Const FailReason_Wrong_System As Integer = 3
    Public Const FailReason_Expired As Integer = 4
    Public Const FailReason_Version As Integer = 5

    ''' <summary>
    ''' Bit 15 marks freeware, bit 14 restricted, and the low 14 bits (16383) are non-zero only for
    ''' an expiring license. For example, 32768 gives "Freeware, Perpetual." and 0 gives "Fully
    ''' Licensed, Perpetual.".
    ''' </summary>
    Public Function LicenseDescription() As String
        With New System.Text.StringBuilder
            If (LicenseType And 32768) <> 0 Then
                .Append("Freeware, ")
            End If
            If (LicenseType And 16384) <> 0 Then
                .Append("Restricted, ")
            End If
            If (LicenseType And (16384 Or 32768)) = 0 Then
                .Append("Fully Licensed, ")
            End If
            Select Case LicenseType And (8192 Or 4096 Or 2048 Or 1024 Or 512 Or 256 Or 128 Or 64 Or 32 Or 16 Or 8 Or 4 Or 2 Or 1)
                Case 0
                    .Append("Perpetual.")
                Case Else
                    .Append("Expires " & ExpireDate.ToShortDateString & ".")
            End Select
            LicenseDescription = .ToString
        End With
    End Function

    ''' <summary>
    ''' Reads the serial number and derivation method stored at the last start. A missing key or
    ''' value is swallowed, and a missing value reads as 0, so a first install leaves both at 0.
    ''' </summary>
    Private Sub ReadRegSerialNumberMethodStuff()
        Dim lm, sw, pk As Microsoft.Win32.RegistryKey
        Try
            lm = Microsoft.Win32.Registry.LocalMachine
            sw = lm.OpenSubKey("SOFTWARE\DorvaDex", True)
            pk = sw.OpenSubKey(Product_tag)
            eProductSerialNumber = CLng(pk.GetValue("ProductSerialNumber"))
            eProductSerialNumberMethod = CInt(sw.GetValue("PSNM"))
        Catch
        Finally
            If Not pk Is Nothing Then pk.Close()
            If Not sw Is Nothing Then sw.Close()
            lm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Compares only the first Len bytes, so both arrays must hold at least Len elements. A Len of
    ''' 0 returns True.
    ''' </summary>
    Private Function ByteArrayCompare(ByRef a1() As Byte, ByRef a2() As Byte, ByVal Len As Integer)
        For i As Integer = 0 To Len - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A code must be 17 characters, decode to 8 bytes and decrypt to 7 bytes. After unshuffling,
    ''' bytes 0-3 are the system serial, bytes 4-5 the license type (low byte first) and byte 6 the
    ''' maximum version. Every False return waits one second first; True returns at once.
    ''' </summary>
    Public Function Product_Activated(ByRef FailReason As Byte) As Boolean
        Dim bitsequence() As Integer
        ' Check to see whether the current code is OK for this system
        ' Return 'True' if it is, otherwise return false but set a FailReason
        If ActCode Is Nothing OrElse ActCode.Length <> 17 Then
            FailReason = 1
        Else
            Dim coded() As Byte
            Dim count As Integer = ConvertFromcode22(ActCode, coded)

            If count <> 8 Then
                FailReason = 1
            Else
                Dim decrypted() As Byte
                Try
                    ' A decrypt that throws is reported as reason 2, the same as a wrong decrypted
                    ' length.
                    count = Decrypt(coded, decrypted, count)
                Catch
                    FailReason = 2
                    Threading.Thread.Sleep(1000)
                    Return False
                End Try
                If count <> 7 Then
                    FailReason = 2
                Else
                    ' The unshuffle sequence is generated from Product_ID, so the same code
                    ' unshuffles differently for another product.
                    GenBitSequence(count * 8, Product_ID, bitsequence)
                    Dim shuffled(count - 1) As Byte
                    BitShuffle(decrypted, shuffled, count * 8, False, bitsequence)

                    ' The first four bytes must match the disk/network-derived system serial, or
                    ' the code belongs to another system.
                    If Not ByteArrayCompare(SystemSerialNumberB, shuffled, 4) Then
                        FailReason = 3
                    Else
                        MaximumVersion = shuffled(6)
                        LicenseType = shuffled(5)
                        LicenseType = LicenseType << 8
                        ' For example, byte 5 = &H12 and byte 4 = &H34 give LicenseType &H1234.
                        LicenseType = LicenseType + shuffled(4)
                        LicenseType = LicenseType And &HFFFF
                        ' Zero in the low 14 bits means perpetual. The expiry check is then
                        ' skipped and ExpireDate keeps its earlier value.
                        If (LicenseType And 16383) <> 0 Then
                            ' Bits 0-4 are years after 2005, bits 5-8 the month and bits 9-13 the
                            ' day. For example, 10 + 6*32 + 15*512 = 7882 gives 15 June 2015. A
                            ' month or day of 0 makes the Date constructor throw, and nothing here
                            ' catches it.
                            Dim jjj As New Date(CInt(LicenseType And 31) + 2005, CInt(LicenseType And (480)) >> 5, (LicenseType And (15872)) >> 9)
                            ExpireDate = jjj
                            ' ExpireDate is midnight at the start of that day, so the code already
                            ' counts as expired during the expiry date itself.
                            If ExpireDate < Now Then
                                FailReason = 4
                                Threading.Thread.Sleep(1000)
                                Return False
                            End If
                        End If

                        ' The high nibble of MaximumVersion is compared directly with VersionMajor
                        ' and the low nibble with VersionMinor. For example, &H35 allows 3.5 and
                        ' lower, while 3.6 or 4.0 fails with reason 5.
                        If ((((MaximumVersion >> 4) And 15) < VersionMajor) Or ((((MaximumVersion >> 4) And 15) = VersionMajor) And ((MaximumVersion And 15) < VersionMinor))) Then
                            FailReason = 5
                        Else
                            ' Yes, we are activated
                            Return True
                        End If

                    End If
                End If
            End If
        End If
        Threading.Thread.Sleep(1000)
        Return False
    End Function

    ''' <summary>
    ''' The global is set before the write, so it changes even if the registry write throws. Needs
    ''' write access to HKLM.
    ''' </summary>
    Public Sub WriteRegistryRegistrationState(ByVal r As Byte)
        RegistrationState = r
        With Microsoft.Win32.Registry.LocalMachine
            With .OpenSubKey("SOFTWARE", True)
                With .CreateSubKey("DorvaDex")
                    With .CreateSubKey(Product_tag)
                        .SetValue("RegistrationState", r)
                        .Close()
                    End With
                    .Close()
                End With
                .Close()
            End With
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Each value is written and logged only when it differs from what
    ''' ReadRegSerialNumberMethodStuff read at startup. Any registry failure is swallowed.
    ''' </summary>
    Friend Sub WriteRegistrySerialNumStuff()
        ' Writes product serial number, in both integer and byte array form, at
        ' the current derivation level - to enforce upgrades should it decrease
        Dim lm, software, sw As Microsoft.Win32.RegistryKey
        Try
            lm = Microsoft.Win32.Registry.LocalMachine
            software = lm.OpenSubKey("SOFTWARE", True)
            sw = software.CreateSubKey("DorvaDex")
            If ProductSerialNumberMethod <> eProductSerialNumberMethod Then
                Logging.Logging.AddStatusMessage("Updated PSNM to " & ProductSerialNumberMethod, True)
                sw.SetValue("PSNM", ProductSerialNumberMethod)
            End If
            If ProdSerialNumber <> eProductSerialNumber Then
                Logging.Logging.AddStatusMessage("Product serial number " & ProdSerialNumber & "  from " & SerialNumDerivationString, True)
                With sw.CreateSubKey(Product_tag)
                    .SetValue("ProductSerialNumber", ProdSerialNumber)
                    .Close()
                End With
            End If
        Catch
        Finally
            If Not sw Is Nothing Then sw.Close()
            If Not software Is Nothing Then software.Close()
            lm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The global is set before the write, so it changes even if the registry write throws.
    ''' </summary>
    Public Sub WriteRegistryActivationCode(ByRef Code As String)
        ActCode = Code
        With Microsoft.Win32.Registry.LocalMachine
            With .OpenSubKey("SOFTWARE", True)
                With .CreateSubKey("DorvaDex")
                    With .CreateSubKey(Product_tag)
                        .SetValue("ActivationCode", Code)
                        .Close()
                    End With
                    .Close()
                End With
                .Close()
            End With
            .Close()
        End With
    End Sub

    Private Sub ReadRegSPlevel()
        ' Read the registry for the current OS Service Pack level (if known)
        ' The key is from MSDN so should be generally true of WinNT4 and up
        Dim lm, cv As Microsoft.Win32.RegistryKey
        Try
            lm = Microsoft.Win32.Registry.LocalMachine
            cv = lm.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            OS_SP_Level = CStr(cv.GetValue("CSDVersion"))
        Catch
        Finally
            If cv IsNot Nothing Then cv.Close()
            lm.Close()
        End Try
    End Sub

    ' Retrieve a GUID - used to determine if this software is a new instance of the product,
    ' or an upgrade to an existing installation of the product. GUID is specific to product.

    Public Sub ActivationInit()
        Dim lm, software, parent, k, guidKey As Microsoft.Win32.RegistryKey
        Try
            lm = Microsoft.Win32.Registry.LocalMachine
            software = lm.OpenSubKey("SOFTWARE")
            parent = software.OpenSubKey("Classes")
            k = parent.OpenSubKey("CLSID")
            ' A missing GUID key means a first install. CLSID is reopened writable to create it,
            ' and the install date is saved as ticks.
            guidKey = k.OpenSubKey(OurGuid)
            If guidKey Is Nothing Then
                k.Close()
                k = parent.OpenSubKey("CLSID", True)
                guidKey = k.CreateSubKey(OurGuid)
                OriginalInstallDate = Now()
                guidKey.SetValue("Keys", OriginalInstallDate.Ticks)
            Else
                ' Val gives 0 for a missing or non-numeric value, which makes the install date 1
                ' January 0001.
                OriginalInstallDate = New Date(CLng(Val(guidKey.GetValue("Keys"))))
            End If
            guidKey.Close()
            k.Close()
            parent.Close()
        Catch
            ' Any failure in the GUID block surfaces only as this generic exception.
            Throw New Exception("Error in GUID registry key")
        End Try

        k = Nothing
        Try
            ' software is still open from the block above. A missing vendor or product key leaves
            ' k as Nothing.
            parent = software.OpenSubKey("DorvaDex")
            k = parent.OpenSubKey(Product_tag, True)
        Catch
        End Try

        If k Is Nothing Then
            FirstRunNewVersion = True
        Else
            Try
                ' A missing value converts to 0. Only a failed conversion falls back to Open.
                RegistrationState = CByte(k.GetValue("RegistrationState"))
            Catch
                RegistrationState = RegistryState.Open
            End Try

            Try
                ActCode = CStr(k.GetValue("ActivationCode"))
            Catch
                ActCode = ""
            End Try

            Try
                LastVersion = CStr(k.GetValue("LastVersion"))
            Catch
                LastVersion = ""
            End Try
            ' A missing LastVersion also counts as a version change.
            If LastVersion <> AppVersion Then
                k.SetValue("LastVersion", AppVersion)
                FirstRunNewVersion = True
            End If
            k.Close()
            parent.Close()
            software.Close()
            lm.Close()
        End If

        ReadRegSerialNumberMethodStuff()

        ' With no earlier serial, the newest method 2 is used. Otherwise the stored method is kept
        ' so the serial reproduces.
        If eProductSerialNumber = 0 Then
            ProductSerialNumberMethod = 2
        Else
            ProductSerialNumberMethod = eProductSerialNumberMethod
        End If
        ' Runs at most two passes, and the user is warned at most once. On a changed serial,
        ' method 2 stops at once. An older method is raised to 2 and the serial is regenerated,
        ' and the second pass always exits.
        Dim [try] As Integer = 0
        Do
            GenSystemSerialNumber(SystemSerialNumberB, SystemSerialNumber, SerialNumDerivationString)
            GenProdSerialNumber(Product_ID, SystemSerialNumberB, ProdSerialNumber, ProdSerialNumberB)

            If [try] = 0 And ProdSerialNumber <> eProductSerialNumber And eProductSerialNumber <> 0 Then
                [try] = 1
                RegistrationState = RegistryState.Open
                Logging.Logging.AddStatusMessage("Warning: Serial Number has changed.", True)
                Dim box As New OurMessageBox.PlainMsgBox("Warning", "The serial number of your system seems to have changed. This has been caused by a change to your network, disk or registry. You need to re-register and re-activate your copy of Enhanced Windows Backup.", "Ok")
                box.ShowDialog()

                If ProductSerialNumberMethod >= 2 Then
                    Exit Do
                Else
                    ProductSerialNumberMethod = 2
                End If
            Else
                Exit Do
            End If
        Loop
        ' Storing the new serial and method means the next start compares against them and does
        ' not warn again.
        WriteRegistrySerialNumStuff()

        ReadRegSPlevel()
    End Sub

End Module

''' <summary>
''' Values of RegistrationState. Open is the not-registered state; the wizard stores 2 to 4 as the
''' user moves through its steps.
''' </summary>
Public Enum RegistryState As Byte
    Open = 1
End Enum

''' <summary>
''' Flag bits of LicenseType, as LicenseDescription reads them.
''' </summary>
Public Enum LicenseTypes As Integer
    Trial = &H8000
End Enum
