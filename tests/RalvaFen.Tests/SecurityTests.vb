Imports System.Globalization
Imports System.Threading

''' <summary>Security_ through its own T11_ on a database of the stand-in for SQL Server.</summary>
Public Class SecurityTests
    ''' <summary>
    ''' Seed gives each test its own INI and database through FreshIni and hands t back ByRef for
    ''' direct SQL. It adds boss (user 1, Parent_Id 0, all six main features on) and clerk (user 2,
    ''' a child of 1).
    ''' </summary>
    Private Function Seed(ByVal name As String, ByRef t As T11_) As String
        Dim ini As String = FreshIni(name)
        t = New T11_("key", False, "", ini, False)
        ' Both inserts go in one Exec_S call, which returns False on any error, so a failed seed
        ' stops the test here.
        Assert.True(t.Exec_S("insert into secUsers (User_ID, User_name, User_pass, Parent_Id, wFeatures) values (1, 'boss', " & t.QuotedStr(t.EncryptStr("b")) & ", 0, " & t.QuotedStr(t.EncryptStr("1,1,1,1,1,1")) & ");" &
                             "insert into secUsers (User_ID, User_name, User_pass, Parent_Id) values (2, 'clerk', " & t.QuotedStr(t.EncryptStr("s3cret")) & ", 1)"))
        Return ini
    End Function

    Private Sub AddWebUser(ByVal t As T11_, ByVal id As Integer, ByVal name As String, ByVal features As String)
        ' Name, password, features and email are stored encrypted, while Expire_date is a plain
        ' number in the Y*10000+M*100+D form of DateToInt.
        Assert.True(t.Exec_S("insert into secWebUsers (User_id, User_name, User_pass, WFeatures, Email, Expired, Expire_date, Expires) values (" &
                             id & ", " & t.QuotedStr(t.EncryptStr(name)) & ", " & t.QuotedStr(t.EncryptStr("pw")) & ", " & t.QuotedStr(t.EncryptStr(features)) & ", " & t.QuotedStr(t.EncryptStr(name & "@example.com")) & ", 0, 20301231, 1)"))
    End Sub

    <Fact>
    Public Sub LoginUserChecksTheChildUsersPassword()
        Dim t As T11_ = Nothing
        Dim s As New Security_("key", False, "", Seed("login", t))
        Dim id As Integer
        Assert.True(s.Login_User("clerk", "s3cret", id))
        Assert.Equal(2, id)
        Assert.True(s.IsLogIn)
        ' A failed login clears IsLogIn, which the login just before had set.
        Assert.False(s.Login_User("clerk", "wrong", id))
        Assert.False(s.IsLogIn)
        Assert.False(s.Login_User("boss", "b", id))   ' a parent user is not a child account
        Assert.False(s.Login_User("nobody", "b", id))
    End Sub

    <Fact>
    Public Sub WebLoginNeedsAnActiveUserOfItsOwnId()
        Dim t As T11_ = Nothing
        Dim s As New Security_("key", False, "", Seed("weblogin", t))
        AddWebUser(t, 5, "web", "5,1,1")
        ' idle carries its own id but only zeros after it, and other lists id 8 on row 7, so both
        ' must be refused even with the right password.
        AddWebUser(t, 6, "idle", "6,0,0")
        AddWebUser(t, 7, "other", "8,0,1")
        Dim id As Integer
        Assert.True(s.WebLogin_User("web", "pw", id))
        Assert.Equal(5, id)
        Assert.True(s.IsLogIn)
        Assert.False(s.WebLogin_User("web", "bad", id))
        Assert.False(s.WebLogin_User("idle", "pw", id))
        Assert.False(s.WebLogin_User("other", "pw", id))
        Assert.False(s.IsLogIn)
    End Sub

    <Fact>
    Public Sub NewSecurityForAUserReadsItsScreenRights()
        Dim t As T11_ = Nothing
        Dim ini As String = Seed("userdata", t)
        AddWebUser(t, 5, "web", "5,0,1")
        ' The four flags of this screen row are read below in the order Open, Add, Edit, Delete,
        ' so 1,0,1,0 allows only Open and Edit.
        Assert.True(t.Exec_S("insert into secwebUsersList (User_id, Sec_ID, Sec_name, wFeatures) values (5, 1, 'Cust_List', " & t.QuotedStr(t.EncryptStr("1,0,1,0")) & ")"))
        Dim s As New Security_(5, "key", False, "", ini)
        Assert.Equal(5, s.UserData.User_id)
        Assert.Equal("web", s.UserData.User_name)
        Assert.True(s.UserData.Expires)
        Assert.Equal(20301231, s.UserData.Expire_date)
        Assert.True(s.UserData.secUser.CanAddGroup)
        Assert.False(s.UserData.secUser.CanDelGroup)
        ' GetUserInfo reads the user again and must agree with the UserData that the constructor
        ' built.
        Assert.False(s.GetUserInfo(5).secUser.CanDelGroup)
        Assert.True(s.CanUserDoOperation("Cust_List", "Open"))
        Assert.False(s.CanUserDoOperation("Cust_List", "Add"))
        Assert.True(s.CanUserDoOperation("Cust_List", "edit"))
        Assert.False(s.CanUserDoOperation("Cust_List", "Delete"))
        Assert.True(s.CanUserDoOperation("Vehicle_List", "Delete"))   ' no row: the defaults allow
        Assert.True(s.CanUserDoOperation("Unknown_Screen", "Add"))
    End Sub

    <Fact>
    Public Sub ResetThenUpdateFormSecurity()
        Dim t As T11_ = Nothing
        Dim s As New Security_("key", False, "", Seed("formsec", t))
        ' Reset writes one row per ScreenSec entry for user 7, numbered 1 to Length, each with all
        ' four flags on.
        s.ResetUserFormSecurity(7, "")
        Dim rows As DataTable = t.OpenRecordSet("select * from secwebUsersList where User_id = 7 order by Sec_ID")
        Assert.Equal(s.ScreenSec.Length, rows.Rows.Count)
        Assert.Equal(s.ScreenSec.Length, t.AsIntegerF(rows.Rows(rows.Rows.Count - 1)("Sec_ID")))
        Assert.Equal("1,1,1,1", t.DecryptStr(rows.Rows(0)("wFeatures")))
        ' A second reset keeps the count at ScreenSec.Length, so it replaces the rows instead of
        ' adding more.
        s.ResetUserFormSecurity(7, "")
        Assert.Equal(s.ScreenSec.Length, t.DCount("secwebUsersList", "User_id = 7"))

        ' Field names match regardless of case, and turning CanAdd and CanDel off clears the
        ' second and fourth flag on every row, so 1,1,1,1 becomes 1,0,1,0.
        s.UserFormSecurityUpdate(7, "CanAdd", False)
        s.UserFormSecurityUpdate(7, "candel", False)
        For Each r As DataRow In t.OpenRecordSet("select * from secwebUsersList where User_id = 7").Rows
            Assert.Equal("1,0,1,0", t.DecryptStr(r("wFeatures")))
        Next
    End Sub

    <Fact>
    Public Sub OptionsAreStoredOnceThenReadBackAsSaved()
        Dim t As T11_ = Nothing
        Dim ini As String = Seed("options", t)
        Dim s As New Security_("key", False, "", ini)
        ' The first ReadOptions on an empty Settings table stores the defaults, more than 20 rows,
        ' and a later read, even with other arguments, adds none.
        s.ReadOptions(5, 0)
        Assert.Equal("smtp.gmail.com", s.SetupData.Mail_Host)
        Assert.Equal("", s.SetupData.Audit_2_Deb_Footer5)
        Assert.Equal(587, s.SetupData.Mail_Port)
        Dim stored As Integer = t.DCount("Settings", "")
        Assert.True(stored > 20)
        s.ReadOptions(0, 0)
        Assert.Equal(stored, t.DCount("Settings", ""))

        s.SetupData.CurBranch = 3
        s.SetupData.TimeAM_PM = True
        s.SetupData.Mail_Host = "mail.local"
        ' Saving updates the rows in place: a new Security_ reads back an integer, a boolean and a
        ' text value, and the row count stays the same.
        s.SaveSetupData(0, 0)
        Dim again As New Security_("key", False, "", ini)
        again.ReadOptions(0, 0)
        Assert.Equal(3, again.SetupData.CurBranch)
        Assert.True(again.SetupData.TimeAM_PM)
        Assert.Equal("mail.local", again.SetupData.Mail_Host)
        Assert.Equal(stored, t.DCount("Settings", ""))
    End Sub

    <Fact>
    Public Sub UserNamesPermissionsFirmsAndScreens()
        Dim t As T11_ = Nothing
        Dim ini As String = Seed("misc", t)
        Dim s As New Security_("key", False, "", ini)
        ' A name is valid for an id unless another user already has it, so clerk, which is user
        ' 2's, may not be taken by user 1.
        Assert.False(s.IsUserNameValid(1, "clerk"))
        Assert.True(s.IsUserNameValid(2, "clerk"))
        Assert.True(s.IsUserNameValid(1, "new"))

        AddWebUser(t, 9, "webclerk", "9,0,1")
        Assert.False(s.IsWebUserNameValid(3, "webclerk"))
        Assert.True(s.IsWebUserNameValid(9, "webclerk"))
        Dim r As New GenTypes.TzSecUserInfo With {.User_id = 9, .IsAdmin = True, .Is_Active = False}
        ' The row is found by name, and reading it back gives the saved flags and decrypts the
        ' email that AddWebUser stored; an unknown name returns False.
        s.UpdateWebUserSecurity("webclerk", r)
        Dim back As New GenTypes.TzSecUserInfo
        Assert.True(s.GetWebUserPermisstions("webclerk", back))
        Assert.Equal(9, back.User_id)
        Assert.True(back.IsAdmin)
        Assert.False(back.Is_Active)
        Assert.Equal("webclerk@example.com", back.User_Email)
        Assert.False(s.GetWebUserPermisstions("nobody", back))

        ' The list goes to clerk, boss's child, and an empty list leaves clerk with 1,1,1,1,1,1,
        ' the boss's own features.
        Assert.True(s.OverrideChildrenPremissions(1, "1,0,1,0,1,1"))
        Dim childFeatures As String = ""
        s.GetUserMainPerm(2, childFeatures)
        Assert.Equal("1,0,1,0,1,1", childFeatures)
        Assert.True(s.OverrideChildrenPremissions(1, ""))
        s.GetUserMainPerm(2, childFeatures)
        Assert.Equal("1,1,1,1,1,1", childFeatures)

        Assert.True(t.Exec_S("insert into Firms values (1, 0, 'Head'); insert into Firms values (2, 1, 'North');" &
                             "insert into Firms values (3, 2, 'Depot'); insert into Firms values (4, 1, 'South')"))
        ' A firm's list holds the firm itself and every firm below it at any depth: 3 is reached
        ' from 1 through 2, and leaf 4 gives only itself.
        Assert.Equal("1,2,3,4", s.GetFirmFullchildCRI(1))
        Assert.Equal("2,3", s.GetFirmFullchildCRI(2))
        Assert.Equal("4", s.GetFirmFullchildCRI(4))

        ' The UI culture is saved and restored in Finally because GetFormName chooses the language
        ' from it, and the names come back with two leading spaces.
        Dim ui As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Assert.Equal("  Customers list", s.GetFormName("Cust_List"))
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("ar-SA")
            Assert.Equal("  قوائم العملاء", s.GetFormName("Cust_List"))
        Finally
            Thread.CurrentThread.CurrentUICulture = ui
        End Try
        Dim user As New GenTypes.TzSecUserInfo With {.ScreenSec = s.ScreenSec}
        ' The name matches regardless of case, and a name not in ScreenSec gives -1.
        Assert.Equal(6, s.GetFormIndex(user, "cust_list"))
        Assert.Equal(-1, s.GetFormIndex(user, "none"))

        Dim perm As New GenTypes.TzSecUserInfo
        perm.secUser.CanAddGroup = True
        perm.secUser.CanAddUser = True
        perm.secUser.CanViewUserLog = True
        Dim features As String = ""
        ' With three of the six flags set the list is 1,0,1,0,0,1, so they sit at positions one,
        ' three and six, and GetUserPremRecValues parses it back to equal flags.
        s.GetUserPremMainValues(perm, features)
        Assert.Equal("1,0,1,0,0,1", features)
        Dim read As New GenTypes.TzSecUserInfo
        s.GetUserPremRecValues(features, read)
        Assert.Equal(perm.secUser, read.secUser)
    End Sub
End Class
