Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.InteropServices


''' <summary>
''' Encodes, encrypts and scrambles activation data. Encrypt and Decrypt run TripleDES with the
''' module-level key and iv, and Generate_New_Keys replaces both. ConvertTocode22 and
''' ConvertFromcode22 turn each 8-byte block into three dash-separated groups of five letters and
''' back again. Crc16 folds in one byte per call from a lookup table. GenBitSequence builds a seeded
''' permutation in BitOrder, and it must run before BitShuffle, which moves bits by that permutation
''' in either direction.
''' </summary>
Public Module Coding

        ' Initialization vector (placeholder value)
        Public iv() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}

        '--- Coding/crypto ---
        ' Convert bytes to code22 string
        Private codes22() As Char = CType("NCBJEAGHSKFMPXDYRTVWLU", Char())

    ''' <summary>
    ''' The table is indexed by the low byte of the running CRC xor the input byte, so it must cover
    ''' indices 0 to 255.
    ''' </summary>
    Private CRCtbl() As Short = New Short() {0, -16191, -15999, 320, -15615, 960, 640, -15807, -14847, 1728, 1920, -14527, 1280, -14911, -15231, 1088, -13311, 3264, 3456, -12991, 3840, -12351, -12671, 3648, 2560, -13631, -13439, 2880, -14079, 2496, 2176, -14271, -10239, 6336, 6528, -9919, 6912, -9279, -9599, 6720, 7680, -8511, -8319, 8000, -8959, 7616, 7296, -9151, 5120, -11071, -10879, 5440, -10495, 6080, 5760, -10687, -11775, 4800, 4992, -11455, 4352, -11839, -12159, 4160, -4095, 12480, 12672, -3775, 13056, -3135, -3455, 12864, 13824, -2367, -2175, 14144, -2815, 13760, 13440, -3007, 15360, -831, -639, 15680, -255, 16320, 16000, -447, -1535, 15040, 15232, -1215, 14592, -1599, -1919, 14400, 10240, -5951, -5759, 10560, -5375, 11200, 10880, -5567, -4607, 11968, 12160, -4287, 11520, -4671, -4991, 11328, -7167, 9408, 9600, -6847, 9984, -6207, -6527, 9792, 8704, -7487, -7295, 9024, -7935, 8640, 8320, -8127, -24575, 24768, 24960, -24255, 25344, -23615, -23935, 25152, 26112, -22847, -22655, 26432, -23295, 26048, 25728, -23487, 27648, -21311, -21119, 27968, -20735, 28608, 28288, -20927, -22015, 27328, 27520, -21695, 26880, -22079, -22399, 26688, 30720, -18239, -18047, 31040, -17663, 31680, 31360, -17855, -16895, 32448, 32640, -16575, 32000, -16959, -17279, 31808, -19455, 29888, 30080, -19135, 30464, -18495, -18815, 30272, 29184, -19775, -19583, 29504, -20223, 29120, 28800, -20415, 20480, -28479, -28287, 20800, -27903, 21440, 21120, -28095, -27135, 22208, 22400, -26815, 21760, -27199, -27519, 21568, -25599, 23744, 23936, -25279, 24320, -24639, -24959, 24128, 23040, -25919, -25727, 23360, -26367, 22976, 22656, -26559, -30719, 18624, 18816, -30399, 19200, -29759, -30079, 19008, 19968, -28991, -28799, 20288, -29439, 19904, 19584, -29631, 17408, -31551, -31359, 17728, -30975, 18368, 18048, -31167, -32255, 17088, 17280, -31935, 16640, -32319, -32639, 16448}

        ''' <summary>
        ''' Call once per byte, passing the CRC returned for the previous byte. The caller chooses
        ''' the starting value.
        ''' </summary>
        Function Crc16(ByVal i As Byte, ByVal CRC As Short) As Short
            Dim w As Short
            Dim cc As Short
            ' Shifting a Short right copies the sign bit, so the mask is needed. For CRC = -256
            ' (&HFF00), CRC >> 8 gives -1, and And 255 turns that into 255.
            w = (CRC >> 8) And 255
            cc = CRCtbl(((CRC And 255) Xor i))
            Crc16 = w Xor cc
        End Function


        ''' <summary>
        ''' Returns the number of bytes written to Dst, which is 8 per block.
        ''' </summary>
        Function ConvertFromcode22(ByRef Src As String, ByRef Dst() As Byte) As Integer
            Dim i As Integer
            Dim delta As Integer
            Dim val As Long
            Dim s As String
            delta = CInt(Src.Length \ 18)
            ' VB reads the For limit once, so assigning delta inside the loop does not change the
            ' count. A 17-letter code gives 17 \ 18 = 0, which is one pass, and a 35-letter code
            ' gives two passes.
            For i = 0 To delta
                ' Each block takes 18 characters, 17 letters plus a dash, so slot i starts at
                ' i*18.
                s = common.SafeSubstring(Src, CInt(i * 18), 17)
                val = Fromcode22(s)
                delta = CInt((i + 1) * 8)
                ' Preserve grows Dst by 8 bytes and keeps the earlier blocks. Dst is ByRef, so the
                ' caller receives the new array.
                ReDim Preserve Dst(0 To delta - 1)
                BitConverter.GetBytes(val).CopyTo(Dst, i * 8)
            Next
            ConvertFromcode22 = delta
        End Function


        Function ConvertTocode22(ByRef Src() As Byte, ByRef Dst As String, ByVal Count As Integer) As Integer
            Dim i As Integer
            Dim val As Long
            Dim sb As System.Text.StringBuilder
            sb = New System.Text.StringBuilder
            ' Count bytes make (Count-1)\8 + 1 blocks. For example, 16 bytes make 2 blocks and 9
            ' bytes also make 2.
            For i = 0 To (Count - 1) \ 8
                ' ToInt64 always reads 8 bytes, so Src must hold whole blocks. For Count = 9 it
                ' needs 16 bytes, or it throws.
                val = BitConverter.ToInt64(Src, (i * 8))

                sb.Append(Tocode22(val))

            Next
            ' This drops the final dash, so one block gives 17 characters and two give 35.
            sb.Length = sb.Length - 1
            Dst = sb.ToString()
            ' Returns the number of code letters, not bytes. For 17 characters, (2+1)*5 = 15, and
            ' for 35 characters, (5+1)*5 = 30.
            ConvertTocode22 = (((Dst.Length \ 6) + 1) * 5)
        End Function
        ''' <summary>
        ''' TripleDES's default mode and padding are used here, with the same module key and iv that
        ''' Encrypt uses.
        ''' </summary>
        Function Decrypt(ByRef Src() As Byte, ByRef Dst() As Byte, ByVal Count1 As Integer) As Integer

            Dim f As MemoryStream
            Dim length As Integer
            Dim s As CryptoStream
            ' we need a ciphertext stream (memory stream)
            f = New MemoryStream(10000)
            ' we need a cipher based on the symmetric TripleDES algorithm
            Dim cipher As TripleDES = TripleDES.Create

            ' and a key
            cipher.Key = key
            ' and an initialization vector
            cipher.IV = iv
            ' we need a CryptoStream
            s = New CryptoStream(f, cipher.CreateDecryptor, CryptoStreamMode.Write)
            ' decrypt the ciphertext into the cleartext stream
            s.Write(Src, 0, Count1)

            ' FlushFinalBlock strips the padding. A wrong key or damaged ciphertext usually raises
            ' a CryptographicException here.
            s.FlushFinalBlock()
            length = CInt(f.Length)

            ReDim Dst(0 To length)
            ' Dst ends up as exactly the plaintext bytes, length of them.
            Dst = f.ToArray()

            Decrypt = length
        End Function


        ''' <summary>
        ''' The output is padded to the next multiple of 8, and a full block is added when the input
        ''' is already aligned: 16 bytes become 24.
        ''' </summary>
        Function Encrypt(ByRef Src() As Byte, ByRef Dst() As Byte, ByVal Count As Integer) As Integer

            Dim f As MemoryStream
            Dim length As Integer
            Dim s As CryptoStream
            ' we need a ciphertext stream (memory stream)
            f = New MemoryStream(10000)
            ' we need a cipher based on the symmetric TripleDES algorithm
            Dim cipher As TripleDES = TripleDES.Create

            ' and a key
            cipher.Key = key
            ' and an initialization vector
            cipher.IV = iv
            ' we need a CryptoStream
            s = New CryptoStream(f, cipher.CreateEncryptor, CryptoStreamMode.Write)
            ' crypt a cleartext to the ciphertext stream
            s.Write(Src, 0, Count)
            s.FlushFinalBlock()
            length = CInt(f.Length)

            Dst = f.ToArray()

            Encrypt = length
        End Function

    ' Key (placeholder value)
    Public key() As Byte = _
    {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, _
     11, 12, 13, 14, 15, 16, 17, 18, _
     19, 20, 21, 22, 23, 24}

    ''' <summary>
    ''' Stays Nothing until GenBitSequence runs. It holds a permutation of 0 to Count-1.
    ''' </summary>
    Public BitOrder() As Integer
        ''' <summary>
        ''' The same Seed always gives the same permutation. Rnd(-1) followed by Randomize(Seed)
        ''' restarts the VB generator. Count may be at most 32768, because the loop index is a
        ''' Short.
        ''' </summary>
        Public Sub GenBitSequence(ByVal Count As Integer, ByVal Seed As Integer)

            Dim i As Short
            ' create Bit Order array - be Seed random!
            ReDim BitOrder(0 To Count - 1)
            Dim source(0 To Count - 1) As Single
            Rnd(-1)
            Randomize(Seed)
            For i = 0 To Count - 1
                source(i) = Rnd()
                BitOrder(i) = i
            Next
            ' Sorting the random keys reorders BitOrder alongside them, which turns 0..Count-1
            ' into a shuffled permutation.
            Array.Sort(source, BitOrder)
        End Sub

        ''' <summary>
        ''' Forward moves bit i of Src to bit BitOrder(i) of Dest, and the reverse direction undoes
        ''' it. For i=3 and k=10 going Forward, bit 3 of Src(0) goes to bit 2 of Dest(1). BitCount
        ''' must not exceed the length of BitOrder.
        ''' </summary>
        Public Sub BitShuffle(ByRef Src() As Byte, ByRef Dest() As Byte, ByVal BitCount As Integer, ByRef Forward As Boolean)
            Dim i As Short
            Dim k As Integer
            Dim si, sbit, di, dbit As Integer
            Dim AktBit As Byte
            For i = 0 To BitCount - 1
                k = BitOrder(i)
                If Not Forward Then ' swap src and dest
                    di = i \ 8
                    dbit = i Mod 8
                    si = k \ 8
                    sbit = k Mod 8
                Else
                    si = i \ 8
                    sbit = i Mod 8
                    di = k \ 8
                    dbit = k Mod 8
                End If
                AktBit = CByte(CByte((Src(si) >> (sbit And 7))) And 1) ' get bit
                ' The bit is added rather than ORed, so Dest must start as all zeros. Because
                ' BitOrder is a permutation, each target bit is written only once.
                Dest(di) = CByte(CByte(Dest(di)) + CByte((AktBit << (dbit And 7))))
            Next
        End Sub
        ''' <summary>
        ''' Uses 22+21+21 = 64 bits. Each part becomes five base-22 letters, least significant
        ''' first, and 22^5 = 5,153,632 covers 2^22. For val=0 this gives "NNNNN-NNNNN-NNNNN-".
        ''' </summary>
        Private Function Tocode22(ByVal val As Long) As String

            Dim components(2) As Long
            Dim i, j As Integer
            Dim Coding22 As System.Text.StringBuilder
            ' split value to 3 parts
            components(0) = val And 4194303 ' 2^22-1
            ' Long shifts copy the sign bit, but the 21-bit masks drop those extra bits.
            val = val >> 22
            components(1) = val And 2097151 ' 2^21-1
            val = val >> 21
            components(2) = val And 2097151
            Coding22 = New System.Text.StringBuilder
            For j = 0 To 2
                For i = 0 To 4
                    ' Example: 23 gives 23 Mod 22 = 1, which is "C", then 23 \ 22 = 1, also "C",
                    ' so the group reads "CCNNN".
                    Coding22.Append(codes22(CType(components(j) Mod 22, Integer)))
                    components(j) = components(j) \ 22
                Next
                Coding22.Append("-")
            Next
            Tocode22 = Coding22.ToString()
        End Function

        Private Function Fromcode22(ByRef Src As String) As Long


            Dim Components() As Long = {0, 0, 0}
            Dim i As Integer
            Dim c As Char
            ' convert and concatenate Components to int64
            For i = 4 To 0 Step -1
                c = CType(Mid(Src, i + 1, 1), Char)
                ' A letter not in codes22, including a lowercase one, gives -1 from IndexOf. That
                ' -1 is used as a digit without raising an error.
                Components(0) = Components(0) * 22 + CInt( _
                Array.IndexOf(codes22, c))
            Next i
            For i = 4 To 0 Step -1
                c = CType(Mid(Src, i + 7, 1), Char)
                Components(1) = Components(1) * 22 + CInt( _
                Array.IndexOf(codes22, c))
            Next i
            For i = 4 To 0 Step -1
                c = CType(Mid(Src, i + 13, 1), Char)
                Components(2) = Components(2) * 22 + CInt( _
                Array.IndexOf(codes22, c))
            Next i
            ' Shifts bind tighter than Or in VB, so the parts land at bits 0, 22 and 43, which
            ' mirrors Tocode22.
            Fromcode22 = CType((Components(0) Or Components(1) << 22) Or Components(2) << 43, Long)
        End Function

        ''' <summary>
        ''' After this, data encrypted with the earlier key and iv can no longer be decrypted in
        ''' this process. Clone gives the module its own copies.
        ''' </summary>
        Public Sub Generate_New_Keys()
            ' we need a cipher based on the symmetric TripleDES algorithm
            Dim cipher As TripleDES = TripleDES.Create

            ' take its random key and initialization vector
            key = CType(cipher.Key.Clone(), Byte())
            iv = CType(cipher.IV.Clone(), Byte())
        End Sub
End Module
