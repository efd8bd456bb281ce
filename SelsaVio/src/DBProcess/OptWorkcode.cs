/*
 * Manages the Workcode table in two styles. Add, Update, Get and Delete bind values as
 * SQLiteParameter objects and run through SqliteHelper.ExecuteNonQuery or ExecuteReader. AddAccess
 * instead splices values into SQL text for SqliteHelper.Exec_S_Access. Both readers map ID,
 * workcode and workname through a SQLiteDataReader that a using block disposes, even on an early
 * return.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;
using System.Text;


namespace SelsaVio.DBProcess
{
    public class OptWorkcode
    {
        /// <summary>
        /// The insert names only workcode and workname, so this method does not write the ID
        /// column, whereas AddAccess writes workcode.ID explicitly.
        /// </summary>
        public static int Add(Workcode workcode)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("insert into Workcode(workcode,workname) values(@workcode,@workname)");

            SQLiteParameter[] parameters = {   
					new SQLiteParameter("@workcode", workcode.WorkCode),
					new SQLiteParameter("@workname", workcode.WorkName)};

            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql.ToString(), parameters);
        }



        /// <summary>
        /// Returns nothing and swallows any exception after logging its message, so a caller cannot
        /// tell whether the row was inserted.
        /// </summary>
        public static void AddAccess(Workcode workcode)
        {
            try
            {
                string sql = "insert into Workcode([ID],workcode,workname) values(@id,@workcode,@workname)";

                sql = sql.Replace("@id", CommonClass.T11.IntAsStrF(workcode.ID));
                sql = sql.Replace("@workcode", CommonClass.T11.QuotedStr(workcode.WorkCode));
                sql = sql.Replace("@workname", CommonClass.T11.QuotedStr(workcode.WorkName));

                SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
        }

        public static int Update(Workcode workcode)
        {
            StringBuilder strSql = new StringBuilder();
            // Rows are matched by workcode, so only the name can change, and every row with that
            // code is updated.
            strSql.Append("update Workcode set workname=@workname ");
            strSql.Append("where workcode=@workcode");

            SQLiteParameter[] parameters = {   
					new SQLiteParameter("@workname", workcode.WorkName),
					new SQLiteParameter("@workcode", workcode.WorkCode)};

            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql.ToString(), parameters);
        }

        public static Workcode Get(string code)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from Workcode ");
            strSql.Append("  where workcode=@workcode ");

            SQLiteParameter[] parameters = new SQLiteParameter[1];
            parameters[0] = new SQLiteParameter("@workcode", code);

            // The object is created before the query, so a code with no row yields an empty
            // Workcode rather than null; only the first matching row is read.
            Workcode workcode = new Workcode();
            using (SQLiteDataReader dr = SqliteHelper.ExecuteReader(strSql.ToString(), parameters))
            {
                while (dr.Read())
                {
                    workcode.ID = dr.GetInt32(dr.GetOrdinal("ID"));
                    workcode.WorkCode = dr.GetString(dr.GetOrdinal("workcode"));
                    // A NULL workname leaves WorkName at its default, while ID and workcode are
                    // read with no NULL check.
                    if (!dr.IsDBNull(dr.GetOrdinal("workname")))
                    {
                        workcode.WorkName = dr.GetString(dr.GetOrdinal("workname"));
                    }

                    return workcode;
                }
                return workcode;
            }
        }

        public static List<Workcode> Get()
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from Workcode ");

            List<Workcode> list = new List<Workcode>();
            using (SQLiteDataReader dr = SqliteHelper.ExecuteReader(strSql.ToString()))
            {
                while (dr.Read())
                {
                    Workcode workcode = new Workcode();
                    workcode.ID = dr.GetInt32(dr.GetOrdinal("ID"));
                    workcode.WorkCode = dr.GetString(dr.GetOrdinal("workcode"));
                    if (!dr.IsDBNull(dr.GetOrdinal("workname")))
                    {
                        workcode.WorkName = dr.GetString(dr.GetOrdinal("workname"));
                    }

                    list.Add(workcode);
                }
                return list;
            }
        }

        public static int Delete(List<string> codes)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("delete from Workcode ");
            List<string> names = new List<string>();
            List<SQLiteParameter> parameters = new List<SQLiteParameter>();
            for (int i = 0; i < codes.Count; i++)
            {
                names.Add("@code" + i);
                parameters.Add(new SQLiteParameter("@code" + i, codes[i]));
            }
            strSql.Append(string.Format("  where workcode in ({0}) ", string.Join(",", names)));

            return SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, strSql.ToString(), parameters.ToArray());
        }

        public static int ClearAll()
        {
            string strSql = "delete from Workcode";
            // This call passes only the SQL text, not SqliteHelper.ConnString as the other changes
            // do.
            return SqliteHelper.ExecuteNonQuery(strSql);
        }
    }
}
