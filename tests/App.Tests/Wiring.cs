using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using RalvaFen.RalvaFen;
using RalvaFen.RalvaFen.Ini;
using SelsaVio;
using SelsaVio.DBProcess;

namespace App.Tests
{
    /// <summary>
    /// Each test gets an office database, a pushdb.db and a transaction log of its own, then
    /// starts as the program does (Program.Start). The program's state is static, so the tests run
    /// one at a time, in the program's folder as the program does.
    /// </summary>
    static class Wiring
    {
        public static readonly string Dir = Path.GetDirectoryName(typeof(Wiring).Assembly.Location);

        public static T11_ Fresh(string name)
        {
            string ini = Path.Combine(Dir, name + ".ini");
            File.Copy(Path.Combine(Dir, "Settings.ini"), ini, true);
            IniFile settings = new IniFile(ini);
            settings.IniWriteValue("Database", "Database", name);
            settings.IniWriteValue("Files", "TransLogFile", name + ".trans.log");
            foreach (string file in new[] { name + ".db", name + ".trans.log" })
                File.Delete(Path.Combine(Dir, file));
            Environment.CurrentDirectory = Dir;
            SqliteHelper.connString = "Data Source=" + Path.Combine(Dir, name + ".push.db");
            SFC3KCSharpSample.Program.Start(ini);
            return CommonClass.T11;
        }

        /// <summary>Calls a control's event handler as its button or event does.</summary>
        public static void Click(object control, string handler)
        {
            control.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(control, new object[] { null, EventArgs.Empty });
            Application.DoEvents();
        }

        public static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }
    }
}
