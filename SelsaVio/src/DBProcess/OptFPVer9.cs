/*
 * Reads and writes rows of the FPVer9 table by building SQL text, passing queries to
 * CommonClass.T11.OpenRecordSet and changes to SqliteHelper.Exec_S_Access. Both readers copy each
 * DataRow's eight columns into a new FPVer9. When OpenRecordSet gives back no table, they return
 * an empty list and never null. Values reach the SQL as text produced by QuotedStr or IntAsStrF.
 * Every PIN match compares against the expression SqliteHelper.GetIntSQLFun builds around the PIN
 * column, not against the raw column.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;


namespace SelsaVio.DBProcess
{
    public class OptFPVer9
    {
        /// <summary>
        /// Columns from select * are read by name, so the table must have columns named ID, PIN,
        /// FID, Size, Valid, TmpStr, Version and Reserved; if one is missing, the DataRow indexer
        /// throws ArgumentException.
        /// </summary>
        public static List<FPVer9> Get()
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from FPVer9 ");

            List<FPVer9> list = new List<FPVer9>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            // A null table and a table with no rows both end in the same empty list.
            if (dt != null)
            {
                FPVer9 fp = null;
                foreach (DataRow dr in dt.Rows)
                {
                    fp = new FPVer9();
                    fp.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    fp.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    fp.FID =CommonClass.T11.AsstringF(dr["FID"]);
                    fp.Size =CommonClass.T11.AsIntegerF(dr["Size"]);
                    fp.Valid =CommonClass.T11.AsstringF(dr["Valid"]);
                    fp.TmpStr =CommonClass.T11.AsstringF(dr["TmpStr"]);
                    fp.Version =CommonClass.T11.AsstringF(dr["Version"]);
                    fp.Reserved =CommonClass.T11.AsIntegerF(dr["Reserved"]) ;

                    list.Add(fp);
                }
                return list;
            }
            else
                return list;
        }

        /// <summary>
        /// The keys are quoted before method is checked, so a null keys list throws
        /// ArgumentNullException from Select whatever method is; an empty list produces an empty in
        /// () list.
        /// </summary>
        public static List<FPVer9> Get(List<string> keys,string method)
        {
            StringBuilder strSql = new StringBuilder();
            string ids = string.Join(",", keys.Select(k => CommonClass.T11.QuotedStr(k)));
            strSql.Append("select * ");
            strSql.Append("  from FPVer9 ");

            // The comparison is case-sensitive, so method "id", or any value other than "ID" and
            // "PIN", appends no where clause and the call returns the whole table as Get() does.
            if (method == "ID")
            {
                strSql.Append(string.Format("  where ID in ({0}) ", ids));
            }
            else if (method == "PIN")
            {
                strSql.Append(string.Format("  where " + SqliteHelper.GetIntSQLFun("PIN") + " in ({0}) ", ids));
            }

            List<FPVer9> list = new List<FPVer9>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                FPVer9 fp = null;
                foreach (DataRow dr in dt.Rows)
                {
                    fp = new FPVer9();
                    fp.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    fp.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    fp.FID =CommonClass.T11.AsstringF(dr["FID"]);
                    fp.Size =CommonClass.T11.AsIntegerF(dr["Size"]);
                    fp.Valid =CommonClass.T11.AsstringF(dr["Valid"]);
                    fp.TmpStr =CommonClass.T11.AsstringF(dr["TmpStr"]);
                    fp.Version =CommonClass.T11.AsstringF(dr["Version"]);
                    fp.Reserved =CommonClass.T11.AsIntegerF(dr["Reserved"]);

                    list.Add(fp);
                }
                return list;
            }
            else
                return list;
        }

        /// <summary>
        /// 从数据库里取得用户的指纹模版数
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static int GetUser9FPCountFromDB(string userid)
        {
            // count(*) yields one row, so the loop returns its first cell at once; 0 is returned
            // only when OpenRecordSet gives no table or no rows.
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select count(*) from FPVer9");
            strSql.Append(string.Format("  where " + SqliteHelper.GetIntSQLFun("PIN") + "={0}", CommonClass.T11.QuotedStr(userid)));

            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                foreach (DataRow dr in dt.Rows)
                {
                    return CommonClass.T11.AsIntegerF(dr[0]);
                }
            }
            return 0;
        }

        public static int Add(FPVer9 fp)
        {
            return AddAccess(fp);
        }
        public static int AddAccess(FPVer9 fp)
        {
            string sql = "";
            try
            {
                // The ID column is filled from fp.ID as given, with no next-ID lookup like the one
                // in OptUserInfo.AddAccess, so the caller chooses the ID.
                sql = "insert into FPVer9([ID],[PIN],[FID],[Size],[Valid],[TmpStr],[Version],[Reserved]) values (@id,@PIN,@FID,@Size,@Valid,@TmpStr,@Version,@Reserved) ";

                // string.Replace is ordinal and case-sensitive, and no placeholder here is a
                // prefix of another, so each Replace touches only its own token and the order of
                // the calls does not change the result.
                sql = sql.Replace("@id", CommonClass.T11.IntAsStrF(fp.ID));
                sql = sql.Replace("@PIN", CommonClass.T11.QuotedStr(fp.PIN));
                sql = sql.Replace("@FID", CommonClass.T11.QuotedStr(fp.FID));
                sql = sql.Replace("@Size", CommonClass.T11.IntAsStrF(fp.Size));
                sql = sql.Replace("@Valid", CommonClass.T11.QuotedStr(fp.Valid));
                sql = sql.Replace("@TmpStr", CommonClass.T11.QuotedStr(fp.TmpStr));
                sql = sql.Replace("@Version", CommonClass.T11.QuotedStr(fp.Version));
                sql = sql.Replace("@Reserved", CommonClass.T11.IntAsStrF(fp.Reserved));
                return SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                // Any exception from building or running the insert is written out through
                // CommonClass.ConsoleWrite and turned into a return of 0, so callers see a failure
                // only as a zero result.
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
            return 0;
        }

        /// <summary>
        /// All templates for the given PINs are removed in one statement; a null pins list throws
        /// before any SQL runs.
        /// </summary>
        public static int Delete(List<string> pins)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("delete from FPVer9 ");
            strSql.Append(string.Format("  where " + SqliteHelper.GetIntSQLFun("PIN") + " in ({0}) ", string.Join(",", pins.Select(p => CommonClass.T11.QuotedStr(p)))));

            return SqliteHelper.Exec_S_Access(strSql.ToString());
        }

        public static int ClearAll()
        {
            string strSql = "delete from FPVer9";
            return SqliteHelper.Exec_S_Access(strSql);
        }
    }
}
