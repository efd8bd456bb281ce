using System.IO;
using RalvaFen.RalvaFen;
using RalvaFen.RalvaFen.Ini;
using SelsaVio;
using SelsaVio.DBProcess;

namespace App.Tests
{
    /// <summary>
    /// Each test gets an office database and a pushdb.db of its own, wired in server mode as the
    /// start wires them. The program's state is static, so the tests run one at a time.
    /// </summary>
    static class Wiring
    {
        public static readonly string Dir = Path.GetDirectoryName(typeof(Wiring).Assembly.Location);

        public static T11_ Fresh(string name)
        {
            string ini = Path.Combine(Dir, name + ".ini");
            File.Copy(Path.Combine(Dir, "Settings.ini"), ini, true);
            new IniFile(ini).IniWriteValue("Database", "Database", name);
            File.Delete(Path.Combine(Dir, name + ".db"));
            CommonClass.T11 = new T11_("key", false, "", ini, false);
            CommonClass.gConnRec.Iservermode = true;
            CommonClass.gConnRec.ISAccess = false;
            CommonClass.gConnRec.outPutFileName = Path.Combine(Dir, name + ".trans.log");
            File.Delete(CommonClass.gConnRec.outPutFileName);
            SqliteHelper.connString = "Data Source=" + Path.Combine(Dir, name + ".push.db");
            SqliteHelper.openDataBase().Dispose();
            return CommonClass.T11;
        }
    }
}
