using System;
using System.IO;
using System.Windows.Forms;
using RalvaFen.RalvaFen;
using RalvaFen.RalvaFen.Ini;
using SDKHelper;
using SelsaVio;
using SelsaVio.DBProcess;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The start: reads the settings, creates the one T11_ (server mode), fills the one
    /// ConnectionRecord, opens pushdb.db and runs the main window. The program is started in its
    /// own folder, where the language file and pushdb.db are looked for. It also holds the
    /// terminal that the enrolment screen talks to.
    /// </summary>
    static class Program
    {
        public static string LanguageFile;
        public static int machineId;
        private static SFC3KPC_DLL terminal;

        /// <summary>
        /// The program's one ConnectionRecord, the DB layer's.
        /// </summary>
        public static ConnectionRecord gConnRec
        {
            get { return CommonClass.gConnRec; }
        }

        [STAThread]
        static void Main()
        {
            Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.ini"));
            Application.EnableVisualStyles();
            Application.Run(new frmMain());
        }

        public static void Start(string iniPath)
        {
            IniFile ini = new IniFile(iniPath);
            string dir = Path.GetDirectoryName(Path.GetFullPath(iniPath));
            CommonClass.T11 = new T11_("", false, "", iniPath, false);
            CommonClass.gConnRec.Iservermode = true;
            CommonClass.gConnRec.ISAccess = false;
            CommonClass.gConnRec.outPutFileName = Path.Combine(dir, ini.IniReadValue("Files", "TransLogFile"));
            CommonClass.gConnRec.enrollFileNameList = Path.Combine(dir, ini.IniReadValue("Files", "EnrollListFile"));
            LanguageFile = ini.IniReadValue("Files", "LanguageFile");
            machineId = CommonClass.T11.AsIntegerF(ini.IniReadValue("Terminal", "MachineNumber"));
            terminal = new SFC3KPC_DLL();
            SqliteHelper.openDataBase().Dispose();
        }

        public static SFC3KPC_DLL GetSFC3KPC_DLL()
        {
            return terminal;
        }

        public static bool EnableDevice(bool enable)
        {
            return terminal.EnableDevice(machineId, enable);
        }

        /// <summary>
        /// The text of the terminal's last error code.
        /// </summary>
        public static string GetErrorString()
        {
            switch (terminal.GetLastError())
            {
                case Constants.ERR_NONE: return "No Error";
                case Constants.ERR_INVALID_NUMBER: return "Invalid Enroll Number";
                case Constants.ERR_NOT_ENROLLED: return "User Not Enrolled";
                default: return "Error " + terminal.GetLastError();
            }
        }
    }
}
