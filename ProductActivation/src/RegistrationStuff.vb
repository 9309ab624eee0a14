Imports System.Runtime.InteropServices

Public Module RegistrationStuff

#Const No_Trial = False

    ' Registration state of the application, determined by information stored in registry
    '     when application invoked, then updated by the registration wizard if activation
    '     is attempted, and set to FullyRegistered if successful
    ' Regardless of these settings, the activation codes are assumed to be matched at all
    '     times to the software product, version, and system.

    ' 1  NotRegistered       - No Activation code supplied
    ' 2  Restricted          - Only features visible, except file open dialogs not possible
    ' 4  ExpirationDate   - License Period Expired

    ' Registration state, read from the registry at startup
    Friend RegistrationState As System.Byte

    ' permanent storage of activation code
    Friend ActCode As String
    '   storage of application's previous version
    Friend LastVersion As String
    ' flag for upgrade of version
    Public FirstRunNewVersion As Boolean

    ' holds original launch time from registry keys
    Public OriginalInstallDate As DateTime

    'date to determine whether to check for updates
    Friend UpdatesChecked As DateTime

    ' decrypted activation code info
    Friend ExpireDate As DateTime = Nothing
    Friend LicenseType As Integer
    Friend MaximumVersion As Byte

    ' encrypted serial numbers
    Friend SystemSerialNumberB() As Byte = {0, 0, 0, 0}
    ' decrypted product serial number
    Friend ProdSerialNumberB() As Byte
    Public ProdSerialNumber As Long

    '
    ' Call in Sub Startup or Form1_Load
    ' FailReason:
    '  FailReason_Invalid=1              ' malformed key
    '  FailReason_InvalidForProduct=2  ' invalid for product
    '  FailReason_Wrong_System=3       ' set of the WRONG system. Please try again
    '  FailReason_Expired=4               ' Expired
    '  FailReason_Version=5            ' version limit exceeded
    '
    ' Manages Main Registration Scheme
    ' Is called once from Main(), and maintains GUI state after registration state
    ' established.
    '###################################################################################

    ' Manner of registration (registry, trial period, activation code, ...)
    '   is stored in RegistrationState variable. Main() calls this
    '   function each time the program executes to establish RegistrationState;
    '   subsequently, we SECONDARILY MAINTAIN RegistrationState by testing RegistrationState
    '   at the end of each activity, menu selection, or potentially-restricted
    '   function. e.g., menu functions which start activities or which should
    '   be disabled until (or unless) RegistrationState is reached
    ' If RegistrationState leaves RegistrationState, reset by calling this fn again
    ' e.g., when trial period expires
    '   (N.B., potentially subtle issue regarding versions that
    '   haven't been issued, requiring an upgrade... ?)

    Private MACnibbles() As Integer = {1, 2, 4, 5, 7, 8, 10, 11, 13, 14, 16, 17}

    Private Function Nibble(ByVal s As String) As Byte
        ' '0'-'9' give 0-9. 'A' is 17 after subtracting '0', and the extra -7 maps 'A'-'F' onto
        ' 10-15.
        Dim valu As Byte = Asc(s) - Asc("0"c)
        If valu > 9 Then valu = valu - 7
        Nibble = valu
    End Function

    Private Function MACtoLong(ByVal s As String) As Long
        Dim valu As Long = 0
        Dim i As Integer
        For Each i In MACnibbles
            ' 12 nibbles make 48 bits, which fit in a Long.
            valu = valu << 4
            valu += Nibble(Mid$(s, i, 1))
        Next
        MACtoLong = valu
    End Function

    Private Function MACstrip(ByVal s As String) As String
        Dim t As String
        Dim i As Integer
        For Each i In MACnibbles
            t &= Mid$(s, i, 1)
        Next
        MACstrip = t
    End Function


    Private Function MACtoByteArray(ByVal s As String) As Byte()
        Dim i As Integer = 0
        Dim t(5) As Byte
        While i < MACnibbles.Length
            ' Each pair of hex digits becomes one byte, high nibble first, so the 12 positions
            ' give 6 bytes.
            t(i \ 2) = (Nibble(Mid$(s, MACnibbles(i), 1)) << 4) + Nibble(Mid$(s, MACnibbles(i + 1), 1))
            i += 2
        End While
        Return t
    End Function

    Public Sub Nag_Screen()

        ' Bit 15 (&H8000) marks a freeware licence, which shows this notice at every start.
        If LicenseType And &H8000 Then

            Dim form As OurMessageBox.PlainMsgBox 'object demanded with display as modal
            Dim msgtext As Object = "Thank you for using DorvaDex Enhanced Windows Backup." & vbCrLf & vbCrLf & "This software may be used free of charge permanently" & vbCrLf & vbCrLf & "If you like the software then we encourage you to contribute to the development of future great software by DorvaDex, by purchasing a license for a small fee at" & vbCrLf & vbCrLf & "http://www.dorvadex.example/buy.htm " & vbCrLf & vbCrLf & "Once licensed, you will not receive this message at startup"
            form = New OurMessageBox.PlainMsgBox("", msgtext, "Ok")
            form.ShowDialog()

        End If

    End Sub

    Private Sub GenSystemSerialNumber()
        ' Manufacture Device ID using MAC and harddisk serial number
        Dim MACnow As String
        Dim MACnowB() As Byte
        Dim MACdevID As Long
        Dim DriveDevID As Long
        Dim DriveDevIDB(7) As Byte
        Dim DriveSerial As String
        Dim i As Integer

        Dim SysRoot As Char = SafeSubstring(System.Environment.SystemDirectory, 0, 1)

        ' Obtain raw HardDisk Serial Number
        Dim fs As New Scripting.FileSystemObject
        For Each drv As Scripting.Drive In fs.Drives
            ' Only the ready drive whose letter matches the system directory's drive is read.
            If (drv.IsReady And drv.DriveLetter = SysRoot) Then
                DriveDevID = drv.SerialNumber
                ' The 32-bit volume serial goes into bytes 0-3 in native byte order. Bytes 4-7
                ' stay zero.
                BitConverter.GetBytes(CInt(DriveDevID)).CopyTo(DriveDevIDB, 0)
                DriveSerial = Format(DriveDevID, "X8")
                Exit For
            End If
        Next

        ' Create enough HDD bits to XOR with raw MAC bytes
        GenBitSequence(32, 8920)
        BitShuffle(DriveDevIDB, SystemSerialNumberB, 32, True)

        'Obtain raw MAC Serial Number
        Dim mObject As Object, mobjNetAdapter As Object
        mObject = GetObject("winmgmts:\\.\root\cimv2")
        mobjNetAdapter = mObject.ExecQuery("Select * from Win32_NetworkAdapter")
        MACdevID = 0
        i = 0
        For Each objitem As Object In mobjNetAdapter
            i += 1
            If Not IsDBNull(objitem.AdapterType) Then
                ' The search starts at index 1, so "Ethernet" matches whatever the case of its
                ' first letter. The first matching adapter is used.
                If objitem.AdapterType.IndexOf("thernet", 1) >= 0 Then
                    MACnow = objitem.MACAddress
                    MACdevID = MACtoLong(objitem.MACAddress)

                    Exit For
                End If
            End If
        Next

        ' XOR MAC bytes with HDD bytes
        MACnowB = MACtoByteArray(MACnow)
        ' Only the first 4 MAC bytes are mixed in, to match the 4-byte machine number.
        For i = 0 To 3
            SystemSerialNumberB(i) = SystemSerialNumberB(i) Xor MACnowB(i)
        Next
    End Sub

    Public Function LicenseDescription() As String

        ' characterize license string
        If LicenseType And &H8000 Then
            LicenseDescription &= "Freeware, "
        End If
        If LicenseType And &H4000 Then
            LicenseDescription &= "Restricted, "
        End If
        ' With neither flag bit set the licence counts as full.
        If (LicenseType And &HC000) = 0 Then
            LicenseDescription &= "Fully Licensed, "
        End If
        ' The low 14 bits are zero only for a perpetual licence.
        Select Case LicenseType And &H3FFF
            Case 0
                LicenseDescription &= "Perpetual."
            Case Else
                LicenseDescription &= "Expires " & ExpireDate.ToShortDateString & "."
        End Select
    End Function

    ''' <summary>
    ''' Only the first Len bytes are compared, so both arrays need at least Len elements.
    ''' </summary>
    Private Function ByteArrayCompare(ByRef a1() As Byte, ByRef a2() As Byte, ByVal Len As Integer)
        For i As Integer = 0 To Len - 1
            If a1(i) <> a2(i) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function Product_Activated(ByRef FailReason As Byte) As Boolean
        Dim ActCodeL As Integer
        Dim ActCodeB() As Byte
        Dim ActStringB() As Byte
        Dim ActStringL As Integer

        ' A valid code is 17 characters long. It decodes to 8 bytes, which decrypt to 7 bytes (4
        ' machine, 2 licence, 1 version).
        If ActCode Is Nothing OrElse ActCode.Length <> 17 Then
            FailReason = 1
        Else
            ' Parse string into bytes
            ActCodeL = ConvertFromcode22(ActCode, ActCodeB)
            If ActCodeL <> 8 Then
                FailReason = 1
            Else
                ' Decrypt bytes
                Try
                    ActStringL = Decrypt(ActCodeB, ActStringB, ActCodeL)
                Catch
                    FailReason = 2
                    ' This failure also pauses one second before returning.
                    Threading.Thread.Sleep(1000)
                    Return False
                End Try
                If ActStringL <> 7 Then
                    FailReason = 2
                Else
                    ' generate a license with some product-specific bits stored
                    GenBitSequence(ActStringL * 8, Product_ID)

                    Dim tempB(ActStringL - 1) As Byte
                    BitShuffle(ActStringB, tempB, ActStringL * 8, False)
                    ' The first 4 decoded bytes must equal this machine's number, so a code only
                    ' activates the machine it was issued for.
                    If Not ByteArrayCompare(SystemSerialNumberB, tempB, 4) Then
                        FailReason = 3
                    Else
                        ' Byte 6 is the version limit, and bytes 4 and 5 form the licence word,
                        ' low byte first.
                        MaximumVersion = tempB(6)
                        LicenseType = tempB(5)
                        LicenseType <<= 8
                        LicenseType += tempB(4)
                        LicenseType = LicenseType And &HFFFF
                        ' If all 14 date bits are zero the licence is perpetual and has no expiry
                        ' check. LicenseDescription uses the same rule.
                        If LicenseType And &H3FFF Then
                            ' Bits 0-4 hold the year offset from 2005, bits 5-8 the month and bits
                            ' 9-13 the day. For example, 5 + (4 << 5) + (21 << 9) = 10885 (&H2A85)
                            ' gives 21 April 2010. Bits 14 and 15 are the restricted and freeware
                            ' flags, so they never affect the date.
                            Dim ExpireDateDT As New DateTime(2005 + (LicenseType And &H1F), (LicenseType And &H1E0) >> 5, (LicenseType And &H3E00) >> 9)
                            ExpireDate = ExpireDateDT
                            If ExpireDate < Now Then
                                FailReason = 4
                                Threading.Thread.Sleep(1000)
                                Return False
                            End If
                        End If
                        ' The high nibble is the highest allowed major version and the low nibble
                        ' the highest minor. And binds tighter than Or, so this reads "major
                        ' lower, or major equal and minor lower". For example, &H23 permits up to
                        ' 2.3 and rejects 2.4 and 3.0.
                        If (MaximumVersion >> 4 And &HF) < VersionMajor _
                            Or (MaximumVersion >> 4 And &HF) = VersionMajor _
                            And (MaximumVersion And &HF) < VersionMinor _
                            Then
                            FailReason = 5
                        Else
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        ' Every failure path returns after a one-second pause, and only success returns at once.
        Threading.Thread.Sleep(1000)
        Return False

    End Function

    '********************************************************************************
    '
    ' Persistent Storage of activation info (keys and expiration dates) via reqistry
    '
    ' Write activation code obtained via manual activation
    ' Reads the key upon execution and every time a new activation code is provided.
    ' Product_Name is set in the relevant product's Startup module
    Friend Sub WriteRegistryRegistrationState(ByVal r As Byte)
        ' The in-memory state is set before the registry write, so it holds even if the write
        ' throws.
        RegistrationState = r

        'Registry Handles
        Dim rkeyLocalMach As Microsoft.Win32.RegistryKey
        Dim rkeySoftware As Microsoft.Win32.RegistryKey
        Dim rkeyDorvaDex As Microsoft.Win32.RegistryKey
        Dim rkeyProduct As Microsoft.Win32.RegistryKey

        rkeyLocalMach = Microsoft.Win32.Registry.LocalMachine
        ' This needs write access to HKEY_LOCAL_MACHINE. CreateSubKey opens the key if it already
        ' exists.
        rkeySoftware = rkeyLocalMach.OpenSubKey("SOFTWARE", True)
        rkeyDorvaDex = rkeySoftware.CreateSubKey("DorvaDex")
        rkeyProduct = rkeyDorvaDex.CreateSubKey(Product_tag)

        rkeyProduct.SetValue("RegistrationState", r)
        rkeyProduct.Close()
        rkeyDorvaDex.Close()
        rkeySoftware.Close()
        rkeyLocalMach.Close()
    End Sub

    Friend Sub WriteRegistryProdSerialNum(ByVal Num As Long)


        'Registry Handles
        Dim rkeyLocalMach As Microsoft.Win32.RegistryKey
        Dim rkeySoftware As Microsoft.Win32.RegistryKey
        Dim rkeyDorvaDex As Microsoft.Win32.RegistryKey
        Dim rkeyProduct As Microsoft.Win32.RegistryKey

        rkeyLocalMach = Microsoft.Win32.Registry.LocalMachine
        rkeySoftware = rkeyLocalMach.OpenSubKey("SOFTWARE", True)
        rkeyDorvaDex = rkeySoftware.CreateSubKey("DorvaDex")
        rkeyProduct = rkeyDorvaDex.CreateSubKey(Product_tag)

        rkeyProduct.SetValue("ProductSerialNumber", Num)
        rkeyProduct.Close()
        rkeyDorvaDex.Close()
        rkeySoftware.Close()
        rkeyLocalMach.Close()
    End Sub

    Friend OS_SP_Level As String = ""

    Private Sub ReadRegSPlevel()
        ' Windows 2000 registry registration
        ' M$ lies about the OS version
        Dim rkeyLocalMach As Microsoft.Win32.RegistryKey
        Dim rkeyMSWindowsCurr As Microsoft.Win32.RegistryKey

        Try
            rkeyLocalMach = Microsoft.Win32.Registry.LocalMachine
            rkeyMSWindowsCurr = rkeyLocalMach.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")

            ' A missing value gives Nothing, which CStr turns into an empty string.
            OS_SP_Level = CStr(rkeyMSWindowsCurr.GetValue("CSDVersion"))
        Catch ex As Exception
            ' Windows 95(98) safety
        End Try
        If rkeyMSWindowsCurr IsNot Nothing Then rkeyMSWindowsCurr.Close()
        rkeyLocalMach.Close()
    End Sub

    ' Assign GUI to register text intrface, filename, and flag to use a progresss1 bar
    '    during registration (e.g., network access or simultaneous initialization processing)

    Public OSedition As String ' for rseac95.dll
    Public OSname As String    ' for log files and report files

    Public Delegate Sub AddStatusMessage_CBK(ByRef message As String)
    Public Delegate Sub About_CBK()

    Friend AddStatusMessage As AddStatusMessage_CBK
    Friend Product_ID As Integer
    Friend Product_tag As String
    Friend About As About_CBK
    Friend EULA_path As String 'uncompressed, please
    Friend AppVersionString As String  'ProductVersion
    Friend VersionMajor As Byte
    Friend VersionMinor As Byte
    Friend Channel_Version As String

    Public Function RegStart( _
    ByVal Prod_ID As Integer, _
    ByVal Prod_tag As String, _
    ByRef EULApath As String, _
    ByVal CurrentVersion As String, _
    ByVal ChannelVersion As String, _
    ByVal A1 As AddStatusMessage_CBK, _
    ByVal A2 As About_CBK _
    ) As Boolean

        ' callbacks
        AddStatusMessage = A1
        About = A2


        ' Registration Info
        Product_ID = Prod_ID
        Product_tag = Prod_tag
        EULA_path = EULApath

        ' Current software version
        AppVersionString = CurrentVersion
        Dim period As Integer
        period = CurrentVersion.IndexOf(".")
        ' The major version is everything before the first dot, and the minor version is only the
        ' single character after it. "3.12" therefore gives major 3, minor 1. Both must fit in a
        ' Byte.
        VersionMajor = CByte(SafeSubstring(CurrentVersion, 0, period))
        VersionMinor = CByte(SafeSubstring(CurrentVersion, period + 1, 1))
        Channel_Version = ChannelVersion

        GenSystemSerialNumber()


        ' Manufacture Product Serial Number
        Dim tmp() As Byte
        ReDim tmp(3)

        'Obtain Crc-16 CheckSum associated with Disk and MAC-id XOR
        Dim CRC_temp As Short
        Dim i_byte As Byte
        ' The 4 machine bytes are followed by their CRC-16, low byte at index 4 and high byte at
        ' index 5, giving 48 bits to shuffle with the product seed.
        SystemSerialNumberB.CopyTo(tmp, 0)

        ReDim Preserve tmp(5)
        CRC_temp = 0
        For i_byte = 0 To 3
            CRC_temp = Crc16(tmp(i_byte), CRC_temp)
        Next
        tmp(4) = CRC_temp And &HFF
        tmp(5) = (CRC_temp >> 8) And &HFF

        'Combine Product ID and User Serial Number
        GenBitSequence(48, Product_ID)
        ' Eight bytes are allocated so that ToInt64 can read a whole Long.
        ReDim ProdSerialNumberB(7)
        BitShuffle(tmp, ProdSerialNumberB, 48, True)
        ' Bytes 6 and 7 are zero here, so the Long holds just the 48 shuffled bits. The array is
        ' then cut back to 6 bytes.
        ProdSerialNumber = BitConverter.ToInt64(ProdSerialNumberB, 0)
        ReDim Preserve ProdSerialNumberB(5)
        WriteRegistryProdSerialNum(ProdSerialNumber)

        ' Registry Installation State
        ' check if application installed for the first time
        ' on development system, set key to yesterday to disable trial period
        Dim key As Microsoft.Win32.RegistryKey
        'For rental machines
        Dim sysreg As Microsoft.Win32.RegistryKey
        Dim setuphere As Microsoft.Win32.RegistryKey
        Dim swreg As Microsoft.Win32.RegistryKey
        Dim window As Microsoft.Win32.RegistryKey

        Try 'security risk to not end program if original time is false

            sysreg = Microsoft.Win32.Registry.LocalMachine
            swreg = sysreg.OpenSubKey("SOFTWARE")
            setuphere = swreg.OpenSubKey("Classes") ' "HKCR:\"
            window = setuphere.OpenSubKey("CLSID")
            ' The first-run timestamp is kept as ticks in value "Keys" under this CLSID key. It is
            ' written only when the key is absent and read back on every later start.
            key = window.OpenSubKey(OurGUID)

            If key Is Nothing Then
                'no launch date time key for this version. Network?
                window.Close()
                ' Creating the key needs write access to HKEY_LOCAL_MACHINE. Any failure in this
                ' block ends startup with a message and returns False.
                window = setuphere.OpenSubKey("CLSID", True)
                key = window.CreateSubKey(OurGUID)
                OriginalInstallDate = Now
                key.SetValue("Keys", OriginalInstallDate.Ticks) 'write it
            Else
                'key exists, read it
                OriginalInstallDate = New Date(Val(key.GetValue("Keys")))
            End If

            key.Close()
            window.Close()
            setuphere.Close()

        Catch
            MsgBox("Error in registry keys, please contact DorvaDex support, exiting application")
            RegStart = False
            Exit Function
        End Try

        Dim rkeyDorvaDex As Microsoft.Win32.RegistryKey
        Dim rkeyProduct As Microsoft.Win32.RegistryKey


        'Registry not yet begun
        rkeyProduct = Nothing
        Try
            rkeyDorvaDex = swreg.OpenSubKey("DorvaDex")
            rkeyProduct = rkeyDorvaDex.OpenSubKey(Product_tag, True)
        Catch
        End Try

        ' If the product key is absent, ActCode stays unset. The activation check then fails with
        ' reason 1 and the wizard opens.
        If Not rkeyProduct Is Nothing Then
            'Read registry keys
            Try
                RegistrationState = rkeyProduct.GetValue("RegistrationState")
            Catch
                RegistrationState = 1 ' not registered
            End Try

            Try
                ActCode = rkeyProduct.GetValue("ActivationCode")
            Catch
                ActCode = ""
            End Try
            Try
                LastVersion = rkeyProduct.GetValue("LastVersion")
            Catch
                LastVersion = ""
            End Try
            ' A missing stored version also counts as a new version, so a first run sets
            ' FirstRunNewVersion.
            If (LastVersion <> AppVersionString) Then
                rkeyProduct.SetValue("LastVersion", AppVersionString)
                FirstRunNewVersion = True
            End If

            Dim datestring As String
            Try
                datestring = rkeyProduct.GetValue("UpdatesChecked")
                ' new way of writing datestamp
                If datestring.IndexOfAny(DateSeparatorChars) > 0 Then
                    UpdatesChecked = CType(datestring, DateTime)
                Else
                    UpdatesChecked = New DateTime(CType(datestring, Long) * 10000000)
                End If
            Catch
                ' An unreadable or missing value falls back to a fixed early date.
                UpdatesChecked = "1/1/2000"
            End Try

            rkeyProduct.Close()
            rkeyDorvaDex.Close()
            swreg.Close()
            sysreg.Close()
        End If

        ReadRegSPlevel()
        Check_Updates(True)

        Dim Fscath As Byte
        ' Loop to ensure software is registered, exits only after activated
        Do Until Product_Activated(Fscath)

            ' The expiry notice appears only when the stored state is 4 and the code failed for
            ' expiry. Setting No_Trial removes it at compile time.
            If RegistrationState = 4 Then
                Select Case Fscath
                    Case FailReason_Expired
#If Not No_Trial Then
                        Dim form As OurMessageBox.PlainMsgBox 'object demanded with display as modal
                        Dim msgtext As Object = "This software expired on " & ExpireDate.ToShortDateString & vbCrLf & vbCrLf & _
                            "To renew the software or purchase a different license, go to" & vbCrLf & _
                            "http://www.dorvadex.example/buy.htm " & vbCrLf & vbCrLf & _
                            "The Registration Wizard will now open at the Activation Step to allow you enter a new activation code which you will be emailed when you renew"
                        form = New OurMessageBox.PlainMsgBox("Expired", msgtext, "Ok")
                        form.ShowDialog()
#End If
                End Select
            End If
            Dim form2 As New RegistrationWizardForm
            ' if user hits cancel
            If form2.ShowDialog() = DialogResult.Cancel Then
                RegStart = False
                Exit Function
            End If
        Loop

        RegStart = True
        Exit Function
    End Function

    ' public/friend constants, types, and procedure
    ' file I/O and registry manager
    Friend Const OurGUID As String = "{E64A8138-4B9A-44bd-9D52-DAA544FF9DE0}"

    Public DateSeparatorChars() As Char = {".", "/", ":"}

    Friend Const FailReason_Invalid As Integer = 1
    Friend Const FailReason_InvalidForProduct As Integer = 2
    Friend Const FailReason_Wrong_System As Integer = 3
    Friend Const FailReason_Expired As Integer = 4
    Friend Const FailReason_Version As Integer = 5

End Module 'RegistrationStuff
