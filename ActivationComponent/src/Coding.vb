Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

''' <summary>
''' Helpers that turn key bytes into a dash-separated letter code and back, shuffle bits by a seeded
''' permutation, advance a table-driven CRC, and run TripleDES over byte buffers using the
''' module-level key and IV.
''' </summary>
Public Module Coding

    'Forward
    'Step 1 Substitute the private key with their matching characters in the set "NCBJEAGHSKFMPXDYRTVWLU"
    Private codes22 As Char() = New Char() {"N"c, "C"c, "B"c, "J"c, "E"c, "A"c, "G"c, "H"c, "S"c, "K"c, "F"c, _
        "M"c, "P"c, "X"c, "D"c, "Y"c, "R"c, "T"c, "V"c, "W"c, "L"c, "U"c}
    ''' <summary>
    ''' Reads Bytes bytes from idx as a little-endian number: the loop starts at the highest index
    ''' and shifts each earlier byte in below it. For b = {&amp;H01, &amp;H02}, idx 0, Bytes 2,
    ''' value becomes 2 and then 2 &lt;&lt; 8 Or 1 = 513. With Bytes above 8, the first bytes
    ''' shifted in are pushed out of the top of the Long.
    ''' </summary>
    Friend Function ByteArrayToLong(ByRef b() As Byte, ByVal idx As Integer, ByVal Bytes As Integer) As Long
        Dim value As Long
        Dim i As Integer
        For i = idx + Bytes - 1 To idx Step -1
            value = value << 8 Or b(i)
        Next
        Return value
    End Function
    ''' <summary>
    ''' Lookup table for Crc16, indexed 0 to 255 by the low CRC byte XORed with the input byte.
    ''' </summary>
    Private CRCtbl() As Short = _
        {0, -16191, -15999, 320, -15615, 960, 640, -15807, -14847, 1728, _
        1920, -14527, 1280, -14911, -15231, 1088, -13311, 3264, 3456, -12991, _
        3840, -12351, -12671, 3648, 2560, -13631, -13439, 2880, -14079, 2496, _
        2176, -14271, -10239, 6336, 6528, -9919, 6912, -9279, -9599, 6720, _
        7680, -8511, -8319, 8000, -8959, 7616, 7296, -9151, 5120, -11071, _
        -10879, 5440, -10495, 6080, 5760, -10687, -11775, 4800, 4992, -11455, _
        4352, -11839, -12159, 4160, -4095, 12480, 12672, -3775, 13056, -3135, _
        -3455, 12864, 13824, -2367, -2175, 14144, -2815, 13760, 13440, -3007, _
        15360, -831, -639, 15680, -255, 16320, 16000, -447, -1535, 15040, _
        15232, -1215, 14592, -1599, -1919, 14400, 10240, -5951, -5759, 10560, _
        -5375, 11200, 10880, -5567, -4607, 11968, 12160, -4287, 11520, -4671, _
        -4991, 11328, -7167, 9408, 9600, -6847, 9984, -6207, -6527, 9792, _
        8704, -7487, -7295, 9024, -7935, 8640, 8320, -8127, -24575, 24768, _
        24960, -24255, 25344, -23615, -23935, 25152, 26112, -22847, -22655, 26432, _
        -23295, 26048, 25728, -23487, 27648, -21311, -21119, 27968, -20735, 28608, _
        28288, -20927, -22015, 27328, 27520, -21695, 26880, -22079, -22399, 26688, _
        30720, -18239, -18047, 31040, -17663, 31680, 31360, -17855, -16895, 32448, _
        32640, -16575, 32000, -16959, -17279, 31808, -19455, 29888, 30080, -19135, _
        30464, -18495, -18815, 30272, 29184, -19775, -19583, 29504, -20223, 29120, _
        28800, -20415, 20480, -28479, -28287, 20800, -27903, 21440, 21120, -28095, _
        -27135, 22208, 22400, -26815, 21760, -27199, -27519, 21568, -25599, 23744, _
        23936, -25279, 24320, -24639, -24959, 24128, 23040, -25919, -25727, 23360, _
        -26367, 22976, 22656, -26559, -30719, 18624, 18816, -30399, 19200, -29759, _
        -30079, 19008, 19968, -28991, -28799, 20288, -29439, 19904, 19584, -29631, _
        17408, -31551, -31359, 17728, -30975, 18368, 18048, -31167, -32255, 17088, _
        17280, -31935, 16640, -32319, -32639, 16448}

    ''' <summary>
    ''' Advances a running CRC by one byte. The high byte moves down to the low position and is
    ''' XORed with the table entry chosen by the low byte XOR i. Callers feed each byte in turn and
    ''' pass the previous result back in as CRC.
    ''' </summary>
    Public Function Crc16(ByVal i As Byte, ByVal CRC As Short) As Short
        Dim A As Short, B As Short
        ' Shifting a Short right keeps its sign, so only the mask with &HFF leaves just the former
        ' high byte.
        A = CShort((CRC >> 8) And &HFF)
        B = CRCtbl((CRC And &HFF) Xor i)
        Return CShort(A Xor B)
    End Function
    ''' <summary>
    ''' Builds a permutation of 0 to Count-1 by giving each index a random key and sorting the
    ''' indexes along with those keys. Rnd(-1) followed by Randomize(Seed) resets the VB generator,
    ''' so the same Seed always gives the same BitOrder, and BitShuffle can later be undone with
    ''' that seed. The loop counter is a Short, so Count must stay within its range.
    ''' </summary>
    Public Sub GenBitSequence(ByVal Count As Integer, ByVal Seed As Integer, ByRef BitOrder() As Integer)
        Dim ListL() As Single, i As Short
        ReDim BitOrder(Count - 1)
        Rnd(-1)
        Randomize(Seed)
        ReDim ListL(Count - 1)
        For i = 0 To Count - 1
            ListL(i) = Rnd()
            BitOrder(i) = i
        Next i
        ' Sorting ListL reorders BitOrder alongside it, so BitOrder ends up listing the original
        ' indexes in the order of their random keys.
        Array.Sort(ListL, BitOrder)
    End Sub
    ''' <summary>
    ''' Moves BitCount bits from Src to Dest through BitOrder, counting bits from bit 0 of byte 0
    ''' upward. Forward sends source bit p to destination bit BitOrder(p), and the reverse direction
    ''' reads bit BitOrder(p) into bit p. Running Forward and then reverse with the same order
    ''' therefore restores the input. Only BitCount \ 8 bytes are cleared, so BitCount should be a
    ''' multiple of 8.
    ''' </summary>
    Public Sub BitShuffle(ByRef Src() As Byte, ByRef Dest() As Byte, ByVal BitCount As Integer, ByRef Forward As Boolean, ByRef BitOrder() As Integer)
        Dim Bit As Integer, DstBit As Integer, DstIdx As Integer, DstMask As Integer
        Dim SrcBit As Integer, SrcIdx As Integer, SrcMask As Integer, Temp As Byte
        Dim BytesCount As Integer
        Dim p As Short

        'allocate enough Dst buffer
        BytesCount = BitCount \ 8
        If Dest.Length < BytesCount Then
            ' ReDim with upper bound BytesCount gives BytesCount + 1 elements.
            ReDim Dest(BytesCount)
        End If

        ' Dest must be cleared first because bits are added into it below. With a permutation,
        ' each destination bit is written once, so += acts as setting that bit.
        For p = 0 To BytesCount - 1
            Dest(p) = 0
        Next


        For p = 0 To BitCount - 1
            SrcBit = BitOrder(p)
            If Forward Then
                SrcIdx = p \ 8
                SrcMask = p Mod 8
                DstIdx = SrcBit \ 8
                DstMask = SrcBit Mod 8
            Else
                SrcIdx = SrcBit \ 8
                SrcMask = SrcBit Mod 8
                DstIdx = p \ 8
                DstMask = p Mod 8
            End If
            'Read source bit 
            Temp = (Src(SrcIdx) >> (SrcMask And 7)) And 1
            'Write destination bit 
            Dest(DstIdx) += CByte(Temp << (DstMask And 7))
        Next
    End Sub


    ''' <summary>
    ''' Splits a 64-bit value into fields of 22, 21 and 21 bits. Each field is written as five
    ''' base-22 letters from codes22, least significant digit first, followed by a dash, giving 18
    ''' characters in all. Five digits are enough because 22^5 = 5,153,632 exceeds 2^22. For a field
    ''' of 23: 23 Mod 22 = 1 gives "C", the remaining 1 gives "C", and the zeros give "NNN", so
    ''' "CCNNN".
    ''' </summary>
    Private Function Tocode22(ByVal val As Long) As String
        Dim i As Integer, j As Integer
        Dim groups(2) As Long
        Dim res As StringBuilder
        groups(0) = val And &H3FFFFF
        ' Masking after each shift keeps every field non-negative, even though shifting a negative
        ' Long fills with sign bits, so Mod never sees a negative value.
        val >>= 22
        groups(1) = val And &H1FFFFF
        val >>= 21
        groups(2) = val And &H1FFFFF

        res = New StringBuilder
        For i = 0 To 2
            For j = 0 To 4
                res.Append(codes22(CInt(groups(i) Mod 22)))
                groups(i) = groups(i) \ 22
            Next
            res.Append("-")
        Next

        Return res.ToString
    End Function
    ''' <summary>
    ''' Encodes each 8-byte block of Src, read little-endian by BitConverter, as 18 characters and
    ''' drops the final dash, so one block gives 17 characters and two give 35. Count is a byte
    ''' count rounded up to whole blocks, and Src must hold every byte of the last block. A Count of
    ''' 0 still encodes one block, since (0 - 1) \ 8 is 0.
    ''' </summary>
    Public Function ConvertTocode22(ByRef Src() As Byte, ByRef Dst As String, ByVal Count As Integer) As Integer
        Dim val As Long
        Dim i As Integer, BufferLen As Integer


        Dim TempStr As New StringBuilder
        For i = 0 To (Count - 1) \ 8
            val = BitConverter.ToInt64(Src, i * 8)
            TempStr.Append(Tocode22(val))
        Next i
        With TempStr
            .Length -= 1
        End With
        Dst = TempStr.ToString
        ' Counts the code letters: 17 characters give (17 \ 6 + 1) * 5 = 15, and 35 give 30.
        BufferLen = ((Dst.Length \ 6) + 1) * 5
        Return BufferLen
    End Function

    'Reverse
    'Deconstruct the private key with the key set "NCBJEAGHSKFMPXDYRTVWLU"

    Private Function Fromcode22(ByRef Src As String) As Long
        ' Reverses Tocode22 for one group of 17 characters. Letters sit at 1-based positions 1-5,
        ' 7-11 and 13-17, and each run of five is read last to first so the most significant digit
        ' is multiplied up first. Letters must be uppercase members of codes22, since IndexOf
        ' matches exactly.
        Dim groups(2) As Long, code As Char, num As Integer
        groups(0) = 0 : groups(1) = 0 : groups(2) = 0
        For num = 4 To 0 Step -1
            code = CChar(Mid(Src, num + 1, 1))
            groups(0) = groups(0) * 22 + Array.IndexOf(codes22, code)
        Next
        For num = 4 To 0 Step -1
            code = CChar(Mid(Src, num + 7, 1))
            groups(1) = groups(1) * 22 + Array.IndexOf(codes22, code)
        Next
        For num = 4 To 0 Step -1
            code = CChar(Mid(Src, num + 13, 1))
            groups(2) = groups(2) * 22 + Array.IndexOf(codes22, code)
        Next
        ' Reassembles the fields at bit offsets 0, 22 and 43, matching the widths split off in
        ' Tocode22.
        Fromcode22 = groups(0) Or groups(1) << 22 Or groups(2) << 43
    End Function
    ''' <summary>
    ''' Decodes a string laid out as ConvertTocode22 writes it. Each 18-character stride (17 letters
    ''' plus a dash) becomes 8 little-endian bytes appended to Dst, which grows by ReDim Preserve.
    ''' The loop runs Src.Length \ 18 + 1 times, so 17 characters give one block and 35 give two; a
    ''' trailing dash would add one more block read past the end. Returns 8 bytes per block.
    ''' </summary>
    Public Function ConvertFromcode22(ByRef Src As String, ByRef Dst() As Byte) As Integer
        Dim i As Integer, BufferLen As Integer
        Dim val As Long, codei As String
        BufferLen = 0
        For i = 0 To Src.Length \ 18
            codei = Mid(Src, i * 18 + 1, 17)
            val = Fromcode22(codei)
            BufferLen = (i + 1) * 8
            ReDim Preserve Dst(BufferLen - 1)
            BitConverter.GetBytes(val).CopyTo(Dst, i * 8)
        Next
        Return BufferLen
    End Function

    ''' <summary>
    ''' The IV and 24-byte key that Encrypt and Decrypt read on every call. Generate_New_Keys
    ''' replaces both, which changes what all later calls use.
    ''' </summary>
    Public iv() As Byte = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    Public key() As Byte = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, _
        13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}

    ''' <summary>
    ''' Decrypts Count1 bytes of Src through a CryptoStream into a memory stream, then returns the
    ''' plaintext in Dst along with its length. FlushFinalBlock checks and strips the padding, so
    ''' input that is not a whole number of 8-byte blocks, or that was made with another key, can
    ''' throw a CryptographicException.
    ''' </summary>
    Public Function Decrypt(ByRef Src() As Byte, ByRef Dst() As Byte, ByVal Count1 As Integer) As Integer
        Dim Count As Integer, ms As New IO.MemoryStream(10000)
        Dim des As TripleDES = TripleDES.Create()


        des.Key = key
        des.IV = iv

        Dim crstream = New CryptoStream(ms, des.CreateDecryptor(), CryptoStreamMode.Write)
        crstream.Write(Src, 0, Count1)
        crstream.FlushFinalBlock()
        Count = CInt(ms.Length)
        ReDim Dst(Count)
        Dst = ms.ToArray
        Return Count

    End Function
    ''' <summary>
    ''' Encrypts Count bytes of Src with the same key and IV. The default padding always adds at
    ''' least one byte, so 5 bytes become 8 and 16 become 24. The returned count equals Dst.Length.
    ''' </summary>
    Public Function Encrypt(ByRef Src() As Byte, ByRef Dst() As Byte, ByVal Count As Integer) As Integer
        Dim ms As New IO.MemoryStream(10000), WriteCount As Integer

        Dim des As TripleDES = TripleDES.Create()


        des.Key = key
        des.IV = iv
        Dim crstream = New CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write)
        crstream.Write(Src, 0, Count)
        crstream.FlushFinalBlock()
        WriteCount = CInt(ms.Length)
        Dst = ms.ToArray
        Return WriteCount


    End Function
    ''' <summary>
    ''' Replaces key and IV with the random values a new TripleDES instance generates, so data
    ''' encrypted before this call no longer decrypts.
    ''' </summary>
    Public Sub Generate_New_Keys()
        Dim des As TripleDES = TripleDES.Create()
        key = des.Key
        iv = des.IV

    End Sub
End Module
