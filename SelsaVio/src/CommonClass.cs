using System;
using System.Globalization;
using System.IO;

namespace SelsaVio
{
    /// <summary>
    /// What the whole program shares: the one T11_ and the one ConnectionRecord, both set by the
    /// start, and the console and transaction log writers.
    /// </summary>
    class CommonClass
    {
        public static RalvaFen.RalvaFen.T11_ T11;
        public static ConnectionRecord gConnRec;

        /// <summary>
        /// Writes a line to the console; with args, text is a format string.
        /// </summary>
        public static void ConsoleWrite(string text, params object[] args)
        {
            Console.WriteLine(args.Length == 0 ? text : string.Format(text, args));
        }

        public static string DateTimeTostr(DateTime dateTime)
        {
            return dateTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Appends one tab-separated line per punch to the transaction log file.
        /// </summary>
        public static void AddToTransLog(string fileName, TPush_record record)
        {
            File.AppendAllText(fileName, string.Join("\t", record.DeviceID, record.EnrollNumber, record.AttTime,
                record.Status, record.VerifyMode, record.WorkCode) + Environment.NewLine);
        }
    }
}
