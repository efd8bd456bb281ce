/*
 * Turns OpLog rows of pushdb.db into OpLog objects, newest first. Get reads them all, and
 * GetOplogByTime narrows them to a time range and, optionally, one device. Both pass their SQL to
 * Read, which maps each column by name.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Text;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// Reads the operation log of the local database (pushdb.db), newest first.
    /// </summary>
    public class OptOpLog
    {
        public static List<OpLog> Get()
        {
            return Read("select * from OpLog order by OpTime desc");
        }

        /// <summary>
        /// The rows from starttime to endtime (texts that Convert.ToDateTime reads), and only those
        /// of devSN when it is not blank.
        /// </summary>
        public static List<OpLog> GetOplogByTime(string starttime, string endtime, string devSN)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * from OpLog where OpTime >= @start and OpTime <= @end ");
            List<SQLiteParameter> parameters = new List<SQLiteParameter>();
            // Convert.ToDateTime throws FormatException on unreadable text before any query runs.
            // Both ends are inclusive, and a start later than the end simply matches no rows.
            parameters.Add(new SQLiteParameter("@start", Convert.ToDateTime(starttime)));
            parameters.Add(new SQLiteParameter("@end", Convert.ToDateTime(endtime)));
            // Trim throws on a null devSN, so callers pass "" to mean every device. A non-blank
            // value is trimmed before it is compared with DeviceID.
            if (devSN.Trim() != "")
            {
                strSql.Append(" and DeviceID = @devsn ");
                parameters.Add(new SQLiteParameter("@devsn", devSN.Trim()));
            }
            strSql.Append(" order by OpTime desc");
            return Read(strSql.ToString(), parameters.ToArray());
        }

        private static List<OpLog> Read(string sql, params SQLiteParameter[] parameters)
        {
            List<OpLog> list = new List<OpLog>();
            // The using block disposes the reader when the loop ends, even when a conversion
            // inside it throws.
            using (SQLiteDataReader dr = SqliteHelper.ExecuteReader(sql, parameters))
            {
                while (dr.Read())
                {
                    OpLog oplog = new OpLog();
                    oplog.Operator = Convert.ToString(dr["Operator"]);
                    // Convert.ToDateTime throws on a database null, so one row without an OpTime
                    // stops the whole read and nothing is returned.
                    oplog.OpTime = Convert.ToDateTime(dr["OpTime"]);
                    oplog.OpType = Convert.ToString(dr["OpType"]);
                    oplog.Obj1 = Convert.ToString(dr["Obj1"]);
                    oplog.Obj2 = Convert.ToString(dr["Obj2"]);
                    oplog.Obj3 = Convert.ToString(dr["Obj3"]);
                    oplog.Obj4 = Convert.ToString(dr["Obj4"]);
                    oplog.DeviceID = Convert.ToString(dr["DeviceID"]);
                    list.Add(oplog);
                }
            }
            return list;
        }
    }
}
