/*
 * Declares plain value types with no behavior: attendance push records, fingerprint and user-info
 * log entries, and employee transaction records, plus an enum that types the check-in or check-out
 * direction.
 */
using System;
using System.Net.Mail;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Data.SqlClient;
using System.Data.SQLite;



namespace SelsaVio
{
    /// <summary>
    /// Every field is a string, so pushed values are kept as given and no number or time parsing
    /// happens here.
    /// </summary>
    struct TPush_record
    {
        public string DeviceID;
        public string EnrollNumber;
        public string Status;
        public string VerifyMode;
        public string WorkCode;
        public string AttTime;
    }

    /// <summary>
    /// Only the date and time are stored as integers. The fingerprint fields stay strings, so any
    /// conversion of size, validity or template is left to the code that uses them.
    /// </summary>
    struct ZKEnrollFP
    {
        public int LogDate;
        public int logtime;
        public String User_IDEnrollFingerPrintID;//User ID;EnrollFingerPrintNum1:FP ID;EnrollFingerPrintNum2:FP Size;EnrollFingerPrintNum3:FP Valid;EnrollFingerPrintNum4:FP Template
        public String EnrollFingerPrintNum1_FP_ID;//FP ID
        public String EnrollFingerPrintNum2_FP_Size;//FP Size
        public String EnrollFingerPrintNum3_FP_Valid;//FP Valid
        public String EnrollFingerPrintNum4_FP_Template;//FP Template
    }

    struct ZKUsInfolog
    {
        public int LogDate;
        public int logtime;
        public String User_IDUserInfoID;//User ID;UserInfoNum1:Name;UserInfoNum2:Privilege;
                                        //UserInfoNum3:Password;UserInfoNum4:Card;UserInfoNum5:Group;UserInfoNum6:TimeZone;
        public String UserInfoNum1_Name;//Name
        public String UserInfoNum2_Privilege;//Privilege
        public String UserInfoNum3_Password;//Password
        public String UserInfoNum4_Card;//Card
        public String UserInfoNum5_Group;//Group
        public String UserInfoNum6_TimeZone;//TimeZone
    }

    /// <summary>
    /// Date and time are held as separate strings, while the transaction direction alone is typed.
    /// </summary>
    internal struct TEmp_Trans_Rec
    {
        public string Emp_id;
        public string Badge;
        public string SerialAmano_id;
        public string Emp_name;
        public string Trans_Date;
        public string Trans_Time;
        /// <summary>
        /// A default or newly declared record reads CheckIn here, because an enum field defaults to
        /// 0.
        /// </summary>
        public TTrans_Type Trans_type;
        public string EmpPhoto;
        public string Clock_id;
        public string Firm_Id;
        public string OverLap;
    }
    /// <summary>
    /// The values are set explicitly, so cast integers 0 to 2 map to these names and any other
    /// integer yields an unnamed value.
    /// </summary>
    internal enum TTrans_Type
    {
        CheckIn = 0,
        CheckOut = 1,
        UnknownType = 2
    }
}
