/*
 * Reads and writes SMS rows of pushdb.db. Both Get overloads go through Read, and Add and Update
 * share Parameters, so the six written columns are named in one place. Delete builds one numbered
 * parameter per id. SMSId picks the rows for lookups, updates and deletes, while ID is only ever
 * read back.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Text;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// The short messages of the local database (pushdb.db). SMSId is the key the user types.
    /// </summary>
    public class OptSMS
    {
        public static List<SMS> Get()
        {
            return Read("select * from SMS order by SMSId");
        }

        /// <summary>
        /// The message with this SMSId, or null when there is none.
        /// </summary>
        public static SMS Get(int smsId)
        {
            List<SMS> list = Read("select * from SMS where SMSId=@smsid", new SQLiteParameter("@smsid", smsId));
            // When several rows share an SMSId, only the first one read is returned.
            return list.Count > 0 ? list[0] : null;
        }

        public static int Add(SMS sms)
        {
            // ID is left out of the insert, so only the six columns from Parameters are written.
            string strSql = "insert into SMS(SMSId,Type,ValidTime,BeginTime,UserID,Content) values(@smsid,@type,@validtime,@begintime,@userid,@content)";
            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql, Parameters(sms));
        }

        /// <summary>
        /// Rows are matched on SMSId; every other column is replaced.
        /// </summary>
        public static int Update(SMS sms)
        {
            string strSql = "update SMS set Type=@type,ValidTime=@validtime,BeginTime=@begintime,UserID=@userid,Content=@content where SMSId=@smsid";
            // @smsid appears here only in the where clause, so Update can never change a message's
            // SMSId; to change one, delete the row and add it again.
            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql, Parameters(sms));
        }

        /// <summary>
        /// Deletes the messages with these SMSIds and gives the number deleted.
        /// </summary>
        public static int Delete(List<string> ids)
        {
            // For ids "3" and "7" the text becomes delete from SMS where SMSId in (@id0,@id1),
            // with each value bound on its own, so no id text enters the SQL.
            List<string> names = new List<string>();
            List<SQLiteParameter> parameters = new List<SQLiteParameter>();
            for (int i = 0; i < ids.Count; i++)
            {
                names.Add("@id" + i);
                parameters.Add(new SQLiteParameter("@id" + i, ids[i]));
            }
            string strSql = string.Format("delete from SMS where SMSId in ({0})", string.Join(",", names));
            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql, parameters.ToArray());
        }

        private static SQLiteParameter[] Parameters(SMS sms)
        {
            // Insert and update both use this same array. SQLite binds parameters by name, so
            // their order here does not matter, and a statement that leaves one unused is not
            // affected.
            return new SQLiteParameter[] {
                new SQLiteParameter("@smsid", sms.SMSId),
                new SQLiteParameter("@type", sms.Type),
                new SQLiteParameter("@validtime", sms.ValidTime),
                new SQLiteParameter("@begintime", sms.BeginTime),
                new SQLiteParameter("@userid", sms.UserID),
                new SQLiteParameter("@content", sms.Content)};
        }

        private static List<SMS> Read(string sql, params SQLiteParameter[] parameters)
        {
            List<SMS> list = new List<SMS>();
            using (SQLiteDataReader dr = SqliteHelper.ExecuteReader(sql, parameters))
            {
                while (dr.Read())
                {
                    SMS sms = new SMS();
                    sms.ID = Convert.ToInt32(dr["ID"]);
                    sms.SMSId = Convert.ToInt32(dr["SMSId"]);
                    sms.Type = Convert.ToInt32(dr["Type"]);
                    sms.ValidTime = Convert.ToInt32(dr["ValidTime"]);
                    // BeginTime and the three int columns throw on a database null, so one such
                    // row stops the read. UserID and Content turn a null into an empty string
                    // instead.
                    sms.BeginTime = Convert.ToDateTime(dr["BeginTime"]);
                    sms.UserID = Convert.ToString(dr["UserID"]);
                    sms.Content = Convert.ToString(dr["Content"]);
                    list.Add(sms);
                }
            }
            return list;
        }
    }
}
