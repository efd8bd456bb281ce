/*
 * Mirrors OptFPVer9 for the Face table. Queries go through CommonClass.T11.OpenRecordSet and each
 * DataRow becomes a new Face, while inserts and deletes are SQL text run by
 * SqliteHelper.Exec_S_Access. The readers return an empty list rather than null when no table
 * comes back. Values are written into the SQL as text from QuotedStr or IntAsStrF, and PIN filters
 * compare with the expression SqliteHelper.GetIntSQLFun wraps around the PIN column.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;


namespace SelsaVio.DBProcess
{
    public class OptFace
    {
        /// <summary>
        /// Columns are read by name from select *, so a Face table lacking any of the eight mapped
        /// columns makes the row indexer throw.
        /// </summary>
        public static List<Face> Get()
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select * ");
            strSql.Append("  from Face ");

            List<Face> list = new List<Face>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                Face fp = null;
                foreach (DataRow dr in dt.Rows)
                {
                    fp = new Face();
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
        /// For keys ["3","7"] and method "ID", the filter becomes ID in (...) with each key as
        /// QuotedStr returned it. "PIN" filters the PIN expression the same way. Any other method,
        /// including "pin", leaves the query unfiltered.
        /// </summary>
        public static List<Face> Get(List<string> keys,string method)
        {
            StringBuilder strSql = new StringBuilder();
            // Quoting runs before method is looked at, so a null keys list throws even when no
            // filter would be added.
            string ids = string.Join(",", keys.Select(k => CommonClass.T11.QuotedStr(k)));
            strSql.Append("select * ");
            strSql.Append("  from Face ");

            if (method == "ID")
            {
                strSql.Append(string.Format("  where ID in ({0}) ", ids));
            }
            else if (method == "PIN")
            {
                strSql.Append(string.Format("  where " + SqliteHelper.GetIntSQLFun("PIN") + "  in ({0}) ", ids));
            }

            List<Face> list = new List<Face>();
            DataTable dt = CommonClass.T11.OpenRecordSet(strSql.ToString());
            if (dt != null)
            {
                Face fp = null;
                foreach (DataRow dr in dt.Rows)
                {
                    fp = new Face();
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
        /// 从数据库里取得用户的人脸模版数
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static int GetUserFaceCountFromDB(string userid)
        {
            // The single count(*) row is returned on the first pass of the loop; the final 0
            // covers a null table or an empty one.
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select count(*) from Face");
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

        public static int Add(Face face)
        {
            return AddAccess(face);
        }
        public static int AddAccess(Face face)
        {
            string sql = "";
            try
            {
                // Here the ID placeholder is uppercase @ID, unlike the fingerprint insert; Replace
                // is case-sensitive, so the token in the SQL text and the one passed to Replace
                // must keep the same case.
                sql = "insert into Face([ID],[PIN],[FID],[Size],[Valid],[TmpStr],[Version],[Reserved]) values (@ID,@PIN,@FID,@Size,@Valid,@TmpStr,@Version,@Reserved) ";

                // face.ID is written as given, so the caller picks the ID; nothing here assigns
                // one.
                sql = sql.Replace("@ID", CommonClass.T11.IntAsStrF(face.ID));
                sql = sql.Replace("@PIN", CommonClass.T11.QuotedStr(face.PIN));
                sql = sql.Replace("@FID", CommonClass.T11.QuotedStr(face.FID));
                sql = sql.Replace("@Size", CommonClass.T11.IntAsStrF(face.Size));
                sql = sql.Replace("@Valid", CommonClass.T11.QuotedStr(face.Valid));
                sql = sql.Replace("@TmpStr", CommonClass.T11.QuotedStr(face.TmpStr));
                sql = sql.Replace("@Version", CommonClass.T11.QuotedStr(face.Version));
                sql = sql.Replace("@Reserved", CommonClass.T11.IntAsStrF(face.Reserved));
                return SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                // Errors are logged through CommonClass.ConsoleWrite and reported as 0 instead of
                // being rethrown.
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
            return 0;
        }

        /// <summary>
        /// One statement removes every face row whose PIN expression matches any of the given PINs;
        /// an empty list produces an empty in () list.
        /// </summary>
        public static int Delete(List<string> pins)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("delete from Face ");
            strSql.Append(string.Format("  where "+SqliteHelper.GetIntSQLFun("PIN")+" in ({0}) ", string.Join(",", pins.Select(p => CommonClass.T11.QuotedStr(p)))));

            return SqliteHelper.Exec_S_Access(strSql.ToString());
        }

        /// <summary>
        /// Removes every Face row, since there is no where clause.
        /// </summary>
        public static int ClearAll()
        {
            string strSql = "delete from Face";
            return SqliteHelper.Exec_S_Access(strSql);
        }
    }
}
