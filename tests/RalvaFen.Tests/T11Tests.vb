''' <summary>The rules of T11_ that the three parts rest on.</summary>
Public Class T11Tests
    <Fact>
    Public Sub TextAndNumberRules()
        Dim t As New T11_("key", False, "", FreshIni("t11text"), False)
        Dim s As String = "1,0,,1"
        Assert.Equal("1", t.GetToken(s, ","))
        Assert.Equal("0", t.GetToken(s, ","))
        Assert.Equal("", t.GetToken(s, ","))
        Assert.Equal("1", t.GetToken(s, ","))
        Assert.Equal("", s)
        Assert.Equal("", t.GetToken(s, ","))
        Assert.Equal("07", t.Int2Str(7, 2))
        Assert.Equal("123", t.Int2Str(123, 2))
        Assert.Equal("'O''Brien'", t.QuotedStr("O'Brien"))
        Assert.Equal("''", t.QuotedStr(Nothing))
        Assert.Equal(0, t.AsIntegerF(DBNull.Value))
        Assert.Equal(0, t.AsIntegerF("abc"))
        Assert.Equal(42, t.AsIntegerF(" 42 "))
        Assert.Equal("", t.AsstringF(DBNull.Value))
        Assert.True(t.AsBooleanF("1"))
        Assert.False(t.AsBooleanF("no"))
        Assert.Equal(20240305, t.DateToInt(New DateTime(2024, 3, 5, 8, 7, 9)))
        Assert.Equal(80709, t.TimeToInts(New DateTime(2024, 3, 5, 8, 7, 9)))
        Assert.Equal("", t.EncryptStr(""))
        Assert.Equal("x", t.DecryptStr(t.EncryptStr("x")))
        Assert.Equal("2.5", t.CurrToStr(2.5D))
    End Sub

    <Fact>
    Public Sub QueriesOnTheOfficeDatabase()
        Dim ini As String = FreshIni("t11db")
        Dim t As New T11_("key", False, "", ini, False)
        Assert.Equal(1, t.GetNextID("Firms", "Firm_id", ""))
        Assert.Null(t.DLookup("Firms", "Firm_name", "Firm_id = 1"))
        Assert.True(t.Exec_S("insert into Firms values (4, 0, 'A'); insert into Firms values (9, 4, 'B')"))
        Assert.Equal(10, t.Get_Next_ID_S("Firms", "Firm_id", ""))
        Assert.Equal(5, t.GetNextID("Firms", "Firm_id", "Parent_id = 0"))
        Assert.Equal("B", t.DLookup("Firms", "Firm_name", "Firm_id = 9"))
        Assert.Equal(1, t.DCount("Firms", "Parent_id = 4"))

        Assert.True(t.Exec_S("insert into AttLog (ID, PIN, AttTime) values (1, '7', '2024-3-5 08:07:09')"))
        Dim dt As DataTable = t.OpenRecordSet("select AttTime, Year(AttTime) * 10000 + Month(AttTime) * 100 + Day(AttTime) from AttLog")
        Assert.Equal(New DateTime(2024, 3, 5, 8, 7, 9), dt.Rows(0)(0))
        Assert.Equal(20240305L, dt.Rows(0)(1))

        Assert.False(t.Exec_S("insert into NoSuchTable values (1)"))
        Assert.Null(t.OpenRecordSet("select * from NoSuchTable"))
        Assert.Contains("NoSuchTable", File.ReadAllText(t.LogFile))
        Assert.StartsWith("Provider=SQLOLEDB;", t.GetConnectionString())
        Assert.Contains("Initial Catalog=t11db", t.GetConnectionString())
    End Sub
End Class
