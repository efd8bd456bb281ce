' Declares the shared record types that the rest of the program fills and passes around. GenTypes
' nests structures and enums for employees, attendance transactions, shift timing, clock
' connection settings, mail, exam events, setup data and user permissions, and holds three
' instance fields built from them. GlobalModule holds the application version and paired message
' texts. Neither class has methods, so all behaviour comes from the code that populates and reads
' these values.
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Namespace RalvaFen
Public Class GenTypes

    ''' <summary>
    ''' Because secEmp and SetupData are structure fields, code can set their members directly
    ''' through a GenTypes instance. Copying either one to a local variable gives an independent
    ''' copy whose changes do not flow back.
    ''' </summary>
    Public secEmp As TSecEmp
    Public SetupData As TSetupDataRec
    ''' <summary>
    ''' This array is Nothing until it is assigned or ReDim'd, so callers must check it before
    ''' taking its length or indexing it. It is separate from the ScreenSec array inside
    ''' TzSecUserInfo.
    ''' </summary>
    Public ScreenSec() As TzSecUsersFormPreviliges
    ''' <summary>
    ''' The ID fields are Double, which matches Emp_id in the employee and transaction records, so
    ''' comparisons across these records need no conversion.
    ''' </summary>
    Structure TSecEmp
        Dim ISManager As Boolean
        Dim ManagedGroupID As Integer
        Dim Manage_Dept_ID As Double
        Dim Emp_ID As Double
        Dim DeptCRI As String
    End Structure
    ''' <summary>
    ''' The values are explicit and start at 1, so an uninitialized TMachineType holds 0, which
    ''' names no member. If these numbers are stored elsewhere, renumbering them changes what the
    ''' stored values mean.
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
    ''' Dates and start periods here are Integer fields rather than DateTime, so their encoding is
    ''' set by whatever code fills the record. Vac_days, Vac_taken and Vac_total are independent
    ''' fields, and nothing here keeps them consistent.
    ''' </summary>
    Structure TEmp_Rec
        Dim Emp_id As Double
        Dim EmpName As String
        Dim FirmID As Integer
        Dim FirmName As String
        Dim Status As String
        Dim StatusID As Integer
        Dim Salary_id As Integer
        Dim Salary As Integer
        Dim Hour_Rate As Double
        Dim StopDate As Integer
        Dim Start_Year As Integer
        Dim Start_Month As Integer
        Dim Cont_Start_Date As Integer
        Dim Vac_days As Integer
        Dim Vac_taken As Integer
        Dim Vac_total As Integer
        Dim Months_Count As Integer
        Dim Days_Count As Integer
        Dim Form_id As Integer
        Dim Job_id As Integer
        Dim Period As Integer
        Dim Auto_Renew As Boolean
        Dim Severance_id As Integer
        Dim Month_inc As Boolean
        Dim Vac_strict As Boolean
        Dim Vac_stack As Boolean
    End Structure
    ''' <summary>
    ''' A default value of 0 matches none of these members. TransRec stores its transaction type as
    ''' a plain Integer, so converting between the two needs an explicit cast.
    ''' </summary>
    Enum TTrans_Type
        CheckIn = 1
        CheckOut = 2
        UnknownType = 3

    End Enum
    ''' <summary>
    ''' The transaction moment is held three ways: the Integer Trans_Date and Trans_Time, the
    ''' DateTime pDatetime, and the strTrans_Date and strTrans_Time strings. Nothing here keeps them
    ''' in sync, so code that edits one must update the others itself.
    ''' </summary>
    Structure TEmp_Trans_Rec
        Dim Emp_id As Double
        Dim Badge As String
        Dim SerialAmano_id As Double
        Dim Emp_name As String
        Dim Trans_Date As Integer
        Dim pDatetime As DateTime
        Dim Trans_Time As Integer
        Dim Trans_type As TTrans_Type
        Dim EmpPhoto As String
        Dim Clock_id As Integer
        Dim Firm_Id As Integer
        Dim OverLap As Boolean
        Dim Permission As Boolean
        Dim FirmName As String
        Dim ClockName As String
        Dim strTrans_Date As String
        Dim strTrans_Time As String
        Dim Edited As Boolean
        Dim Device_Id As Integer
        Dim Dur_ID As Integer
        Dim Rem_ As String
    End Structure

    ''' <summary>
    ''' Every field is a String, including dates, times, flags and identifiers, so consumers must
    ''' parse each value and handle empty or malformed text.
    ''' </summary>
    Structure LogIntimeRecord

        Dim EVTLGUID As String
        Dim Log_Date As String
        Dim Log_time As String
        Dim SRVDT As String
        Dim DEVUID As String
        Dim PKTDEVID As String
        Dim DEVLGIDX As String
        Dim IMGLGUID As String
        Dim USRID As String
        Dim USRGRUID As String
        Dim EVT As String
        Dim EVTcodestr As String
        Dim CRDSL As String
        Dim TNAKEY As String
        Dim DRUID As String
        Dim ZNUID As String
        Dim ELVTUID As String
        Dim DRUID1 As String
        Dim DRUID2 As String
        Dim DRUID3 As String
        Dim IS_DST As String
        Dim TMZN_HALF As String
        Dim TMZN_HOUR As String
        Dim TMZN_NEGTV As String
        Dim HINT As String
        Dim Hasimage As String

    End Structure
    ''' <summary>
    ''' The array fields are Nothing in a new value and must be ReDim'd before indexing. Arrays are
    ''' reference types, so copying a TDays_Dur copies references, and two copies then share and
    ''' change the same array contents.
    ''' </summary>
    Structure TDays_Dur

        Dim Dur_ID As Integer
        Dim Is_Vac As Boolean
        Dim Total_duty As Integer
        Dim TStart() As Integer
        Dim TEnd() As Integer
        Dim TLate() As Integer
        Dim TEarly() As Integer
        Dim BeginIn() As Integer
        Dim EndIn() As Integer
        Dim BeginOut() As Integer
        Dim EndOut() As Integer

    End Structure
    ''' <summary>
    ''' Holds up to four periods in flattened form: suffixes _1 to _4 each carry the same eight
    ''' timing fields. Code must address each suffix explicitly, because the fields cannot be looped
    ''' over like the TDays_Dur arrays.
    ''' </summary>
    Structure TTimes_B

        Dim Dur_ID As Integer
        Dim Day_id As Integer
        Dim Is_Vac As Boolean
        Dim BeginIn_1 As Integer
        Dim nStart_1 As Integer
        Dim EndIn_1 As Integer
        Dim BeginOut_1 As Integer
        Dim nEnd_1 As Integer
        Dim EndOut_1 As Integer
        Dim Late_1 As Integer
        Dim Early_1 As Integer
        Dim BeginIn_2 As Integer
        Dim nStart_2 As Integer
        Dim EndIn_2 As Integer
        Dim BeginOut_2 As Integer
        Dim nEnd_2 As Integer
        Dim EndOut_2 As Integer
        Dim Late_2 As Integer
        Dim Early_2 As Integer
        Dim BeginIn_3 As Integer
        Dim nStart_3 As Integer
        Dim EndIn_3 As Integer
        Dim BeginOut_3 As Integer
        Dim nEnd_3 As Integer
        Dim EndOut_3 As Integer
        Dim Late_3 As Integer
        Dim Early_3 As Integer
        Dim BeginIn_4 As Integer
        Dim nStart_4 As Integer
        Dim EndIn_4 As Integer
        Dim BeginOut_4 As Integer
        Dim nEnd_4 As Integer
        Dim EndOut_4 As Integer
        Dim Late_4 As Integer
        Dim Early_4 As Integer
        Dim Total_duty As Integer
        Dim OpenShift As Boolean
        Dim IS_OverLap As Boolean
        Dim Next_Day_nEnd As Integer


    End Structure
    ''' <summary>
    ''' TClock_Setting contains the fields of TClock1 and TClock3 plus Clock_id, and TClock4 matches
    ''' TClock_Setting without Clock_id. TClock2 and TClock5 have identical fields. These are still
    ''' distinct types, so values move between them only by copying field by field.
    ''' </summary>
    Structure TClock1

        Dim LinkType As Integer
        Dim CommPort As Integer
        Dim BaudRate As Integer
        Dim Terminal As String
        Dim DialMode As Integer
        Dim Phone As String
        Dim ModemInitStr As String
        Dim TimeOut As Integer
        Dim TcpAddress As String
        Dim TcpPort As Integer

    End Structure
    Structure TClock2
        Dim Code_in As String
        Dim Code_out As String
    End Structure
    Structure TClock3

        Dim UserName As String
        Dim Password As String

    End Structure
    Structure TClock_Setting
        Dim LinkType As Integer
        Dim CommPort As Integer
        Dim BaudRate As Integer
        Dim Terminal As String
        Dim DialMode As Integer
        Dim Phone As String
        Dim ModemInitStr As String
        Dim TimeOut As Integer
        Dim TcpAddress As String
        Dim TcpPort As Integer
        Dim UserName As String
        Dim Password As String
        Dim Clock_id As Integer
    End Structure
    Structure TClock4

        Dim LinkType As Integer
        Dim CommPort As Integer
        Dim BaudRate As Integer
        Dim Terminal As String
        Dim DialMode As Integer
        Dim Phone As String
        Dim ModemInitStr As String
        Dim TimeOut As Integer
        Dim TcpAddress As String
        Dim TcpPort As Integer
        Dim UserName As String
        Dim Password As String

    End Structure
    Structure TClock5

        Dim Code_in As String
        Dim Code_out As String

    End Structure

    ''' <summary>
    ''' Each count, remainder and used triple, for exams and for questions, is stored separately,
    ''' and nothing here enforces a relationship among the three. The list fields are single
    ''' strings, so any separator format is defined by the code that writes them.
    ''' </summary>
    Structure TEventPriv
        Dim EventID As Integer
        Dim ParentMainEventID As Integer
        Dim Main_Group_ID As Integer
        Dim GroupName As String
        Dim group_ID As Integer
        Dim IsSystemExam As Boolean
        Dim exam_count As Integer
        Dim exam_Remainder As Integer
        Dim examUsed As Integer
        Dim IsQuestionExam As Boolean
        Dim isActive As Boolean
        Dim Question_count As Integer
        Dim Question_Remainder As Integer
        Dim QuestionUsed As Integer
        Dim IsSelectiveSystem As Boolean
        Dim FixedExamList As String
        Dim teacherList As String
        Dim WebQuestionExamList As String
        Dim Subject_ID As Integer
        Dim Chapter_ID As Integer

    End Structure
    ''' <summary>
    ''' These fields overlap the Mail_ fields of TSetupDataRec but are stored separately, so changes
    ''' to one are not reflected in the other. SenderPassword is held as ordinary string data.
    ''' </summary>
    Structure TMail

        Dim SenderAdress As String
        Dim SenderPassword As String
        Dim Host As String
        Dim Port As Integer
        Dim BCC As String
        Dim AbsenceDay As Integer
        Dim CC As String
        Dim Automatic As Boolean
        Dim sendTime As String
        Dim SendAutoToManager As Boolean
        Dim DayNumber As Integer
        Dim SendPrevMonthReport As Boolean
        Dim IsSentEmail As Boolean

    End Structure
    ''' <summary>
    ''' Both lists are Nothing in a default value and need New List(Of String) before Add. Nothing
    ''' enforces equal lengths when the two lists are used in parallel.
    ''' </summary>
    Structure TVarRec

        Dim NameLisT As System.Collections.Generic.List(Of String)
        Dim VarLisT As System.Collections.Generic.List(Of String)

    End Structure

    Structure TTeacherStru

        Dim TExamCount As Integer
        Dim TUsedExam As Integer
        Dim TWebExamCount As Integer
        Dim TWebUsedExam As Integer
        Dim TQuestionCount As Integer
        Dim TUsedQuestion As Integer

    End Structure


    Structure TScreen_List

        Dim Key As String
        Dim ScreenNameE As String
        Dim ScreenNameA As String

    End Structure

    ''' <summary>
    ''' All flags default to False, so a freshly created value grants none of these rights until
    ''' they are set.
    ''' </summary>
    Structure TzSecUsersPreviliges

        Dim CanAddGroup As Boolean
        Dim CanDelGroup As Boolean
        Dim CanAddUser As Boolean
        Dim CanDelUser As Boolean
        Dim CanEditPerm As Boolean
        Dim CanViewUserLog As Boolean

    End Structure

    ''' <summary>
    ''' Carries the user's general rights in secUser and per-screen rights in its own ScreenSec
    ''' array, which is Nothing until allocated. Expires, Expire_date and Expired are set
    ''' independently, so none of them is derived from the others here.
    ''' </summary>
    Structure TzSecUserInfo

        Dim User_id As Integer
        Dim User_name As String
        Dim User_Email As String
        Dim Email2 As String
        Dim Email3 As String
        Dim PrimaryEmail As String
        Dim SeconderyEmail As String
        Dim Parent_ID As Integer
        Dim Features As String
        Dim Expires As Boolean
        Dim Expire_date As Integer
        Dim Expired As Boolean
        Dim Is_Active As Boolean
        Dim IsAdmin As Boolean
        Dim Current_Branch As Integer
        Dim secUser As TzSecUsersPreviliges
        Dim ScreenSec() As TzSecUsersFormPreviliges

    End Structure

    ''' <summary>
    ''' In a default value every permission flag is False and ScreenKey is Nothing, so a lookup by
    ''' key must handle a Nothing key.
    ''' </summary>
    Structure TzSecUsersFormPreviliges

        Dim ScreenKey As String
        Dim ScreenNameA As String
        Dim ScreenNameE As String
        Dim CanOperate As Boolean
        Dim CanAdd As Boolean
        Dim CanEdit As Boolean
        Dim CanDel As Boolean


    End Structure
    ''' <summary>
    ''' The Mail_ group has the same shape as part of TMail. The two audit footer groups each hold
    ''' five separate lines.
    ''' </summary>
    Structure TSetupDataRec
        Dim FirmInfo_Name As String
        Dim FirmInfo_Address As String
        Dim FirmInfo_Phone As String
        Dim FirmInfo_Fax As String
        Dim DepartmantName As String
        Dim Audit_1_Cr_Footer1 As String
        Dim Audit_1_Cr_Footer2 As String
        Dim Audit_1_Cr_Footer3 As String
        Dim Audit_1_Cr_Footer4 As String
        Dim Audit_1_Cr_Footer5 As String
        Dim Audit_2_Deb_Footer1 As String
        Dim Audit_2_Deb_Footer2 As String
        Dim Audit_2_Deb_Footer3 As String
        Dim Audit_2_Deb_Footer4 As String
        Dim Audit_2_Deb_Footer5 As String
        Dim TimeAM_PM As Boolean
        Dim CurBranch As Integer
        Dim RentMaxDisc As Integer
        Dim AutoMailSendLastDate As Integer
        Dim AllowMailSender As Boolean
        Dim Mail_SenderAdress As String
        Dim Mail_SenderPassword As String
        Dim Mail_Host As String
        Dim Mail_Port As Integer
        Dim Mail_BCC As String
        Dim Mail_CC As String
        Dim Mail_Automatic As Boolean
        Dim Mail_sendTime As String
        Dim LogoPath As String
        Dim UseDayCheck As Boolean
        Dim Calc_After_DayEnd As Integer
        Dim UseWarning As Boolean
        Dim Warningdays As Integer
        Dim UseHijri As Boolean
    End Structure

    ''' <summary>
    ''' Has the same shape as the A and E message pairs in GlobalModule, with a numeric value
    ''' attached for lookup.
    ''' </summary>
    Structure TMessage_

        Dim value As Integer
        Dim MsgA As String
        Dim MsgE As String

    End Structure
    ''' <summary>
    ''' A compact transaction form with Trans_type as Integer rather than TTrans_Type, so values
    ''' outside 1 to 3 can be stored without error.
    ''' </summary>
    Structure TransRec
        Dim pDatetime As DateTime
        Dim Emp_ID As Double
        Dim Emp_name As String
        Dim Firm_id As Integer
        Dim Trans_type As Integer
        Dim Device_id As Integer

    End Structure


End Class
''' <summary>
''' These are instance fields, not Shared, so each New GlobalModule gets its own copies, with the
''' initializers run at construction. Changing one instance's values does not affect another.
''' </summary>
Class GlobalModule

    Public AppVer As String = "1.0.1"
    Public AppNameA As String = ""
    Public AppNameE As String = ""
    Public Registration_count As Integer = 120
    ''' <summary>
    ''' Fields ending in A hold Arabic text and those ending in E hold English. MSG0001A and
    ''' Msg0003A contain the same Arabic text while their English partners differ.
    ''' </summary>
    Public MSG0001A As String = "ليس لديك الصلاحية للقيام بهذة الوظيفة"
    Public MSG0001E As String = "You have no premission to do this task"
    Public Msg0003A As String = "ليس لديك الصلاحية للقيام بهذة الوظيفة"
    Public Msg0003E As String = "You do not have permission to do this task"
    Public Msg0004A As String = "هذه النسخة غير مرخصة من فضلك قم بالترخيص "
    Public Msg0004E As String = "This application not registered, please Register this application"
    Public Msg0005A As String = "البيانات مستخمة بواسطة سجلات اخرى لا يمكن حذف هذا السجل "
    Public Msg0005E As String = "Data Already used.It will not be deleted"
End Class
End Namespace
