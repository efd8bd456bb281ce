' Declares the shared data shapes for a clock-in/clock-out attendance program. These are enums for
' device kinds and punch direction, and records for employees, punch transactions, shift timings,
' screen and user privileges, clock connection settings and mail settings. A single setup record
' nests the clock and mail records. Module-level fields keep the current setup and the screen
' lists in one place, so any code in the project can read them without passing them around. All
' records are structures, so assigning one copies its fields, but any array fields inside are
' still shared by reference.
Imports RalvaFen.RalvaFen
Imports System.Data.SqlClient
Module Intime_General

    ''' <summary>
    ''' A module field has one instance for the whole application. Since TSetupDataRec is a
    ''' structure, copying SetupData into a local gives a separate copy, and changes to that copy
    ''' never reach this shared value.
    ''' </summary>
    Public SetupData As TSetupDataRec
    ''' <summary>
    ''' Array fields start as Nothing until some code assigns or ReDims them, so readers must handle
    ''' an empty or unset list.
    ''' </summary>
    Public ScreenSec As TzSecUsersFormPreviliges()
    Public ScreenNames As TScreen_List()
    ''' <summary>
    ''' Private to this module, unlike the other shared fields, so code outside the module cannot
    ''' read it directly.
    ''' </summary>
    Private secEmp As TSecEmp


    ''' <summary>
    ''' Values start at 1, so 0 matches no named member. A new TMachineType variable defaults to 0
    ''' and therefore equals none of these kinds.
    ''' </summary>
    Public Enum TMachineType
        Acroprint = 1
        HandPunsh = 2
        IGuard_ = 3
        IDTI = 4
        VP_II_S = 5
        CZKem = 6
        BioStar = 7
        AMano = 8
        DuoPassM = 9
    End Enum
    ''' <summary>
    ''' Without explicit values this numbers CheckIn = 0, CheckOut = 1 and UnknownType = 2. A fresh
    ''' TEmp_Trans_Rec therefore reads as CheckIn, not UnknownType.
    ''' </summary>
    Public Enum TTrans_Type
        CheckIn
        CheckOut
        UnknownType
    End Enum
    ''' <summary>
    ''' Several date-like fields here, such as StopDate and Cont_Start_Date, are plain Integers
    ''' rather than Date values.
    ''' </summary>
    Public Structure TEmp_Rec
        Public Emp_id As Double
        Public EmpName As String
        Public FirmID As Integer
        Public FirmName As String
        Public Status As String
        Public StatusID As Integer
        Public Salary_id As Integer
        Public Salary As Integer
        Public Hour_Rate As Double
        Public StopDate As Integer
        Public Start_Year As Integer
        Public Start_Month As Integer
        Public Cont_Start_Date As Integer
        Public Vac_days As Integer
        Public Vac_taken As Integer
        Public Vac_total As Integer
        Public Months_Count As Integer
        Public Days_Count As Integer
        Public Form_id As Integer
        Public Job_id As Integer
        Public Period As Integer
        Public Auto_Renew As Boolean
        Public Severance_id As Integer
        Public Month_inc As Boolean
        Public Vac_strict As Boolean
        Public Vac_stack As Boolean
    End Structure

    ''' <summary>
    ''' Carries each punch in several forms at once: Trans_Date and Trans_Time as Integers,
    ''' pDatetime as a Date, and strTrans_Date and strTrans_Time as text. Nothing in this structure
    ''' keeps those forms in agreement.
    ''' </summary>
    Public Structure TEmp_Trans_Rec
        Public Emp_id As Double
        Public Badge As String
        Public SerialAmano_id As Double
        Public Emp_name As String
        Public Trans_Date As Integer
        Public pDatetime As Date
        Public Trans_Time As Integer
        Public Trans_type As TTrans_Type
        Public EmpPhoto As String
        Public Clock_id As Integer
        Public Firm_Id As Integer
        Public OverLap As Boolean
        Public FirmName As String
        Public ClockName As String
        Public strTrans_Date As String
        Public strTrans_Time As String
    End Structure

    ''' <summary>
    ''' Holds up to four start/end/late/early slots per shift. Note that the fourth end slot is
    ''' named nEndDim_4 rather than nEnd_4, so code addressing slots by name must use that exact
    ''' field.
    ''' </summary>
    Public Structure TTimes_B
        Public Dur_id As Integer
        Public Day_id As Integer
        Public Is_Vac As Boolean
        Public nStart_1 As Integer
        Public nStart_2 As Integer
        Public nStart_3 As Integer
        Public nStart_4 As Integer  'used While Di=10

        Public nEnd_1 As Integer
        Public nEnd_2 As Integer
        Public nEnd_3 As Integer
        Public nEndDim_4 As Integer  'used While Di=10
        Public Late_1 As Integer
        Public Late_2 As Integer
        Public Late_3 As Integer  'used While Di=10
        Public Late_4 As Integer
        Public Total_duty As Integer

        Public Early_1 As Integer
        Public Early_2 As Integer
        Public Early_3 As Integer  'used While Di=10
        Public Early_4 As Integer
        Public OpenShift As Boolean

        Public IS_OverLap As Boolean
        Public Next_Day_nEnd As Integer
    End Structure

    ''' <summary>
    ''' The array fields are Nothing in a new TDays_Dur and must be sized before use. Copying this
    ''' structure copies only the array references, so both copies then edit the same arrays.
    ''' </summary>
    Public Structure TDays_Dur
        Public Dur_ID As Integer
        Public Is_Vac As Boolean
        Public Total_duty As Integer
        Public TStart() As Integer
        Public TEnd() As Integer
        Public TLate() As Integer
        Public TEarly() As Integer
        Public BeginIn() As Integer
        Public EndIn() As Integer
        Public BeginOut() As Integer
        Public EndOut() As Integer
    End Structure

    ''' <summary>
    ''' Every flag defaults to False, so a newly declared record grants none of these rights until
    ''' they are set.
    ''' </summary>
    Public Structure TzSecUsersPreviliges
        Public CanAddGroup As Boolean
        Public CanDelGroup As Boolean
        Public CanAddUser As Boolean
        Public CanDelUser As Boolean
        Public CanEditPerm As Boolean
        Public CanViewUserLog As Boolean
    End Structure

    ''' <summary>
    ''' Booleans default to False, so a new entry denies operate, add, edit and delete until they
    ''' are filled in.
    ''' </summary>
    Public Structure TzSecUsersFormPreviliges
        Public ScreenKey As String
        Public ScreenNameA As String
        Public ScreenNameE As String
        Public CanOperate As Boolean
        Public CanAdd As Boolean
        Public CanEdit As Boolean
        Public CanDel As Boolean
    End Structure

    ''' <summary>
    ''' secUser is a nested structure, so reading it into a variable yields a copy, and edits to
    ''' that copy do not change this record.
    ''' </summary>
    Public Structure TzSecUserInfo
        Public User_id As Integer
        Public User_name As String
        Public Parent_ID As Integer
        Public secUser As TzSecUsersPreviliges
    End Structure

    Public Structure TScreen_List
        Public Key As String
        Public ScreenNameE As String
        Public ScreenNameA As String
    End Structure

    Public Structure TSecEmp
        Public ISManager As Boolean
        Public ManagedGroupID As Integer
        Public Manage_Dept_ID As Double
        Public Emp_ID As Double
        Public DeptCRI As String
    End Structure

    ''' <summary>
    ''' Trans_type here is an Integer, unlike the TTrans_Type enum in TEmp_Trans_Rec, so moving a
    ''' value between the two records needs a conversion.
    ''' </summary>
    Public Structure TransRec 'St Structure TP
        Public pDatetime As Date
        Public Emp_ID As Double
        Public Emp_name As String 'IDStr 
        Public Firm_id As Integer
        Public Trans_type As Integer 'Site

        Public Device_id As Integer
    End Structure
#Region "Setup"
    Public Structure TClock1
        Public LinkType As Integer
        Public CommPort As Integer
        Public BaudRate As Integer
        Public Terminal As String
        Public DialMode As Integer
        Public Phone As String
        Public ModemInitStr As String
        Public TimeOut As Integer
        Public TcpAddress As String
        Public TcpPort As Integer

    End Structure

    ''' <summary>
    ''' TClock2 and TClock5 have identical fields but are distinct types, so one cannot be assigned
    ''' to the other directly.
    ''' </summary>
    Public Structure TClock2
        Public Code_in As String
        Public Code_out As String
    End Structure

    Public Structure TClock3
        Public UserName As String
        Public Password As String
    End Structure

    ''' <summary>
    ''' Holds the connection fields of TClock1 together with the login fields of TClock3. Nothing
    ''' here converts between these types, so filling it from them means copying field by field.
    ''' </summary>
    Public Structure TClock4
        Public LinkType As Integer
        Public CommPort As Integer
        Public BaudRate As Integer
        Public Terminal As String
        Public DialMode As Integer
        Public Phone As String
        Public ModemInitStr As String
        Public TimeOut As Integer
        Public TcpAddress As String
        Public TcpPort As Integer
        Public UserName As String
        Public Password As String
    End Structure

    Public Structure TClock5
        Public Code_in As String
        Public Code_out As String
    End Structure

    ''' <summary>
    ''' Has the same fields as TClock4 plus Clock_id, which ties one settings set to a specific
    ''' clock.
    ''' </summary>
    Public Structure TClock_Setting
        Public LinkType As Integer
        Public CommPort As Integer
        Public BaudRate As Integer
        Public Terminal As String
        Public DialMode As Integer
        Public Phone As String
        Public ModemInitStr As String
        Public TimeOut As Integer
        Public TcpAddress As String
        Public TcpPort As Integer
        Public UserName As String
        Public Password As String
        Public Clock_id As Integer
    End Structure
    ''' <summary>
    ''' sendTime is kept as text rather than a Date, so any code comparing it with the current time
    ''' must parse it first.
    ''' </summary>
    Public Structure TMail
        Public SenderAdress As String
        Public SenderPassword As String
        Public Host As String
        Public Port As Integer
        Public BCC As String
        Public AbsenceDay As Integer ' day number after firing sms 
        Public CC As String
        Public Automatic As Boolean ' do automatic sending sms
        Public sendTime As String ' the time of sending sms
        Public SendAutoToManager As Boolean
        Public DayNumber As Integer
        Public SendPrevMonthReport As Boolean
        Public IsSentEmail As Boolean
    End Structure
    ''' <summary>
    ''' Because SetupData is a field and not a property, nested members can be assigned in place,
    ''' for example SetupData.Mail.Port = 25. Through a property, the same assignment would only
    ''' change a temporary copy and would not compile.
    ''' </summary>
    Public Structure TSetupDataRec
        Public FirmInfo_Name As String
        Public FirmInfo_Address As String
        Public FirmInfo_Phone As String
        Public FirmInfo_Fax As String

        Public DepartmantName As String
        Public PhotosPath As String
        Public LogoPath As String
        Public FooterText As String

        Public BadgeDigits As Integer
        Public MaxBadgeDigits As Integer

        Public BadgeOffset As Integer
        Public BadgeSeq As Integer
        Public BadgeSeqStart As String
        Public AlphaNumericBabge As Boolean

        Public IgnoreTransbef As Boolean
        Public IgnoreTransbefTime As String
        Public LeaveEarly As Boolean
        Public OverTimeUnit As Integer
        Public OverTimeScale As Double
        Public HOverTimeScale As Double


        Public DateFormat As String
        Public DateSeparator As String
        Public TimeAM_PM As Boolean


        Public GRowCount As Integer
        Public AutoPoll As Boolean
        Public AutPDays As String
        Public AutoPExecT As String
        Public AutoPExecM As Integer
        ''' <summary>
        ''' Last-run dates are stored as Doubles rather than Date values, as is AutoMailSendLastDate
        ''' below.
        ''' </summary>
        Public AutoPollLastDate As Double
        Public IgnoreEarlyTime As Boolean
        Public ClockReset As Boolean
        Public UseSerialAmano As Boolean
        Public UseBeginEndShifts As Boolean
        Public TimeGap As Integer
        Public SecondTransCheckOut As Boolean
        Public AllowMailSender As Boolean
        Public AutoMailSendLastDate As Double
        Public Mail As TMail
        Public Clock1 As TClock1
        Public Clock2 As TClock2

        Public Clock3 As TClock3
        Public Clock4 As TClock4
        Public Clock5 As TClock5
        Public LinkToPayroll As Boolean
        Public PayrollPath As String
        ''' <summary>
        ''' One declaration creates two separate String fields, Trans_10_id and Trans_11_id.
        ''' </summary>
        Public Trans_10_id, Trans_11_id As String
        Public ExcludeWeekEndFromEmpVac As Boolean
        Public CalcAfterPermitionTime As Boolean
        Public UseHijri As Boolean
        Public KeepTransFile As Boolean
    End Structure
#End Region
End Module
