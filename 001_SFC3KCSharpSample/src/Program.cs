using System;
using System.IO;
using System.Windows.Forms;
using RalvaFen.RalvaFen;
using RalvaFen.RalvaFen.Ini;
using SelsaVio.DBProcess;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The start: reads the settings, creates the one T11_ (server mode), fills the one
    /// ConnectionRecord, opens pushdb.db and runs the main window. The program is started in its
    /// own folder, where the language file and pushdb.db are looked for.
    /// </summary>
    static class Program
    {
        public static string LanguageFile;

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
            SelsaVio.CommonClass.T11 = new T11_("", false, "", iniPath, false);
            SelsaVio.CommonClass.gConnRec.Iservermode = true;
            SelsaVio.CommonClass.gConnRec.ISAccess = false;
            SelsaVio.CommonClass.gConnRec.outPutFileName = Path.Combine(dir, ini.IniReadValue("Files", "TransLogFile"));
            LanguageFile = ini.IniReadValue("Files", "LanguageFile");
            SqliteHelper.openDataBase().Dispose();
        }
    }
}
