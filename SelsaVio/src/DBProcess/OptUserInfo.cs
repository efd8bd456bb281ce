/*
 * Stores and loads UserInfo rows by building SQL text. Changes run through
 * SqliteHelper.Exec_S_Access, and queries run through CommonClass.T11.OpenRecordSet, with each
 * result row copied into a new UserInfo. AddAccess assigns an ID when the caller leaves it at 0.
 * Update relies on AddAccess: it deletes the row with the user's ID and then inserts the object
 * again. Every PIN lookup and delete compares against the expression SqliteHelper.GetIntSQLFun
 * builds around the PIN column.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;

namespace SelsaVio.DBProcess
{
    public class OptUserInfo
    {
        public static int Add(UserInfo user)
        {
            return AddAccess(user);
        }

        public static int AddAccess(UserInfo user)
        {
            string sql = "";
            try
            {
                // An ID of 0 means none is assigned, so Get_Next_ID_S supplies one for the Id
                // column of UserInfo. That value is stored back into the caller's object, so after
                // the call user.ID holds the ID that was inserted.
                if (user.ID == 0) user.ID = CommonClass.T11.Get_Next_ID_S("UserInfo", "Id", "");

                // The ID token is lowercase @id while @IDCard begins with @ID; because
                // string.Replace is case-sensitive, replacing @id leaves @IDCard intact for its
                // own Replace.
                sql = "insert into UserInfo([Id],DevSN,PIN,UserName,Passwd,IDCard,Grp,TZ,Pri) values (@id,@DevSN,@PIN,@UserName,@Passwd,@IDCard,@Grp,@TZ,@Pri) ";

                sql = sql.Replace("@id", user.ID.ToString() );
                sql = sql.Replace("@DevSN", CommonClass.T11.QuotedStr(user.DevSN));
                sql = sql.Replace("@PIN", CommonClass.T11.QuotedStr(user.PIN));
                sql = sql.Replace("@UserName", CommonClass.T11.QuotedStr(user.UserName));
                sql = sql.Replace("@Pri", CommonClass.T11.QuotedStr(user.Pri));
                sql = sql.Replace("@Passwd", CommonClass.T11.QuotedStr(user.Passwd));
                sql = sql.Replace("@IDCard", CommonClass.T11.QuotedStr(user.IDCard));
                sql = sql.Replace("@Grp", CommonClass.T11.QuotedStr(user.Grp));
                sql = sql.Replace("@TZ", CommonClass.T11.QuotedStr(user.TZ));

                return SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                // Both the SQL text and the message are logged and 0 is returned; sql is still
                // empty if the failure came from Get_Next_ID_S, before the first assignment.
                CommonClass.ConsoleWrite(sql);
                CommonClass.ConsoleWrite("error:"+ex.Message);
            }
            return 0;
        }

        /// <summary>
        /// Replaces the row rather than updating it: the row with the user's ID is deleted, the
        /// delete's result is ignored, and AddAccess inserts the object again, so if that insert
        /// fails the earlier row is already gone. With ID 0, the delete matches only rows stored
        /// with ID 0, and AddAccess then assigns a fresh ID.
        /// </summary>
        public static int Update(UserInfo user) 
        {
            SqliteHelper.Exec_S_Access("delete from UserInfo where [ID]= "+ CommonClass.T11.AsstringF(user.ID));
            return AddAccess(user);

        }

        /// <summary>
        /// Only the first matching row is returned, even if several users share the PIN. Null comes
        /// back when nothing matches or no table is returned, and the UserInfo created before the
        /// query is then dropped.
        /// </summary>
        public static UserInfo Get(string pin)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from UserInfo ");
            strSql.Append("  where "+ SqliteHelper.GetIntSQLFun("PIN") +" =  " + CommonClass.T11.QuotedStr(pin));

            UserInfo userInfo = new UserInfo();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                foreach (DataRow dr in dt.Rows)
                {
                    userInfo.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    userInfo.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    userInfo.UserName = CommonClass.T11.AsstringF(dr["UserName"]);
                    userInfo.Passwd = CommonClass.T11.AsstringF(dr["Passwd"]);
                    userInfo.IDCard = CommonClass.T11.AsstringF(dr["IDCard"]);
                    userInfo.Grp = CommonClass.T11.AsstringF(dr["Grp"]);
                    userInfo.TZ = CommonClass.T11.AsstringF(dr["TZ"]);
                    userInfo.Pri = CommonClass.T11.AsstringF(dr["Pri"]);
                    userInfo.DevSN = CommonClass.T11.AsstringF(dr["DevSN"]);
                    return userInfo;
                }
            }
            return null;
        }

        /// <summary>
        /// A null pins list throws ArgumentNullException from the List constructor; an empty one
        /// yields an empty in () list.
        /// </summary>
        public static List<UserInfo> Get(List<string> pins)
        {
            // A copy of the caller's list is quoted, so the caller's list stays as it was.
            pins = new List<string>(pins);
            for (int i = 0; i < pins.Count; i++)
            {
                pins[i] = CommonClass.T11.QuotedStr(pins[i]);
            }

            StringBuilder strSql = new StringBuilder();
            string keys = string.Join(",", pins);
            // Only the nine mapped columns are selected, so extra columns in the table are not
            // fetched, unlike the select * used by the other readers.
            strSql.Append("select ID,PIN,UserName,Passwd,IDCard,Grp,TZ,Pri,DevSN ");
            strSql.Append("  from UserInfo ");
            strSql.Append(string.Format("  where " + SqliteHelper.GetIntSQLFun("PIN") + " in ({0}) ", keys));

            List<UserInfo> list = new List<UserInfo>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                UserInfo userInfo = null;
                foreach (DataRow dr in dt.Rows)
                {
                    userInfo = new UserInfo();
                    userInfo.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    userInfo.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    userInfo.UserName = CommonClass.T11.AsstringF(dr["UserName"]);
                    userInfo.Passwd = CommonClass.T11.AsstringF(dr["Passwd"]);
                    userInfo.IDCard =CommonClass.T11.AsstringF( dr["IDCard"]);
                    userInfo.Grp =CommonClass.T11.AsstringF( dr["Grp"]);
                    userInfo.TZ =CommonClass.T11.AsstringF( dr["TZ"]);
                    userInfo.Pri =CommonClass.T11.AsstringF( dr["Pri"]);
                    userInfo.DevSN =CommonClass.T11.AsstringF(dr["DevSN"]);
                    list.Add(userInfo);
                }
                return list;
            }
            else
                return list;
        }

        public static List<UserInfo> Get()
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from UserInfo ");

            List<UserInfo> list = new List<UserInfo>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                UserInfo userInfo = null;
                foreach (DataRow dr in dt.Rows)
                {
                    userInfo = new UserInfo();
                    userInfo.ID =CommonClass.T11.AsIntegerF( dr["ID"]);
                    userInfo.PIN =CommonClass.T11.AsstringF( dr["PIN"]);
                    userInfo.UserName = CommonClass.T11.AsstringF(dr["UserName"]);
                    userInfo.Passwd =CommonClass.T11.AsstringF( dr["Passwd"]);
                    userInfo.IDCard =CommonClass.T11.AsstringF( dr["IDCard"]);
                    userInfo.Grp =CommonClass.T11.AsstringF( dr["Grp"]);
                    userInfo.TZ =CommonClass.T11.AsstringF( dr["TZ"]);
                    userInfo.Pri =CommonClass.T11.AsstringF( dr["Pri"]);
                    userInfo.DevSN =CommonClass.T11.AsstringF(dr["DevSN"]);
                    list.Add(userInfo);
                }
                return list;
            }
            else
                return list;
        }

        /// <summary>
        /// Builds one delete statement per PIN, each ending in a semicolon, and passes the joined
        /// text in a single Exec_S_Access call; pins ["5","9"] give two statements, and an empty
        /// list gives an empty string.
        /// </summary>
        public static int Delete(List<string> pins)
        {
            string strSql = "";
            for (int i = 0; i < pins.Count; i++)
            {
                strSql = strSql+ "delete from UserInfo where " + SqliteHelper.GetIntSQLFun("PIN") + "  = " + CommonClass.T11.QuotedStr(pins[i]) + ";";
            }

            return SqliteHelper.Exec_S_Access(strSql);
        }


        /// <summary>
        /// Empties the table, since there is no where clause.
        /// </summary>
        public static int ClearAll()
        {
            string strSql = "delete from UserInfo";
            return SqliteHelper.Exec_S_Access(strSql);
        }
    }
}
