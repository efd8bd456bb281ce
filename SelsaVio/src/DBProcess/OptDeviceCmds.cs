/*
 * Adds one DeviceCmds as a new DeviceCmds row and returns whatever SqliteHelper.ExecuteNonQuery
 * gives.
 */
using System.Data.SQLite;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// Queues commands for the terminals in the local database (pushdb.db).
    /// </summary>
    public class OptDeviceCmds
    {
        public static int Add(DeviceCmds cmd)
        {
            // Named parameters carry the values, so quotes in Content never become part of the SQL
            // text.
            string strSql = "insert into DeviceCmds(DevSN,Content,CommitTime) values(@devsn,@content,@committime)";
            SQLiteParameter[] parameters = {
                    new SQLiteParameter("@devsn", cmd.DevSN),
                    new SQLiteParameter("@content", cmd.Content),
                    new SQLiteParameter("@committime", cmd.CommitTime)};
            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql, parameters);
        }
    }
}
