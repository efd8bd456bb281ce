Imports System.IO
Imports RalvaFen.RalvaFen
Imports System.Management
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Data

Namespace RalvaFen
    ''' <summary>
    ''' Catalogues the program's screens, loads desktop and web users together with their per-screen
    ''' and general permission flags, checks logins, and reads and writes application settings.
    ''' Permissions are stored as comma-separated "1"/"0" strings that pass through T11.EncryptStr
    ''' and T11.DecryptStr and are read back token by token with T11.GetToken, in the fixed orders
    ''' that the methods here write. Both constructors create T11 and build the ScreenSec catalogue.
    ''' The second constructor also fills UserData, which CanUserDoOperation later checks.
    ''' SaveSetting and ReadSetting use tblSetting and adapterSett without loading them, so
    ''' ReadOptions or SaveSetupData must load the Settings table first.
    ''' </summary>
    Public Class Security_
        Inherits GenTypes

        Dim T11 As T11_
        Public RegRecordCount As Integer = 20
        ''' <summary>
        ''' Folder holding the entry assembly's file, taken once when the instance is created.
        ''' </summary>
        Public ProgPath As String = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)

        ''' <summary>
        ''' These flag values are distinct powers of two (1, 2, 4, 8, 16, 128), so they can be
        ''' combined into one mask with Or and tested with And. The values 32 and 64 are not
        ''' assigned here.
        ''' </summary>
        Public Add_edit_group As Integer = 1
        Public Delete_group As Integer = 2
        Public Add_edit_user As Integer = 4
        Public Delete_user As Integer = 8
        Public Edit_permissions As Integer = 16
        Public Log_in_user As Integer = 128
        ''' <summary>
        ''' Passed to T11.OpenRecordSet_ each time tblSetting is loaded. SaveSetting then calls
        ''' adapterSett.Update to write tblSetting's changes back.
        ''' </summary>
        Dim adapterSett As SqlClient.SqlDataAdapter
        Dim dbconn As SqlClient.SqlConnection
        ''' <summary>
        ''' Table name given to OpenRecordSet_ for the Settings data set.
        ''' </summary>
        Private tblname As String = "tblAppsett"

        ''' <summary>
        ''' In-memory copy of the Settings table. It is reloaded by ReadOptions and SaveSetupData,
        ''' and it is the only place SaveSetting and ReadSetting look.
        ''' </summary>
        Private tblSetting As DataTable
        Public secEmp_ As TSecEmp

        ''' <summary>
        ''' GetFormName reads this record's User_id to choose between Arabic and English screen
        ''' names.
        ''' </summary>
        Private secUser_ As TzSecUserInfo
        ''' <summary>
        ''' Filled by the constructor that takes a user id. CanUserDoOperation answers permission
        ''' checks from its ScreenSec array.
        ''' </summary>
        Public UserData As TzSecUserInfo
        ''' <summary>
        ''' Overwritten by every call to Login_User or WebLogin_User, so a failed attempt clears an
        ''' earlier successful one.
        ''' </summary>
        Public IsLogIn As Boolean = False

        ''' <summary>
        ''' Key handed to the T11_ constructor.
        ''' </summary>
        Public ky As String
        ''' <summary>
        ''' Copies all seven permission fields one by one. Because dest is ByRef, the copy lands in
        ''' the caller's array element or variable.
        ''' </summary>
        Sub CopySecUsersFormPreviliges(ByVal orgin As TzSecUsersFormPreviliges, ByRef dest As TzSecUsersFormPreviliges)
            dest.ScreenKey = orgin.ScreenKey
            dest.ScreenNameA = orgin.ScreenNameA
            dest.ScreenNameE = orgin.ScreenNameE
            dest.CanOperate = orgin.CanOperate
            dest.CanAdd = orgin.CanAdd
            dest.CanEdit = orgin.CanEdit
            dest.CanDel = orgin.CanDel
        End Sub
        ''' <summary>
        ''' Resizes the array to upper bound leng (leng + 1 elements) and keeps the existing
        ''' entries. For example, three entries with leng 3 give four elements, and index 3 is left
        ''' at its default.
        ''' </summary>
        Sub RedimSecUsersFormPreviliges(ByRef orgin() As TzSecUsersFormPreviliges, ByVal leng As Integer)
            Dim temp(leng) As TzSecUsersFormPreviliges
            Dim i As Integer
            For i = 0 To orgin.Length - 1
                CopySecUsersFormPreviliges(orgin(i), temp(i))
            Next i

            ' ReDim without Preserve discards the old contents, which is why the entries are first
            ' copied into temp and then copied back.
            ReDim orgin(leng)

            For i = 0 To temp.Length - 1
                CopySecUsersFormPreviliges(temp(i), orgin(i))
            Next i
            ReDim temp(0)
        End Sub
        ''' <summary>
        ''' Appends one screen at index Count with all four permissions granted. For example, with
        ''' two entries present the array is resized to upper bound 2 and the new screen goes in at
        ''' index 2.
        ''' </summary>
        Public Sub AddToScreenList(ByVal Key As String, ByVal ScrNameE As String, ByVal ScrNameA As String)
            Dim ncnt As Integer
            ncnt = ScreenSec.Count
            ' An empty catalogue, as left by ReDim(-1), gets a single slot. Otherwise the existing
            ' entries are kept while the array grows by one.
            If ScreenSec.Count = 0 Then
                ReDim ScreenSec(0)
            Else
                RedimSecUsersFormPreviliges(ScreenSec, ncnt)
            End If
            ScreenSec(ncnt).ScreenKey = Key
            ScreenSec(ncnt).ScreenNameE = ScrNameE
            ScreenSec(ncnt).ScreenNameA = ScrNameA
            ScreenSec(ncnt).CanAdd = True
            ScreenSec(ncnt).CanDel = True
            ScreenSec(ncnt).CanEdit = True
            ScreenSec(ncnt).CanOperate = True
        End Sub
        ''' <summary>
        ''' Rebuilds the catalogue from scratch. ReDim(-1) gives a zero-length array, so the first
        ''' AddToScreenList call takes its empty branch. The call order fixes each screen's index.
        ''' The keys are what the Sec_name rows in secwebUsersList are matched against and what
        ''' ResetUserFormSecurity writes.
        ''' </summary>
        Public Sub initScreenNames()
            ReDim ScreenSec(-1)
            AddToScreenList("Setup_Forms", "Setup List", "قوائم البرنامج")
            AddToScreenList("Branches_List", "Branches_List", "بيانات الفروع")
            AddToScreenList("Company_List", "Company_List", "بيانات الشركات")
            AddToScreenList("Branches_Allowed", "Branches allowed", "الفروع المتاحة لمستخدم ")


            AddToScreenList("Sponsors_Edit", "Sponsors_Edit", "Sponsors_Edit")
            AddToScreenList("OwnerList_Edit", "  Owner details", "  بيانات مالك")

            AddToScreenList("Cust_List", "  Customers list", "  قوائم العملاء")
            AddToScreenList("Drivers_List", "  Drivers list", "  قوائم السائقين")

            AddToScreenList("List_Maker", "  Vehicle Makers list", "  مصنعي السيارات")

            AddToScreenList("Setup_Models", "  Setup vehicles models", "  إعداد موديلات السيارات")
            AddToScreenList("List_VehicleType", "  Vehicle types", "  فئات السيارات")
            AddToScreenList("List_Cond", "  Vehicle conditions", "  حالة السيارة")
            AddToScreenList("Vehicle_List", "  Vehicles list", "  قوائم السيارات")
            AddToScreenList("Contract_Edit", "  Contract details", "  بيانات عقد إيجار")

            AddToScreenList("Contract_List", "  Rent contracts", "  عقود الإيجار")
            AddToScreenList("Check_in", "  Check-in", "  عودة سيارة")
            AddToScreenList("Contract_Extend", "  Extend rental", "   تمديد الإيجار")
            AddToScreenList("Change_Rent", "  Change vehicle", "  تغيير سيارة")

            AddToScreenList("Repairs_1", "  Maintenance and repairs", "  الصيانة والإصلاح")

            AddToScreenList("Mail_Sender", "Mail Sender ", "مرسل البريد")

            AddToScreenList("Rep_ExportToExcel", "Export Contracts To Excel", " تصدير عقود التأجير للإكسل")
            AddToScreenList("Car_Movements_List", "Car Movements List", "قائمة تحركات السيارات ")

            AddToScreenList("Trans_Credits", "  Credits advice", "  سند قبض")
            AddToScreenList("Trans_Debits", "  Debits advice", "  سند صرف")
            AddToScreenList("Trans_Settle", "  Settlement", "  حركة تسوية")
            AddToScreenList("Trans_Deposit", "  Cash deposit", "  إيداع بالصندوق")
            AddToScreenList("Trans_Draw", "  Cash draw", "  سحب من الصندوق")
            AddToScreenList("Cash_Book", "  Cash book", "  يومية الصندوق")
            AddToScreenList("Trans_List", "  Transactions", "  الحركات المالية")

            AddToScreenList("Group_User_Details", "User  details", "بيانات مستخدم")

            AddToScreenList("Setup_Options", "Setup options", "اعدادت عامة")
        End Sub


        ''' <summary>
        ''' Fetches the secUsers wFeatures value for the user and returns it through pFeatures after
        ''' DecryptStr. OverrideChildrenPremissions uses it when no features are supplied.
        ''' </summary>
        Public Sub GetUserMainPerm(ByVal pUser_Id As Integer, ByRef pFeatures As String)
            Dim zFeatures As String
            zFeatures = T11.Asstring(T11.DLookup("secUsers", "wFeatures", "(User_ID = " & T11.IntToStr(pUser_Id) & ")"))

            pFeatures = T11.DecryptStr(zFeatures)
        End Sub

        ''' <summary>
        ''' Builds a new record from the first secwebUsersList row for the user: its id, its name,
        ''' and the six general flags parsed by GetUserPremRecValues. When no row is found, the
        ''' function exits and returns the type's default value.
        ''' </summary>
        Public Function GetUserInfo(ByVal pUserID As Integer) As TzSecUserInfo

            Dim dT As DataTable
            Dim dR As DataRow
            Dim O As New TzSecUserInfo

            dT = T11.OpenRecordSet("Select * From secwebUsersList Where User_Id = " & T11.IntToStr(pUserID))

            If (Not dT Is Nothing) And dT.Rows.Count <= 0 Then Exit Function

            dR = dT.Rows(0)
            O.User_id = dR.Item("User_id")
            O.User_name = T11.DecryptStr(dR.Item("User_name"))

            GetUserPremRecValues(T11.DecryptStr(T11.Asstring(dR.Item("wFeatures"))), O)


            GetUserInfo = O
        End Function
        ''' <summary>
        ''' Fills R in two layers. The whole screen catalogue, with every permission granted, is
        ''' copied first. If a secWebUsers row exists, the user's fields and general flags are read
        ''' from it, and each stored secwebUsersList row then overwrites the matching screen's four
        ''' flags.
        ''' </summary>
        Public Sub GetUserInfo(ByVal pUserID As Integer, ByRef R As TzSecUserInfo)
            Dim i As Integer
            Dim dT As DataTable
            Dim dR As DataRow
            Dim sFeatures As String

            dT = T11.OpenRecordSet("Select * From secWebUsers Where User_Id = " & T11.IntToStr(pUserID))

            ' The upper bound is ScreenSec.Count, so R.ScreenSec has one slot beyond the
            ' catalogue. The copy loop leaves that slot at its default. For example, 31 screens
            ' give 32 elements and index 31 is blank.
            ReDim R.ScreenSec(ScreenSec.Count)
            ' Every screen starts from the catalogue defaults. A screen with no stored row
            ' therefore stays fully granted.
            For i = 0 To ScreenSec.Length - 1
                CopySecUsersFormPreviliges(ScreenSec(i), R.ScreenSec(i))
            Next i

            If (Not dT Is Nothing) And dT.Rows.Count > 0 Then
                dR = dT.Rows(0)
                R.User_id = T11.AsIntegerF(dR.Item("User_id"))
                R.User_name = T11.DecryptStr(T11.AsstringF(dR.Item("User_name")))
                ' The decrypted string is kept in R.Features and then parsed into the six general
                ' flags.
                R.Features = T11.DecryptStr(T11.Asstring((dR.Item("WFeatures"))))
                R.Expired = T11.AsBooleanF(dR.Item("Expired"))
                R.Expire_date = T11.AsIntegerF(dR.Item("Expire_date"))
                R.Expires = T11.AsBooleanF(dR.Item("Expires"))

                GetUserPremRecValues(R.Features, R)
                dT.Dispose()


                dT = T11.OpenRecordSet("Select * From [secwebUsersList] Where [User_id] = " & T11.IntToStr(R.User_id))
                If (Not dT Is Nothing) And dT.Rows.Count > 0 Then


                    For Each dR In dT.Rows
                        ' The screen name is matched case-insensitively through GetFormIndex. Rows
                        ' naming a screen that is not in the catalogue return -1 and are skipped.
                        i = GetFormIndex(R, T11.AsstringF(dR.Item("Sec_name")))

                        If i <> -1 Then
                            sFeatures = T11.DecryptStr(T11.AsstringF(dR.Item("wFeatures")))

                            R.ScreenSec(i).ScreenKey = dR.Item("Sec_name")
                            ' The four successive GetToken calls map to Operate, Add, Edit and
                            ' Delete, the same order that UserFormSecurityUpdate and
                            ' ResetUserFormSecurity write. Any token other than "0" counts as
                            ' granted.
                            R.ScreenSec(i).CanOperate = (T11.GetToken(sFeatures, ",") <> "0")
                            R.ScreenSec(i).CanAdd = (T11.GetToken(sFeatures, ",") <> "0")
                            R.ScreenSec(i).CanEdit = (T11.GetToken(sFeatures, ",") <> "0")
                            R.ScreenSec(i).CanDel = (T11.GetToken(sFeatures, ",") <> "0")
                        End If
                    Next dR
                    dT.Dispose()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Only secUsers rows with Parent_Id &gt; 0 are considered, and the name is matched as
        ''' given rather than in its EncryptStr form. The stored password is passed through
        ''' DecryptStr and compared with pPassword. puserID is reset to 0 first, and once a row is
        ''' found it is set from that row whether or not the password matched.
        ''' </summary>
        Public Function IsAccountValid(ByVal pUserName As String, _
                                        ByVal pPassword As String, _
                                        ByRef puserID As Integer) As Boolean
            Dim dT As DataTable
            Dim dR As DataRow
            Dim zpass As String
            puserID = 0
            dT = T11.OpenRecordSet("Select * From secUsers Where ( User_name = " & _
                                T11.QuotedStr(pUserName) & ") and (Parent_Id>0)")
            If dT Is Nothing Then
                Return False
            ElseIf dT.Rows.Count = 0 Then
                Return False
            End If

            dR = dT.Rows(0)
            zpass = T11.DecryptStr(dR.Item("User_pass"))
            IsAccountValid = zpass = pPassword
            puserID = T11.AsIntegerF(dR.Item("User_id"))
            dT.Dispose()
        End Function
        ''' <summary>
        ''' Delegates the check to IsAccountValid and records the outcome in IsLogIn. Both branches
        ''' of the If are empty.
        ''' </summary>
        Public Function Login_User(ByVal PUserName As String, ByVal pPassword As String, ByRef puserID As Integer) As Boolean
            Login_User = IsAccountValid(PUserName, pPassword, puserID)
            If Login_User Then

            Else

            End If
            IsLogIn = Login_User
        End Function

        ''' <summary>
        ''' Returns True when no secUsers row with a different User_ID uses the name. A user keeping
        ''' their own name passes, and a new user can pass an id that is not in use.
        ''' </summary>
        Public Function IsUserNameValid(ByVal pUser_Id As Integer, ByVal pUserName As String) As Boolean

            If T11.DCount("secUsers", "(User_ID<>" & _
                          T11.IntToStr(pUser_Id) & " )and ( User_name = " & _
                                T11.QuotedStr(pUserName) & ")") > 0 Then
                IsUserNameValid = False
            Else
                IsUserNameValid = True
            End If

        End Function

        ''' <summary>
        ''' Writes one permission string to every secUsers row whose parent_Id is pParent_Id.
        ''' Returns True only when the update runs without an exception.
        ''' </summary>
        Public Function OverrideChildrenPremissions(ByVal pParent_Id As Integer, _
                                                  ByVal pFeatures As String) As Boolean
            Dim con As SqlClient.SqlConnection = Nothing
            OverrideChildrenPremissions = False
            Try
                ' An empty or zero argument is replaced by the parent's own stored features, so
                ' the children inherit the parent's flags.
                If pFeatures = "" OrElse pFeatures = 0 Then Call GetUserMainPerm(pParent_Id, pFeatures)
                ' The encrypted text is placed inside a quoted SQL literal, so any single quote in
                ' it is doubled.
                T11.Excute_SQL(con, "update [secUsers] set [wFeatures]='" & Replace(T11.EncryptStr(pFeatures), "'", "''") & "' where parent_Id=" & T11.IntToStr(pParent_Id) & "  ")


                OverrideChildrenPremissions = True


            Catch ex As Exception
                ' Any failure is logged and the function keeps its initial False.
                T11.AddToLog(ex.Message, 0)
            End Try

        End Function

        ''' <summary>
        ''' Recursively lists a firm and all of its descendants as comma-separated ids, depth first.
        ''' For example, if firm 1 has children 2 and 3 and firm 2 has child 4, the result is
        ''' "1,2,4,3" as formatted by CurrToStr. A firm with no children returns just its own id.
        ''' This assumes the Parent_id links form a tree.
        ''' </summary>
        Public Function GetFirmFullchildCRI(ByVal Firm_id As Double) As String
            Dim dT As DataTable
            Dim emp As DataRow
            Dim sTmp As String
            GetFirmFullchildCRI = ""
            Try


                dT = T11.OpenRecordSet("Select * From Firms where  [Parent_id] = " & T11.CurrToStr(Firm_id))
                ' A failed query returns "" instead of the firm's own id.
                If dT Is Nothing Then
                    Exit Function
                End If
                GetFirmFullchildCRI = T11.CurrToStr(Firm_id)
                For Each emp In dT.Rows()
                    sTmp = GetFirmFullchildCRI(T11.AscurrencyF(emp.Item("Firm_id")))
                    If sTmp <> "" Then
                        GetFirmFullchildCRI = GetFirmFullchildCRI & "," & sTmp
                    End If
                Next emp
                dT.Dispose()


            Catch ex As Exception
                ' An exception at any level makes that level return "". The caller's sTmp check
                ' then leaves that branch out of its list.
                GetFirmFullchildCRI = ""
            End Try

        End Function
        ''' <summary>
        ''' Inserts or updates a single setting and pushes the whole tblSetting through
        ''' adapterSett.Update straight away. Rows are located by Setting_name alone. A new row gets
        ''' User_ID and Dept_ID 0 and an ID from T11.GetNextID. tblSetting and adapterSett must
        ''' already be loaded.
        ''' </summary>
        Public Sub SaveSetting(ByVal Setting_id As Integer, ByVal SettingName As String, ByVal Value As Object, Optional ByVal User_id As Integer = 0, _
                              Optional ByVal DeptID As Integer = 0)

            Dim rFound() As DataRow = Nothing
            Dim rr As DataRow = Nothing
            Dim NewRow As DataRow

            ' When the table is empty, Select is skipped and rr stays Nothing, so the setting is
            ' inserted.
            If tblSetting.Rows.Count > 0 Then
                rFound = tblSetting.Select("Setting_name='" & SettingName & "'")
                If rFound.Length > 0 Then
                    rr = rFound(0)
                Else : rr = Nothing
                End If
            End If
            If rr Is Nothing Then
                NewRow = tblSetting.NewRow
                NewRow.Item("Setting_value") = Value
                NewRow.Item("Setting_name") = SettingName
                NewRow.Item("Setting_id") = T11.GetNextID("Settings", "Setting_id", "")
                NewRow.Item("Dept_ID") = 0
                NewRow.Item("User_ID") = 0
                tblSetting.Rows.Add(NewRow)
                adapterSett.Update(tblSetting)
            Else
                rr.Item("Setting_value") = Value
                rr.Item("Setting_name") = SettingName
                adapterSett.Update(tblSetting)
            End If
        End Sub
        ''' <summary>
        ''' Returns the stored value as a string when the named setting exists. Otherwise it saves
        ''' PDefault under that name and returns the default. On first run this seeds the Settings
        ''' table with every default that ReadOptions asks for.
        ''' </summary>
        Public Function ReadSetting(ByVal Setting_id As Integer, _
                                    ByVal SettingName As String, _
                                   ByVal PDefault As Object, _
                                    Optional ByVal User_id As Integer = 0, _
                                     Optional ByVal DeptID As Integer = 0) As Object
            Dim ReadV As String = ""
            ' The assignment converts the default to a string. For example, 587 becomes "587" and
            ' False becomes "False", and that string is what is returned when the name is missing.
            ReadV = PDefault
            Dim rFound() As DataRow = Nothing

            If tblSetting.Rows.Count > 0 Then
                rFound = tblSetting.Select("Setting_name='" & SettingName & "'")
            End If

            ' Whether the table is empty or simply lacks the name, the default is saved. Both
            ' paths then fall through to the final Return.
            If tblSetting.Rows.Count > 0 Then
                If rFound.Length > 0 Then
                    Return rFound(0).Item("Setting_value").ToString
                Else : SaveSetting(Setting_id, SettingName, PDefault)
                End If
            Else
                SaveSetting(Setting_id, SettingName, PDefault)
            End If
            ' Only a default that converts to an empty string comes back as the original PDefault
            ' object. For example, the default 587 for a missing "Mail.Port" is inserted and
            ' returned as the string "587".
            If ReadV = "" Then Return PDefault Else Return ReadV
        End Function
        ''' <summary>
        ''' Reloads tblSetting, together with the adapter and connection passed to OpenRecordSet_,
        ''' before any ReadSetting call. It then fills SetupData field by field, inserting defaults
        ''' for any missing names.
        ''' </summary>
        Public Sub ReadOptions(ByVal User_id As Integer, ByVal DeptID As Integer)
            tblSetting = T11.OpenRecordSet_("Select * From Settings ", adapterSett, dbconn, tblname).Tables(0)


            SetupData.FirmInfo_Name = ReadSetting(100, "FirmInfo_Name", "اسم الشركة")
            SetupData.FirmInfo_Address = ReadSetting(101, "FirmInfo_Address", "عنوان الشركة")
            SetupData.FirmInfo_Phone = ReadSetting(102, "FirmInfo_Phone", "تليفون الشركة")
            SetupData.FirmInfo_Fax = ReadSetting(103, "FirmInfo_Fax", "فاكس الشركة")
            ' Rows are found by name, not by the Setting_id argument, so "CurBranch" reads its own
            ' row. The names used here must be identical to those in SaveSetupData.
            SetupData.CurBranch = ReadSetting(103, "CurBranch", 0, User_id)
            SetupData.DepartmantName = ReadSetting(105, "DepartmantName", "القسم", User_id, DeptID)
            SetupData.Audit_1_Cr_Footer1 = ReadSetting(106, "Audit_1_Cr_Footer1", "", User_id, DeptID)
            SetupData.Audit_1_Cr_Footer2 = ReadSetting(107, "Audit_1_Cr_Footer2", "", User_id, DeptID)
            SetupData.Audit_1_Cr_Footer3 = ReadSetting(108, "Audit_1_Cr_Footer3", "", User_id, DeptID)
            SetupData.Audit_1_Cr_Footer4 = ReadSetting(109, "Audit_1_Cr_Footer4", "", User_id, DeptID)
            SetupData.Audit_1_Cr_Footer5 = ReadSetting(110, "Audit_1_Cr_Footer5", "", User_id, DeptID)

            SetupData.Audit_2_Deb_Footer1 = ReadSetting(111, "Audit_2_Deb_Footer1", "", User_id, DeptID)
            SetupData.Audit_2_Deb_Footer2 = ReadSetting(112, "Audit_2_Deb_Footer2", "", User_id, DeptID)
            SetupData.Audit_2_Deb_Footer3 = ReadSetting(113, "Audit_2_Deb_Footer3", "", User_id, DeptID)
            SetupData.Audit_2_Deb_Footer4 = ReadSetting(114, "Audit_2_Deb_Footer4", "", User_id, DeptID)
            SetupData.Audit_2_Deb_Footer5 = ReadSetting(115, "Audit_2_Deb_Footer5", "", User_id, DeptID)

            SetupData.RentMaxDisc = ReadSetting(116, "RentMaxDisc", 0)
            SetupData.TimeAM_PM = ReadSetting(117, "TimeAM_PM", False, User_id, DeptID)
            SetupData.AutoMailSendLastDate = ReadSetting(118, "AutoMailSendLastDate", 0, , DeptID)
            SetupData.AllowMailSender = ReadSetting(119, "AllowMailSender", 0, , DeptID)
            ' The dotted names such as "Mail.SenderAdress" are the stored keys. The SetupData
            ' field names use underscores instead.
            SetupData.Mail_SenderAdress = ReadSetting(120, "Mail.SenderAdress", 0, , DeptID)
            SetupData.Mail_SenderPassword = ReadSetting(121, "Mail.SenderPassword", 0, , DeptID)
            SetupData.Mail_Host = ReadSetting(122, "Mail.Host", "smtp.gmail.com", , DeptID)
            SetupData.Mail_Port = ReadSetting(123, "Mail.Port", 587, , DeptID)
            SetupData.Mail_BCC = ReadSetting(124, "Mail.BCC", "", , DeptID)
            SetupData.Mail_CC = ReadSetting(125, "Mail.CC", "", , DeptID)
            SetupData.Mail_Automatic = ReadSetting(126, "Mail_Automatic", False, , DeptID)
            SetupData.Mail_sendTime = ReadSetting(127, "Mail_sendTime", "00:00", , DeptID)

            SetupData.LogoPath = ReadSetting(128, "LogoPath", "", , DeptID)
            SetupData.UseDayCheck = ReadSetting(129, "UseDayCheck", True)
            SetupData.Calc_After_DayEnd = ReadSetting(130, "Calc_After_DayEnd", 4)
            SetupData.UseWarning = ReadSetting(131, "UseWarning", True)
            SetupData.Warningdays = ReadSetting(132, "Warningdays", 4)

        End Sub
        ''' <summary>
        ''' Reloads tblSetting and writes every SetupData field back under the same names that
        ''' ReadOptions reads. Each SaveSetting call updates the database immediately. If one call
        ''' throws, the settings saved before it remain, the rest are skipped, and the message is
        ''' logged.
        ''' </summary>
        Public Sub SaveSetupData(ByVal User_id As Integer, ByVal DeptID As Integer)
            Try
                tblSetting = T11.OpenRecordSet_("Select * From Settings ", adapterSett, dbconn, tblname).Tables(0)

                SaveSetting(100, "FirmInfo_Name", SetupData.FirmInfo_Name)
                SaveSetting(101, "FirmInfo_Address", SetupData.FirmInfo_Address)
                SaveSetting(102, "FirmInfo_Phone", SetupData.FirmInfo_Phone)
                SaveSetting(103, "FirmInfo_Fax", SetupData.FirmInfo_Fax)
                SaveSetting(104, "CurBranch", SetupData.CurBranch, User_id, )
                SaveSetting(105, "DepartmantName", SetupData.DepartmantName, User_id, DeptID)
                SaveSetting(106, "Audit_1_Cr_Footer1", SetupData.Audit_1_Cr_Footer1, User_id, DeptID)
                SaveSetting(107, "Audit_1_Cr_Footer2", SetupData.Audit_1_Cr_Footer2, User_id, DeptID)
                SaveSetting(108, "Audit_1_Cr_Footer3", SetupData.Audit_1_Cr_Footer3, User_id, DeptID)
                SaveSetting(109, "Audit_1_Cr_Footer4", SetupData.Audit_1_Cr_Footer4, User_id, DeptID)
                SaveSetting(110, "Audit_1_Cr_Footer5", SetupData.Audit_1_Cr_Footer5, User_id, DeptID)

                SaveSetting(111, "Audit_2_Deb_Footer1", SetupData.Audit_2_Deb_Footer1, User_id, DeptID)
                SaveSetting(112, "Audit_2_Deb_Footer2", SetupData.Audit_2_Deb_Footer2, User_id, DeptID)
                SaveSetting(113, "Audit_2_Deb_Footer3", SetupData.Audit_2_Deb_Footer3, User_id, DeptID)
                SaveSetting(114, "Audit_2_Deb_Footer4", SetupData.Audit_2_Deb_Footer4, User_id, DeptID)
                SaveSetting(115, "Audit_2_Deb_Footer5", SetupData.Audit_2_Deb_Footer5, User_id, DeptID)

                SaveSetting(116, "RentMaxDisc", SetupData.RentMaxDisc, , DeptID)
                SaveSetting(117, "TimeAM_PM", SetupData.TimeAM_PM, User_id, DeptID)
                SaveSetting(118, "AutoMailSendLastDate", SetupData.AutoMailSendLastDate, , DeptID)

                SaveSetting(119, "AllowMailSender", SetupData.AllowMailSender, , DeptID)
                SaveSetting(120, "Mail.SenderAdress", SetupData.Mail_SenderAdress, , DeptID)
                SaveSetting(121, "Mail.SenderPassword", SetupData.Mail_SenderPassword, , DeptID)
                SaveSetting(122, "Mail.Host", SetupData.Mail_Host, , DeptID)
                SaveSetting(123, "Mail.Port", SetupData.Mail_Port, , DeptID)
                SaveSetting(124, "Mail.BCC", SetupData.Mail_BCC, , DeptID)
                SaveSetting(125, "Mail.CC", SetupData.Mail_CC, , DeptID)
                SaveSetting(126, "Mail_Automatic", SetupData.Mail_Automatic, , DeptID)
                SaveSetting(127, "Mail_sendTime", SetupData.Mail_sendTime, , DeptID)

                SaveSetting(128, "LogoPath", SetupData.LogoPath, , DeptID)
                SaveSetting(129, "UseDayCheck", SetupData.UseDayCheck)
                SaveSetting(130, "Calc_After_DayEnd", SetupData.Calc_After_DayEnd)
                SaveSetting(131, "UseWarning", SetupData.UseWarning)
                SaveSetting(132, "Warningdays", SetupData.Warningdays)

            Catch ex As Exception
                T11.AddToLog(ex.Message, 0)
            End Try


        End Sub
        ''' <summary>
        ''' Clears the structure and gives each of its eight arrays an upper bound of 4, that is,
        ''' five elements indexed 0 to 4.
        ''' </summary>
        Public Sub TDays_DurUse(ByRef Days_Dur As TDays_Dur)
            Days_Dur = Nothing
            ReDim Days_Dur.TStart(4)
            ReDim Days_Dur.TEnd(4)
            ReDim Days_Dur.TLate(4)
            ReDim Days_Dur.TEarly(4)
            ReDim Days_Dur.BeginIn(4)
            ReDim Days_Dur.EndIn(4)
            ReDim Days_Dur.BeginOut(4)
            ReDim Days_Dur.EndOut(4)
        End Sub

        ''' <summary>
        ''' Performs the same field-by-field copy as CopySecUsersFormPreviliges.
        ''' </summary>
        Sub CopyScreen_List(ByVal orgin As TzSecUsersFormPreviliges, ByRef dest As TzSecUsersFormPreviliges)
            dest.ScreenKey = orgin.ScreenKey
            dest.ScreenNameA = orgin.ScreenNameA
            dest.ScreenNameE = orgin.ScreenNameE
            dest.CanAdd = orgin.CanAdd
            dest.CanDel = orgin.CanDel
            dest.CanEdit = orgin.CanEdit
            dest.CanOperate = orgin.CanOperate
        End Sub
        ''' <summary>
        ''' Uses the same copy, ReDim and copy-back pattern as RedimSecUsersFormPreviliges, so the
        ''' array ends with upper bound leng and keeps its existing entries.
        ''' </summary>
        Sub RedimScreen_List(ByRef orgin() As TzSecUsersFormPreviliges, ByVal leng As Integer)
            Dim temp(leng) As TzSecUsersFormPreviliges
            Dim i As Integer
            For i = 0 To orgin.Length - 1
                CopyScreen_List(orgin(i), temp(i))
            Next i

            ReDim orgin(leng)

            For i = 0 To temp.Length - 1
                CopyScreen_List(temp(i), orgin(i))
            Next i
            ReDim temp(0)
        End Sub

        ''' <summary>
        ''' Scans the whole catalogue without stopping, so the last matching key wins. Returns ""
        ''' when the key is not present. The language is chosen by T11.IsArabic with secUser_'s
        ''' User_id.
        ''' </summary>
        Public Function GetFormName(ByVal ScreenKey As String) As String
            Dim i As Integer
            GetFormName = ""

            For i = 0 To ScreenSec.Count - 1
                If ScreenSec(i).ScreenKey = ScreenKey Then
                    If T11.IsArabic(secUser_.User_id) Then
                        GetFormName = ScreenSec(i).ScreenNameA
                    Else : GetFormName = ScreenSec(i).ScreenNameE
                    End If
                End If
            Next i
        End Function

        ''' <summary>
        ''' Returns the index of the first screen in R whose key matches case-insensitively, or -1
        ''' when none does.
        ''' </summary>
        Public Function GetFormIndex(ByVal R As TzSecUserInfo, _
                                      ByVal ScreenKey As String) As Integer
            Dim i As Integer
            GetFormIndex = -1
            For i = 0 To R.ScreenSec.Count - 1
                If T11.AsstringF(R.ScreenSec(i).ScreenKey).ToUpper = ScreenKey.ToUpper Then
                    GetFormIndex = i
                    Exit Function
                End If
            Next i
            Return -1
        End Function
        ''' <summary>
        ''' Compares FormName with = and Operation case-insensitively. "Open", "Add", "Edit" and
        ''' "Delete" return CanOperate, CanAdd, CanEdit and CanDel. A listed form with any other
        ''' operation returns False, and a form that is not listed returns True. A missing ScreenSec
        ''' returns False. For example, ("Cust_List", "edit") gives CanEdit, ("Cust_List", "Print")
        ''' gives False, and ("NoSuch", "Open") gives True.
        ''' </summary>
        Public Function CanUserDoOperation(ByVal FormName As String, _
                                       ByVal Operation As String) As Boolean
            Dim bOk As Boolean
            Dim i As Integer
            CanUserDoOperation = False
            bOk = False

            If UserData.ScreenSec Is Nothing Then Return False

            For i = 0 To UserData.ScreenSec.Count - 1
                If UserData.ScreenSec(i).ScreenKey = FormName Then
                    If Operation.ToUpper = "Open".ToUpper Then
                        Return UserData.ScreenSec(i).CanOperate
                    ElseIf Operation.ToUpper = "Add".ToUpper Then
                        Return UserData.ScreenSec(i).CanAdd
                    ElseIf Operation.ToUpper = "Edit".ToUpper Then
                        Return UserData.ScreenSec(i).CanEdit
                    ElseIf Operation.ToUpper = "Delete".ToUpper Then
                        Return UserData.ScreenSec(i).CanDel
                    Else
                        bOk = True
                    End If
                    Exit For
                End If
            Next i
            ' bOk is True only after a matched form with an unrecognised operation. In that case
            ' this branch is skipped and the initial False is returned.
            If Not bOk Then
                Return True
            End If
        End Function
        ''' <summary>
        ''' Reads six tokens into R.secUser in this order: AddGroup, DelGroup, AddUser, DelUser,
        ''' EditPerm, ViewUserLog. This is the same layout that GetUserPremMainValues writes. Any
        ''' token other than "0" counts as True.
        ''' </summary>
        Public Sub GetUserPremRecValues(ByVal sFeatures As String, ByRef R As TzSecUserInfo)

            Dim ss As String
            ss = sFeatures
            R.secUser.CanAddGroup = T11.GetToken(ss, ",") <> "0"
            R.secUser.CanDelGroup = T11.GetToken(ss, ",") <> "0"
            R.secUser.CanAddUser = T11.GetToken(ss, ",") <> "0"
            R.secUser.CanDelUser = T11.GetToken(ss, ",") <> "0"
            R.secUser.CanEditPerm = T11.GetToken(ss, ",") <> "0"
            R.secUser.CanViewUserLog = T11.GetToken(ss, ",") <> "0"

        End Sub
        ''' <summary>
        ''' Builds the six-flag string in the order that GetUserPremRecValues reads. For example,
        ''' all flags True except CanDelUser gives "1,1,1,0,1,1". No encryption is applied here.
        ''' </summary>
        Public Sub GetUserPremMainValues(ByVal R As TzSecUserInfo, ByRef sFeatures As String)
            Dim Ss As String = ""
            If R.secUser.CanAddGroup Then
                Ss = "1"
            Else : Ss = "0"
            End If
            If R.secUser.CanDelGroup Then
                Ss = Ss & ",1"
            Else : Ss = Ss & ",0"
            End If
            If R.secUser.CanAddUser Then
                Ss = Ss & ",1"
            Else : Ss = Ss & ",0"
            End If
            If R.secUser.CanDelUser Then
                Ss = Ss & ",1"
            Else : Ss = Ss & ",0"
            End If
            If R.secUser.CanEditPerm Then
                Ss = Ss & ",1"
            Else : Ss = Ss & ",0"
            End If
            If R.secUser.CanViewUserLog Then
                Ss = Ss & ",1"
            Else : Ss = Ss & ",0"
            End If

            sFeatures = Ss
        End Sub

        ''' <summary>
        ''' Deletes all of the user's per-screen rows and inserts one row for each catalogue screen
        ''' with "1,1,1,1" encrypted. After this, every screen is fully granted to the user. The
        ''' shared dbconn is closed at the end.
        ''' </summary>
        Public Sub ResetUserFormSecurity(ByVal pUser_Id As Integer, ByVal Features As String)

            T11.Excute_SQL(dbconn, "Delete From secwebUsersList where User_id=" & T11.IntToStr(pUser_Id))

            Dim adapterFC As SqlClient.SqlDataAdapter = Nothing
            Dim rDatasetFC As DataSet
            Dim R As DataRow
            Dim i As Integer

            rDatasetFC = T11.OpenRecordSet_("select * from [secwebUsersList]  Where User_ID=" & _
                                            T11.IntToStr(pUser_Id), adapterFC, dbconn, "dbSPerm")

            For i = 0 To ScreenSec.Length - 1
                R = rDatasetFC.Tables(0).NewRow
                R.Item("User_id") = pUser_Id
                ' The Update inside the loop writes each row before the next GetNextID call for
                ' this user.
                R.Item("Sec_ID") = T11.GetNextID("secwebUsersList", "Sec_ID", " [User_id] = " & _
                                                  T11.IntToStr(pUser_Id))
                R.Item("wFeatures") = T11.EncryptStr("1,1,1,1")
                R.Item("Sec_name") = ScreenSec(i).ScreenKey
                rDatasetFC.Tables(0).Rows.Add(R)
                adapterFC.Update(rDatasetFC, "dbSPerm")
            Next i

            rDatasetFC.Dispose()
            adapterFC.Dispose()
            dbconn.Close()

        End Sub

        ''' <summary>
        ''' Sets one permission across all of the user's screen rows while keeping the other three
        ''' flags. FieldName is matched case-insensitively against CanOperate, CanAdd, CanEdit and
        ''' CanDel. For example, a stored "1,0,1,1" with FieldName "canadd" and True becomes
        ''' "1,1,1,1". An unknown FieldName rewrites each row with its existing values normalised to
        ''' "1" or "0".
        ''' </summary>
        Public Sub UserFormSecurityUpdate(ByVal pUser_Id As Integer, ByVal FieldName As String, ByVal Value_ As Boolean)
            Dim adapterFC As SqlClient.SqlDataAdapter = Nothing
            Dim rDatasetFC As DataSet
            Dim R As DataRow
            Dim CanOperate As Boolean
            Dim CanAdd As Boolean
            Dim CanEdit As Boolean
            Dim CanDel As Boolean
            Dim Ss As String


            rDatasetFC = T11.OpenRecordSet_("select * from [secwebUsersList]  Where User_ID=" & _
                                             T11.IntToStr(pUser_Id), adapterFC, dbconn, "dbSPerm")

            For Each R In rDatasetFC.Tables(0).Rows
                Ss = T11.DecryptStr(T11.AsstringF(R.Item("wFeatures")))
                CanOperate = (T11.GetToken(Ss, ",") <> "0")
                CanAdd = (T11.GetToken(Ss, ",") <> "0")
                CanEdit = (T11.GetToken(Ss, ",") <> "0")
                CanDel = (T11.GetToken(Ss, ",") <> "0")
                If FieldName.ToUpper = "CanOperate".ToUpper Then CanOperate = Value_
                If FieldName.ToUpper = "CanAdd".ToUpper Then CanAdd = Value_
                If FieldName.ToUpper = "CanEdit".ToUpper Then CanEdit = Value_
                If FieldName.ToUpper = "CanDel".ToUpper Then CanDel = Value_

                If CanOperate Then Ss = "1" Else Ss = "0"
                If CanAdd Then Ss = Ss & ",1" Else Ss = Ss & ",0"
                If CanEdit Then Ss = Ss & ",1" Else Ss = Ss & ",0"
                If CanDel Then Ss = Ss & ",1" Else Ss = Ss & ",0"

                R.Item("wFeatures") = T11.EncryptStr(Ss)
                adapterFC.Update(rDatasetFC, "dbSPerm")
            Next R
            rDatasetFC.Dispose()
            adapterFC.Dispose()
            dbconn.Close()

        End Sub


        ''' <summary>
        ''' Looks up secWebUsers by the EncryptStr form of the name and compares the decrypted
        ''' password. WFeatures is read as "user id, admin, active". The account is accepted only if
        ''' the active token is not "0" and the first token equals the row's User_id. For example,
        ''' with User_id 7, "7,0,1" passes, while "7,1,0" and "5,1,1" fail.
        ''' </summary>
        Public Function IsWebAccountValid(ByVal pUserName As String, _
                                       ByVal pPassword As String, _
                                       ByRef puserID As Integer) As Boolean
            Dim dT As DataTable
            Dim dR As DataRow
            Dim zpass As String
            Dim iUser_id As Integer
            Dim sIsAdmin As String
            Dim Ss As String
            puserID = 0
            dT = T11.OpenRecordSet("Select * From secWebUsers Where ( User_name = " & _
                                   T11.QuotedStr(T11.EncryptStr(pUserName)) & ") ")

            If dT Is Nothing Then
                Return False
            ElseIf dT.Rows.Count = 0 Then
                Return False
            End If

            dR = dT.Rows(0)
            zpass = T11.DecryptStr(dR.Item("User_pass"))
            IsWebAccountValid = zpass = pPassword


            If IsWebAccountValid Then

                ' puserID is set as soon as the password matches, even if the active or user-id
                ' check rejects the account afterwards.
                puserID = T11.AsIntegerF(dR.Item("User_id"))

                Ss = T11.DecryptStr(T11.Asstring(dR.Item("WFeatures")))
                ' An empty flag string is treated as all zeros, so the account counts as inactive
                ' and is rejected.
                If Ss = "" Then Ss = "0,0,0,0"

                iUser_id = T11.AsIntegerF(T11.GetToken(Ss, ","))
                sIsAdmin = T11.GetToken(Ss, ",")

                IsWebAccountValid = (T11.GetToken(Ss, ",") <> "0")
                If IsWebAccountValid Then
                    IsWebAccountValid = (puserID = iUser_id)
                End If

            End If

            dT.Dispose()

        End Function


        ''' <summary>
        ''' Delegates the check to IsWebAccountValid and records the outcome in IsLogIn. Both
        ''' branches of the If are empty.
        ''' </summary>
        Public Function WebLogin_User(ByVal PUserName As String, ByVal pPassword As String, ByRef puserID As Integer) As Boolean

            WebLogin_User = IsWebAccountValid(PUserName, pPassword, puserID)
            If WebLogin_User Then

            Else

            End If
            IsLogIn = WebLogin_User
        End Function

        ''' <summary>
        ''' Same rule as IsUserNameValid, but applied to secWebUsers and comparing the name in its
        ''' EncryptStr form, which is how the web user names are looked up.
        ''' </summary>
        Public Function IsWebUserNameValid(ByVal pUser_Id As Integer, ByVal pUserName As String) As Boolean

            If T11.DCount("secWebUsers", "(User_ID<>" & _
                          T11.IntToStr(pUser_Id) & " )and ( User_name = " & _
                          T11.QuotedStr(T11.EncryptStr(pUserName)) & ")") > 0 Then
                IsWebUserNameValid = False
            Else
                IsWebUserNameValid = True
            End If

        End Function
        ''' <summary>
        ''' Resolves the user's id by the encrypted name and then fills R through GetWebUserInfo.
        ''' That call runs even when no id is found. Returns True only for an id greater than 0.
        ''' </summary>
        Public Function GetWebUserPermisstions(ByVal pUserName As String, ByRef R As TzSecUserInfo) As Boolean
            Dim iUser_Id As Integer
            iUser_Id = T11.AsIntegerF(T11.DLookup("secWebUsers", "User_ID", " ( User_name = " & _
                                             T11.QuotedStr(T11.EncryptStr(pUserName)) & ") "))
            Call GetWebUserInfo(iUser_Id, R)

            If iUser_Id > 0 Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Writes "id,admin,active" for the named user. For example, id 7, admin and active gives
        ''' "7,1,1". This is the layout that IsWebAccountValid and GetWebUserInfo read back.
        ''' </summary>
        Public Sub UpdateWebUserSecurity(ByVal pUserName As String, ByRef R As TzSecUserInfo)
            Dim Cmd As String
            Dim Ss As String = ""
            Ss = R.User_id.ToString
            Ss = Ss & T11.IIf(R.IsAdmin, ",1", ",0")
            Ss = Ss & T11.IIf(R.Is_Active, ",1", ",0")
            Cmd = ("Update [secWebUsers]  Set  [WFeatures]='" & _
                   T11.EncryptStr(Ss) & _
                   "'   where  [User_name]='" & _
                   T11.EncryptStr(pUserName) & "'")

            T11.Exec_S(Cmd)
        End Sub

        ''' <summary>
        ''' Copies the user's fields from the first secWebUsers row into R. When no row exists, R is
        ''' left untouched.
        ''' </summary>
        Public Sub GetWebUserInfo(ByVal pUserID As Integer, ByRef R As TzSecUserInfo)

            Dim dT As DataTable
            Dim dR As DataRow
            dT = T11.OpenRecordSet("Select * From secWebUsers Where secWebUsers.User_id = " & _
                                    T11.IntToStr(pUserID))

            If dT Is Nothing Then
                Exit Sub
            ElseIf dT.Rows.Count <= 0 Then
                Exit Sub
            End If

            dR = dT.Rows(0)
            R.User_id = T11.AsIntegerF(dR.Item("User_id"))
            R.User_name = T11.DecryptStr(T11.AsstringF(dR.Item("User_name")))
            R.User_Email = T11.DecryptStr(T11.AsstringF(dR.Item("Email")))
            R.PrimaryEmail = T11.DecryptStr(T11.AsstringF(dR.Item("PrimaryEmail")))
            R.SeconderyEmail = T11.DecryptStr(T11.AsstringF(dR.Item("SeconderyEmail")))
            R.Email2 = T11.DecryptStr(T11.AsstringF(dR.Item("Email2")))
            R.Email3 = T11.DecryptStr(T11.AsstringF(dR.Item("Email3")))
            R.Features = T11.DecryptStr(T11.Asstring(dR.Item("WFeatures")))
            R.Expired = T11.AsBooleanF(dR.Item("Expired"))
            R.Expire_date = T11.AsIntegerF(dR.Item("Expire_date"))
            R.Expires = T11.AsBooleanF(dR.Item("Expires"))
            Dim ss As String
            Dim ctrlval As String

            ss = R.Features
            ' An empty flag string defaults to zeros, so the user reads as neither admin nor
            ' active. The first token, the stored user id, is read into ctrlval, and the next two
            ' set IsAdmin and Is_Active.
            If ss = "" Then ss = "0,0,0,0,0,0,0"
            ctrlval = T11.GetToken(ss, ",")
            R.IsAdmin = (T11.GetToken(ss, ",") <> "0")
            R.Is_Active = (T11.GetToken(ss, ",") <> "0")

            dT.Dispose()
        End Sub
        ''' <summary>
        ''' Creates T11 from the key and connection arguments and builds the screen catalogue. It
        ''' loads no user.
        ''' </summary>
        Sub New(ByVal key_ As String, ByVal IsAcess_ As Boolean, ByVal AccessPassword_ As String, ByVal IniPath As String)
            ky = key_
            T11 = New T11_(ky, IsAcess_, AccessPassword_, IniPath, False)
            initScreenNames()
        End Sub
        ''' <summary>
        ''' initScreenNames must run before GetUserInfo, because GetUserInfo copies the catalogue
        ''' into UserData.ScreenSec before applying the stored permissions.
        ''' </summary>
        Sub New(ByVal PUserID As Integer, ByVal key_ As String, ByVal IsAcess_ As Boolean, ByVal AccessPassword_ As String, ByVal IniPath As String)
            ky = key_
            T11 = New T11_(ky, IsAcess_, AccessPassword_, IniPath, False)
            initScreenNames()
            GetUserInfo(PUserID, UserData)
        End Sub
    End Class

End Namespace
