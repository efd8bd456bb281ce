/*
 * Declares the shared settings types: a version constant, a connection kind, one connection record
 * for link and run state, and the connected device's facts. ConnectionRecord holds the chosen
 * ConnType in conntype and a TDevice_record in devSpecs, so device facts travel with the link
 * settings in one value. Link settings such as BaudeRate, COM, TCP_Port and timeout are strings,
 * and so are yes/no options like IS_Access_Control and IS_Use_ssl. Run-state flags such as
 * Connected and PullStarted are bools.
 */
using System;
using System.Windows.Forms;

namespace SelsaVio
{
    class ServerInfo
    {
        /// <summary>
        /// A const is copied into each caller when that caller is compiled, so another assembly
        /// sees a new VERSION only after it is rebuilt.
        /// </summary>
        public const string VERSION = "1.0.0";
    }
    enum ConnType
    {
        /// <summary>
        /// The numbers are given explicitly, so a kind stored or compared as an int keeps its value
        /// even if the members are reordered.
        /// </summary>
        Serial = 0,
        Modem = 1,
        TCP = 2,
    }
    /// <summary>
    /// Global connection settings; as a struct it is copied on assignment, so changes must go to
    /// the shared field itself.
    /// </summary>
    struct ConnectionRecord
    {
        /// <summary>
        /// Chooses Access syntax (# dates, CLng and similar) over server syntax in the SQL helpers.
        /// </summary>
        public bool ISAccess;
        
        public bool testMode;
        public bool testModeLastCheck;
        public bool fullmode;
        public int testNo;
        public System.String outPutFileName;
        public System.String enrollFileNameList;
        public ConnType conntype;
        public String deviceId;
        public bool RunFullMode;
        public bool ResetClock;
        public bool Connected;
        public System.String ProccessName;
        public System.String StartDate;
        public System.String Enddate;
        public System.String Selected_Badge;
        /// <summary>
        /// These settings are kept as text, so a caller must convert BaudeRate, TCP_Port, WAIT or
        /// timeout to a number and must handle empty or non-numeric input first.
        /// </summary>
        public System.String BaudeRate;
        public System.String COM;
        public System.String IS_Access_Control;
        public System.String Phone_No;
        public System.String Dial_Mode;
        public System.String Init_Str;
        public System.String WAIT;
        public System.String timeout;
        public System.String Password;
        public System.String User_Name;
        public System.String TCP_Port;
        public System.String IP_Address;
        /// <summary>
        /// These IS_ options are strings rather than bools, so a test for "on" has to compare text
        /// and must agree with whatever text the writer stores.
        /// </summary>
        public System.String IS_TFT;
        public System.String IS_New_BoiStar_SDK;
        public System.String IS_Use_ssl;
        public System.String IS_Debug_Message_File;
        /// <summary>
        /// devSpecs is itself a struct nested in a struct, so a device fact changes only through
        /// the shared field, as in gConnRec.devSpecs.UserCount; assigning to a copied record or a
        /// copied devSpecs leaves the shared value as it was.
        /// </summary>
        public TDevice_record devSpecs;
        public bool PullStarted;
        /// <summary>
        /// When set, office writes go through T11.Exec_S instead of a direct OleDb connection.
        /// </summary>
        public bool Iservermode;
    }
    /// <summary>
    /// Device facts kept as strings, so callers must parse any numbers themselves.
    /// </summary>
    struct TDevice_record
    {
        public System.String ID;
        public System.String DeviceName;
        public System.String MAC;
        public System.String TransactionCount;
        public System.String MaxAttLogCount;
        public System.String UserCount;
        public System.String MaxUserCount;
        /// <summary>
        /// Every FunOn capability flag is a string, not a bool, so checks on it are text
        /// comparisons.
        /// </summary>
        public System.String PhotoFunOn;
        public System.String MaxUserPhotoCount;
        public System.String FingerFunOn;
        public System.String AlgVer;
        public System.String FPVersion;
        public System.String MaxFingerCount;
        public System.String FPCount;
        public System.String FaceFunOn;
        public System.String FaceVersion;
        public System.String MaxFaceCount;
        public System.String FaceCount;
        public System.String FvFunOn;
        public System.String FvVersion;
        public System.String MaxFvCount;
        public System.String FvCount;
        public System.String PvFunOn;
        public System.String PvVersion;
        public System.String MaxPvCount;
        public System.String PvCount;
        public System.String MainTime;
        public System.String FlashSize;
        public System.String FreeFlashSize;
        public System.String Language;
        public System.String VOLUME;
        public System.String DtFmt;
        public System.String IPAddress;
        public System.String IsTFT;
        public System.String Platform;
        public System.String Brightness;
        public System.String BackupDev;
        public System.String OEMVendor;
        public System.String FWVersion;
        public System.String PushVersion;
        public System.String CardProtFormat;
        public System.String ZKFPVersion;
        public System.String SerialNumber;

        public System.String IsSupportNFC;
        public System.String AccSupportFunList;
        public System.String DSTF;
        public System.String Reader1IOState;
        public System.String MultiCardInterTimeFunOn;
        public System.String MachineTZFunOn;
        public System.String MaxMCUCardBits;
        public System.String authKey;
        public System.String BioPhotoFun;
        public System.String BioDataFun;
        public System.String VisilightFun;
    }
}
