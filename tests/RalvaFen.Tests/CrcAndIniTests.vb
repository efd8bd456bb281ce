Imports System.Text
Imports RalvaFen.RalvaFen.Ini

Public Class CrcAndIniTests
    <Fact>
    Public Sub Crc32OfTheCheckStringEveryWay()
        Dim c As New CRCCalc
        ' CBF43926 is the well-known CRC-32 check value for the ASCII text "123456789"; as an
        ' Integer literal it is negative.
        Dim check As Integer = &HCBF43926
        Assert.Equal(check, c.GetCrc32("123456789"))
        Assert.Equal(check, c.GetCrc32(Encoding.ASCII.GetBytes("123456789")))
        Dim s As Stream = New MemoryStream(Encoding.ASCII.GetBytes("xx123456789"))
        ' Offset 2 and length 9 skip the "xx", and the next assert requires the stream to be back
        ' at 0 afterwards.
        Assert.Equal(check, c.GetCrc32(s, 2, 9))
        Assert.Equal(0L, s.Position)
        ' Feeding "12345" and then "6789" into a running value must give the one-shot result, and
        ' the mask compares only the low 32 bits as a Long.
        Dim crc As Long = c.InitCrc32()
        crc = c.AddCrc32("12345", crc)
        crc = c.AddCrc32("6789", crc)
        Assert.Equal(&HCBF43926L, c.GetCrc32(crc) And &HFFFFFFFFL)
    End Sub

    <Fact>
    Public Sub EncryptDecryptAndSimpleCryptGiveTheTextBack()
        Dim c As New CRCCalc
        Dim secret As String = c.Encrypt("pass wörd")
        Assert.NotEqual("pass wörd", secret)
        Assert.Equal("pass wörd", c.Decrypt(secret))
        Assert.NotEqual("abc", c.SimpleCrypt("abc"))
        Assert.Equal("abc", c.SimpleCrypt(c.SimpleCrypt("abc")))
    End Sub

    <Fact>
    Public Sub IniWritesAndReadsTwoSections()
        Dim p As String = Path.Combine(Dir, "two.ini")
        File.Delete(p)
        Dim ini As New IniFile(p)
        ini.IniWriteValue("One", "Name", "first")
        ini.IniWriteValue("Two", "Name", "second")
        ' Sections and keys match regardless of case, so this overwrites One/Name, and the line
        ' count at the end confirms that no third entry was added.
        ini.IniWriteValue("one", "name", "changed")
        Assert.Equal("changed", ini.IniReadValue("One", "Name"))
        Assert.Equal("second", ini.IniReadValue("Two", "Name"))
        Assert.Equal("", ini.IniReadValue("Two", "Missing"))
        Assert.Equal("", ini.IniReadValue("Three", "Name"))
        Assert.Equal(2, File.ReadAllLines(p).Count(Function(l) l.Contains("=")))
    End Sub
End Class
