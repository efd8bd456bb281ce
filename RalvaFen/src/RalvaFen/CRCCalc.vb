Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Security.Cryptography

Namespace RalvaFen
''' <summary>
''' CRCCalc computes CRC values in two separate ways and also holds string encryption helpers. The
''' first CRC path is stateful: InitCrc32 fills Crc32Table and returns a start value, AddCrc32 folds
''' strings into it, and GetCrc32(Long) finishes it. The second path uses the fixed crcLookup table
''' through the GetCrc32 overloads for streams, strings and byte arrays.
''' </summary>
Public Class CRCCalc

#Region "Public Functions & Subs"
    ''' <summary>
    ''' Builds each of the 256 entries by shifting the index right eight times, XORing in Seed after
    ''' each shift that drops a 1 bit. The return value is only the Precondition start value for
    ''' AddCrc32, and it must be called before AddCrc32, which otherwise reads an all-zero table. On
    ''' Error Resume Next means a failing statement is skipped and the loop carries on.
    ''' </summary>
    Public Function InitCrc32(Optional ByVal Seed As Long = &HEDB88320, Optional ByVal Precondition As Long = &HFFFFFFFF) As Long
        On Error Resume Next
        Dim iBytes As Integer
        Dim lBit As Integer
        Dim lCrc As Long

        For iBytes = 0 To 255
            lCrc = iBytes
            For lBit = 0 To 7
                Dim tmp As Long
                ' Clearing bit 0, halving and masking to 31 bits makes a logical right shift by
                ' one on the Long, so no sign bits are carried in.
                tmp = lCrc And &HFFFFFFFE
                tmp \= 2
                tmp = tmp And &H7FFFFFFF
                If (lCrc And 1) Then
                    tmp = tmp Xor Seed
                End If
                lCrc = tmp
            Next lBit
            Crc32Table(iBytes) = lCrc
        Next iBytes
        Return Precondition
    End Function

    ''' <summary>
    ''' Each character updates the running value: its code XOR the low byte picks a table entry, and
    ''' the value shifted right by 8 is XORed with it. Pass in the result of InitCrc32 or of an
    ''' earlier AddCrc32 call to continue a run over several strings.
    ''' </summary>
    Public Function AddCrc32(ByVal Item As String, ByVal Crc32 As Long) As Long
        On Error Resume Next
        Dim ibChar As Byte
        Dim i As Integer
        Dim lChar As Long
        Dim lIndex As Long
        Dim lLookup As Long

        For i = 1 To Len(Item)
            ibChar = Asc(Mid(Item, i, 1))
            ' Masking off the low byte, dividing by 256 and keeping 24 bits makes an unsigned
            ' right shift by 8.
            lChar = Crc32 And &HFFFFFF00
            lChar = (lChar \ &H100) And &HFFFFFF
            lIndex = Crc32 And &HFF
            lIndex = lIndex Xor ibChar
            lLookup = Crc32Table(lIndex)
            Crc32 = lChar Xor lLookup
        Next i
        Return Crc32
    End Function

    ''' <summary>
    ''' XOR with -1 inverts every bit of the running value to finish it. Call it once, after the
    ''' last AddCrc32.
    ''' </summary>
    Public Function GetCrc32(ByVal Crc32 As Long) As Long
        On Error Resume Next
        Return Crc32 Xor &HFFFFFFFF
    End Function
    ''' <summary>
    ''' Filled only by InitCrc32 and read by AddCrc32.
    ''' </summary>
    Dim Crc32Table(255) As Long
#End Region

    ''' <summary>
    ''' Derives a 32-byte key (keySize \ 8) with PasswordDeriveBytes from fixed phrase, salt and
    ''' iteration values. It then encrypts the UTF-8 bytes with Rijndael in CBC mode and returns
    ''' Base64. Decrypt must use the same values for the round trip to work.
    ''' </summary>
    Public Function Encrypt(ByVal plainText As String) As String
        Dim passPhrase As String = "yourPassPhrase"
        Dim saltValue As String = "mySaltValue"
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes As Byte()
        Dim saltValueBytes As Byte()
        Dim plainTextBytes As Byte()
        Dim password As PasswordDeriveBytes
        Dim keyBytes As Byte()
        Dim symmetricKey As RijndaelManaged
        Dim encryptor As ICryptoTransform
        Dim memoryStream As MemoryStream
        Dim cryptoStream As CryptoStream
        Dim cipherTextBytes As Byte()
        Dim cipherText As String

        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)
        password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        keyBytes = password.GetBytes(keySize \ 8)
        symmetricKey = New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        memoryStream = New MemoryStream()
        cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock writes the padded last block, so it must run before ToArray reads the
        ' buffer.
        cryptoStream.FlushFinalBlock()
        cipherTextBytes = memoryStream.ToArray()
        memoryStream.Close()
        cryptoStream.Close()

        cipherText = Convert.ToBase64String(cipherTextBytes)
        Return cipherText

    End Function

    ''' <summary>
    ''' Reverses Encrypt. Base64 input is decoded, decrypted with the same derived key and IV, and
    ''' the bytes read are turned back into UTF-8 text. Input that is not valid Base64 throws from
    ''' FromBase64String.
    ''' </summary>
    Public Function Decrypt(ByVal cipherText As String) As String

        Dim passPhrase As String = "yourPassPhrase"
        Dim saltValue As String = "mySaltValue"
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes As Byte()
        Dim saltValueBytes As Byte()
        Dim cipherTextBytes As Byte()
        Dim password As PasswordDeriveBytes
        Dim keyBytes As Byte()
        Dim symmetricKey As RijndaelManaged
        Dim decryptor As ICryptoTransform
        Dim memoryStream As MemoryStream
        Dim cryptoStream As CryptoStream
        Dim plainTextBytes As Byte()
        Dim decryptedByteCount As Integer
        Dim plainText As String

        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        cipherTextBytes = Convert.FromBase64String(cipherText)

        password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

        keyBytes = password.GetBytes(keySize \ 8)

        symmetricKey = New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

        memoryStream = New MemoryStream(cipherTextBytes)

        cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)

        ' Padded ciphertext is never shorter than its plaintext, so a buffer the size of the
        ' ciphertext is large enough.
        plainTextBytes = New Byte(cipherTextBytes.Length - 1) {}

        decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

        memoryStream.Close()
        cryptoStream.Close()

        ' Only decryptedByteCount bytes are decoded, so unused zero bytes at the end of the buffer
        ' are left out.
        plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)

        Return plainText

    End Function


    ''' <summary>
    ''' Moves each character code across the 128 boundary: codes below 128 gain 128 and the rest
    ''' lose 128. For example, "A" (65) becomes Chr(193), and a second pass gives back 65. Applying
    ''' it twice therefore restores the text for codes 0 to 255. Text is ByVal, so the Mid
    ''' assignment only changes the local copy.
    ''' </summary>
    Public Function SimpleCrypt(ByVal Text As String) As String
        Dim tmp As String = ""
        For i = 1 To Len(Text)
            If Asc(Mid(Text, i, 1)) < 128 Then
                tmp = Asc(Mid(Text, i, 1)) + 128
            ElseIf Asc(Mid(Text, i, 1)) >= 128 Then
                tmp = Asc(Mid(Text, i, 1)) - 128
            End If
            Mid(Text, i, 1) = Chr(tmp)
        Next
        Return Text
    End Function

    ''' <summary>
    ''' XORs bytes from index 0 through Length-4, which leaves out the last three bytes. The first
    ''' byte seeds the result. For example, {1,2,3,9,9,9} gives 1 Xor 2 Xor 3 = 0. Arrays shorter
    ''' than four bytes return 0.
    ''' </summary>
    Private Function GetCheckSum_(ByVal hexData As Byte()) As Byte
        Dim Checksum As Byte = 0
        Dim start As Boolean = True
        For i As Integer = 0 To hexData.Length - 4
            If start Then
                start = False
                Checksum = hexData(i)
                Continue For
            End If
            Checksum = (Checksum Xor hexData(i))
        Next
        Return Checksum
    End Function

    ''' <summary>
    ''' Converts the string to ASCII bytes and gives the byte-array checksum back widened to Long.
    ''' </summary>
    Private Function GetCheckSum_(ByVal input As String) As Long
        'converting the string to byte array
        Dim bytearray As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(input)

        'returns the checksum
        Return Me.GetCheckSum_(bytearray)
    End Function

    ''' <summary>
    ''' Lookup table of 256 entries for the GetCrc32 overloads, indexed by (crc And &amp;HFF) Xor
    ''' the input byte, so every index stays in 0 to 255.
    ''' </summary>
    Dim crcLookup As Integer() = { _
        0, 1996959894, -301047508, -1727442502, 124634137, 1886057615, -379345611, -1637575261, _
        249268274, 2044508324, -522852066, -1747789432, 162941995, 2125561021, -407360249, -1866523247, _
        498536548, 1789927666, -205950648, -2067906082, 450548861, 1843258603, -187386543, -2083289657, _
        325883990, 1684777152, -43845254, -1973040660, 335633487, 1661365465, -99664541, -1928851979, _
        997073096, 1281953886, -715111964, -1570279054, 1006888145, 1258607687, -770865667, -1526024853, _
        901097722, 1119000684, -608450090, -1396901568, 853044451, 1172266101, -589951537, -1412350631, _
        651767980, 1373503546, -925412992, -1076862698, 565507253, 1454621731, -809855591, -1195530993, _
        671266974, 1594198024, -972236366, -1324619484, 795835527, 1483230225, -1050600021, -1234817731, _
        1994146192, 31158534, -1731059524, -271249366, 1907459465, 112637215, -1614814043, -390540237, _
        2013776290, 251722036, -1777751922, -519137256, 2137656763, 141376813, -1855689577, -429695999, _
        1802195444, 476864866, -2056965928, -228458418, 1812370925, 453092731, -2113342271, -183516073, _
        1706088902, 314042704, -1950435094, -54949764, 1658658271, 366619977, -1932296973, -69972891, _
        1303535960, 984961486, -1547960204, -725929758, 1256170817, 1037604311, -1529756563, -740887301, _
        1131014506, 879679996, -1385723834, -631195440, 1141124467, 855842277, -1442165665, -586318647, _
        1342533948, 654459306, -1106571248, -921952122, 1466479909, 544179635, -1184443383, -832445281, _
        1591671054, 702138776, -1328506846, -942167884, 1504918807, 783551873, -1212326853, -1061524307, _
        -306674912, -1698712650, 62317068, 1957810842, -355121351, -1647151185, 81470997, 1943803523, _
        -480048366, -1805370492, 225274430, 2053790376, -468791541, -1828061283, 167816743, 2097651377, _
        -267414716, -2029476910, 503444072, 1762050814, -144550051, -2140837941, 426522225, 1852507879, _
        -19653770, -1982649376, 282753626, 1742555852, -105259153, -1900089351, 397917763, 1622183637, _
        -690576408, -1580100738, 953729732, 1340076626, -776247311, -1497606297, 1068828381, 1219638859, _
        -670225446, -1358292148, 906185462, 1090812512, -547295293, -1469587627, 829329135, 1181335161, _
        -882789492, -1134132454, 628085408, 1382605366, -871598187, -1156888829, 570562233, 1426400815, _
        -977650754, -1296233688, 733239954, 1555261956, -1026031705, -1244606671, 752459403, 1541320221, _
        -1687895376, -328994266, 1969922972, 40735498, -1677130071, -351390145, 1913087877, 83908371, _
        -1782625662, -491226604, 2075208622, 213261112, -1831694693, -438977011, 2094854071, 198958881, _
        -2032938284, -237706686, 1759359992, 534414190, -2118248755, -155638181, 1873836001, 414664567, _
        -2012718362, -15766928, 1711684554, 285281116, -1889165569, -127750551, 1634467795, 376229701, _
        -1609899400, -686959890, 1308918612, 956543938, -1486412191, -799009033, 1231636301, 1047427035, _
        -1362007478, -640263460, 1088359270, 936918000, -1447252397, -558129467, 1202900863, 817233897, _
        -1111625188, -893730166, 1404277552, 615818150, -1160759803, -841546093, 1423857449, 601450431, _
        -1285129682, -1000256840, 1567103746, 711928724, -1274298825, -1022587231, 1510334235, 755167117}

    ''' <summary>
    ''' Reads length bytes starting at begin and puts the caller's position back afterwards. That
    ''' restore is needed because the BufferedStream may read ahead on s. Running past the end makes
    ''' ReadByte return -1, and Convert.ToByte throws on that value.
    ''' </summary>
    Public Function GetCrc32(ByRef s As Stream, ByVal begin As Long, ByVal length As Long) As Integer
        Dim pos As Long = s.Position
        Dim [end] As Long = begin + length
        Dim crc As Integer = &HFFFFFFFF 'i.e. -1

        s.Position = begin
        Dim stream As BufferedStream = New BufferedStream(s)
        For i As Long = begin To [end] - 1
            Dim b As Byte = Convert.ToByte(stream.ReadByte)
            Dim index As Integer = (crc And &HFF) Xor b
            ' >> on an Integer is an arithmetic shift, so the mask with &HFFFFFF removes the
            ' copied sign bits.
            crc = ((crc And &HFFFFFF00) >> 8) And &HFFFFFF
            crc = crc Xor crcLookup(index)
        Next
        s.Position = pos

        ' Not inverts all bits of the running value, the finishing step that matches the -1 start
        ' value.
        Return Not crc
    End Function

    ''' <summary>
    ''' Covers the whole stream from position 0, whatever the current position is.
    ''' </summary>
    Public Function GetCrc32(ByRef s As Stream) As Integer
        Return GetCrc32(s, 0, s.Length)
    End Function

    ''' <summary>
    ''' Code page 1252 maps each character to one byte before hashing, so the string overload hashes
    ''' one byte per character.
    ''' </summary>
    Private DefaultEncoding As Encoding = Encoding.GetEncoding(1252) 'Windows-1252 (Western European)
    Public Function GetCrc32(ByVal s As String) As Integer
        Return GetCrc32(s, DefaultEncoding)
    End Function

    ''' <summary>
    ''' The encoding chosen changes the bytes and therefore the result, so matching CRCs need the
    ''' same encoding on both sides.
    ''' </summary>
    Public Function GetCrc32(ByVal s As String, ByVal e As Encoding) As Integer
        Dim b As Byte() = e.GetBytes(s)
        Return GetCrc32(b)
    End Function

    ''' <summary>
    ''' Uses the same update and final inversion as the stream overload, so the same bytes give the
    ''' same result. An empty array returns Not -1 = 0.
    ''' </summary>
    Public Function GetCrc32(ByVal b As Byte()) As Integer
        Dim crc As Integer = &HFFFFFFFF 'i.e. -1
        Dim len As Integer = b.Length
        For i As Integer = 0 To len - 1
            Dim index As Integer = (crc And &HFF) Xor b(i)
            crc = ((crc And &HFFFFFF00) >> 8) And &HFFFFFF
            crc = crc Xor crcLookup(index)
        Next
        Return Not crc
    End Function

End Class
End Namespace
