''' <summary>
''' Makes a Security_ on the shipped settings, adds one user through T11_, logs in, reads the
''' options and prints a screen permission.
''' </summary>
Module Program
    Sub Main()
        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.ini")
        ' Both objects get the same INI path, so the rows written through t are the rows that sec
        ' reads.
        Dim t As New T11_("key", False, "", ini, False)
        Dim sec As New Security_("key", False, "", ini)

        ' Removing user 2 first lets the program run again on the same database.
        t.Exec_S("delete from secUsers where User_ID = 2; delete from secWebUsers where User_id = 2")
        ' The password is stored as EncryptStr gives it, and QuotedStr doubles any quote in that
        ' text.
        t.Exec_S("insert into secUsers (User_ID, User_name, User_pass, Parent_Id) values (2, 'clerk', " & t.QuotedStr(t.EncryptStr("s3cret")) & ", 1)")
        Dim id As Integer
        Console.WriteLine("Login clerk/s3cret: " & sec.Login_User("clerk", "s3cret", id) & " (user " & id & ")")
        Console.WriteLine("Login clerk/wrong: " & sec.Login_User("clerk", "wrong", id))

        sec.ReadOptions(0, 0)
        Console.WriteLine("Mail host option: " & sec.SetupData.Mail_Host & ", settings stored: " & t.DCount("Settings", ""))

        t.Exec_S("insert into secWebUsers (User_id, User_name, WFeatures) values (2, " & t.QuotedStr(t.EncryptStr("clerk")) & ", " & t.QuotedStr(t.EncryptStr("2,0,1")) & ")")
        sec.ResetUserFormSecurity(2, "")
        sec.UserFormSecurityUpdate(2, "CanDel", False)
        ' A Security_ made for a user reads that user's rights when it is built, so it has to come
        ' after the update above to see delete turned off.
        Dim user As New Security_(2, "key", False, "", ini)
        Console.WriteLine("Screen " & sec.GetFormName("Cust_List").Trim() & ": open " & user.CanUserDoOperation("Cust_List", "Open") &
                          ", delete " & user.CanUserDoOperation("Cust_List", "Delete"))
    End Sub
End Module
