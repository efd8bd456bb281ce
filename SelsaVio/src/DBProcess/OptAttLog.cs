/*
 * Reads and writes attendance punches in the AttLog table. Get and GetAttlogByTime build a select,
 * run it through CommonClass.T11.OpenRecordSet and copy each DataRow into a new AttLog, newest
 * punch first; a null table yields an empty list. Add first gives the record the next ID and
 * inserts it into AttLog. It then appends the punch to the transfer log file named in the shared
 * CommonClass.gConnRec, and finally inserts a copy into ZKAttlog. ClearAll empties AttLog only and
 * leaves ZKAttlog untouched.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Globalization;
using System.Linq;
using System.Text;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// 提供考勤数据的数据库操作。包括考勤数据获取。
    /// </summary>
    public class OptAttLog
    {
        /// <summary>
        /// 获取全部的考勤记录
        /// </summary>
        /// <returns></returns>
        public static List<AttLog> Get()
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("select * ");
            sbSql.Append("  from AttLog order by AttTime desc");

            // A null result from OpenRecordSet is handled as no rows, so to the caller a failed
            // query looks the same as an empty table.
            var dt = CommonClass.T11.OpenRecordSet(sbSql.ToString());

            var rt = new List<AttLog>();
            if (dt != null)
            {
                AttLog tt;
                foreach (DataRow dr in dt.Rows)
                {
                    tt = new AttLog();
                    tt.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    tt.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    // An AttTime that Convert.ToDateTime cannot read is skipped rather than
                    // dropping the row, so the record keeps whatever AttTime a new AttLog holds.
                    try
                    {
                        tt.AttTime = Convert.ToDateTime(dr["AttTime"]);
                    }
                    catch { }
                    tt.Status = CommonClass.T11.AsstringF(dr["Status"]);
                    tt.Verify = CommonClass.T11.AsstringF(dr["Verify"]);
                    tt.WorkCode = CommonClass.T11.AsstringF(dr["WorkCode"]);
                    tt.Reserved1 = CommonClass.T11.AsstringF(dr["Reserved1"]);
                    tt.Reserved2 = CommonClass.T11.AsstringF(dr["Reserved2"]);
                    tt.DeviceID = CommonClass.T11.AsstringF(dr["DeviceID"]);
                    rt.Add(tt);
                }
            }
            return rt;
        }
        /// <summary>
        /// userid must not be null, because Trim is called on it. devsn is only read when userid is
        /// blank, so a non-blank userid makes the device filter be ignored entirely.
        /// </summary>
        public static List<AttLog> GetAttlogByTime(string starttime, string endtime, string userid, string devsn)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("select * from AttLog");

            // Each stored AttTime becomes a day number year*10000 + month*100 + day, so its time
            // of day drops out; for month 3, day 5 that adds 305 to year*10000. Both bounds are
            // inclusive, and DateToInt must use the same scale for the comparison to hold.
            // Unparsable start or end text makes Convert.ToDateTime throw.
            sbSql.Append(" where ((Year(AttTime) * 10000 + Month(AttTime) * 100 + Day(AttTime))>=" + CommonClass.T11.DateToInt(Convert.ToDateTime(starttime)).ToString() + " )and ((Year(AttTime) * 10000 + Month(AttTime) * 100 + Day(AttTime))<=" + CommonClass.T11.DateToInt(Convert.ToDateTime(endtime)).ToString() + ")");
            if (userid.Trim() != "")
            {
                long pinValue;
                // A numeric userid is written as a bare integer, so " 0042 " becomes 42 and is
                // compared through GetIntSQLFun. Anything else, such as "A12", is compared as
                // quoted text built from the untrimmed input.
                string pinText = long.TryParse(userid.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out pinValue) ? pinValue.ToString(CultureInfo.InvariantCulture) : CommonClass.T11.QuotedStr(userid);
                sbSql.Append(" and " + SqliteHelper.GetIntSQLFun("PIN") + "=" + pinText);
            }
            else
            {
                if (devsn.Trim() != "")
                {
                    decimal devValue;
                    // NumberStyles.Number also accepts thousands separators and a decimal point,
                    // so "1,234.50" becomes 1234.50 and is compared through GetCurrencySQLFun. A
                    // non-numeric serial falls back to the quoted untrimmed text.
                    string devText = decimal.TryParse(devsn.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out devValue) ? devValue.ToString(CultureInfo.InvariantCulture) : CommonClass.T11.QuotedStr(devsn);
                    sbSql.Append("  and "+ SqliteHelper.GetCurrencySQLFun("DeviceID") +"=" + devText);
                }
            }
            sbSql.Append(" order by AttTime desc");
            var dt = CommonClass.T11.OpenRecordSet(sbSql.ToString());
            var rt = new List<AttLog>();
            // The SQL is logged only when the table is null; the method still returns an empty
            // list in that case.
            if (dt == null)
                CommonClass.ConsoleWrite("Error" + sbSql.ToString());
            if (dt != null)
            {
                AttLog tt;
                foreach (DataRow dr in dt.Rows)
                {
                    tt = new AttLog();
                    tt.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    tt.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    try
                    {
                        tt.AttTime = Convert.ToDateTime(dr["AttTime"]);
                    }
                    catch { }
                    tt.Status = CommonClass.T11.AsstringF(dr["Status"]);
                    tt.Verify = CommonClass.T11.AsstringF(dr["Verify"]);
                    tt.WorkCode = CommonClass.T11.AsstringF(dr["WorkCode"]);
                    tt.Reserved1 = CommonClass.T11.AsstringF(dr["Reserved1"]);
                    tt.Reserved2 = CommonClass.T11.AsstringF(dr["Reserved2"]);
                    tt.DeviceID = CommonClass.T11.AsstringF(dr["DeviceID"]);
                    rt.Add(tt);
                }
            }
            return rt;
        }

        /// <summary>
        /// 清除所有的到数据库中来的考勤记录数据
        /// </summary>
        /// <returns></returns>
        public static int ClearAll()
        {
            string strSql = "delete from AttLog";
            return SqliteHelper.Exec_S_Access(strSql);
        }



        /// <summary>
        /// 添加考勤记录数据
        /// </summary>
        /// <param name="attlog"></param>
        /// <returns></returns>
        public static int Add(AttLog attlog)
        { 
            // The caller's object receives its new ID here, before the insert, so it keeps that ID
            // even when the insert fails.
            attlog.ID = CommonClass.T11.Get_Next_ID_S("AttLog", "ID","");
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("insert into AttLog(");
            sbSql.Append("[PIN] , [AttTime] , [Status] , [Verify] , [WorkCode] , [Reserved1] , [Reserved2] , [DeviceID] , [ID]");
            sbSql.Append(") values (");
            sbSql.Append("@PIN,@AttTime,@Status,@Verify,@WorkCode,@Reserved1,@Reserved2,@DeviceID,@id");
            sbSql.Append(") ");
            string sql = sbSql.ToString();

            // Replace swaps every occurrence, so each placeholder must stay unique and must not be
            // the start of another; the lowercase @id matches none of the other names.
            sql = sql.Replace("@id", CommonClass.T11.AsstringF(attlog.ID));
            sql = sql.Replace("@PIN", CommonClass.T11.QuotedStr(attlog.PIN));
            sql = sql.Replace("@AttTime", SqliteHelper.SqlAccessSqlDatetime(attlog.AttTime));
            sql = sql.Replace("@Status", CommonClass.T11.QuotedStr(attlog.Status));
            sql = sql.Replace("@Verify", CommonClass.T11.QuotedStr(attlog.Verify));
            sql = sql.Replace("@WorkCode", CommonClass.T11.QuotedStr(attlog.WorkCode));
            sql = sql.Replace("@Reserved1", CommonClass.T11.QuotedStr(attlog.Reserved1));
            sql = sql.Replace("@Reserved2", CommonClass.T11.QuotedStr(attlog.Reserved2));
            sql = sql.Replace("@DeviceID", CommonClass.T11.QuotedStr(attlog.DeviceID));
            // A failed AttLog insert is logged and makes the method return 0. The transfer log and
            // ZKAttlog are still written afterwards.
            int rt = 0;
            try
            {
                CommonClass.ConsoleWrite(sql);
                rt = SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                CommonClass.ConsoleWrite(sql);
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
            // The transfer-log record carries the punch fields as text. AttTime goes through
            // DateTimeTostr, the same conversion later stored in ZKAttlog.AttTime.
            TPush_record tRecord = new TPush_record();
            tRecord.DeviceID = attlog.DeviceID;
            tRecord.EnrollNumber = attlog.PIN;
            tRecord.Status = attlog.Status;
            tRecord.VerifyMode = attlog.Verify;
            tRecord.WorkCode = attlog.WorkCode;
            tRecord.AttTime = CommonClass.DateTimeTostr(attlog.AttTime);

            // Runs whatever the AttLog insert returned. It sits outside both try blocks, so an
            // exception here ends Add before ZKAttlog is written.
            CommonClass.AddToTransLog(CommonClass.gConnRec.outPutFileName,tRecord);

            //同时插入到另外的一个表 

            try
            {

                // LogDate and logtime come from DateTime.Now, the moment of saving, not the punch
                // time; AttTime holds the punch as text. The method returns this insert's result
                // when the AttLog insert succeeded, and 0 otherwise or if it throws.
                string strAccessSql = "Insert Into   [ZKAttlog]([AttTime] , [DeviceID] , [EnrollNumber] , [LogDate] , [logtime] , [Status] , [VerifyMode] , [WorkCode])" +
                    "Values (" +
                    CommonClass.T11.QuotedStr(CommonClass.DateTimeTostr(attlog.AttTime)) + " , "
                    + CommonClass.T11.QuotedStr(attlog.DeviceID) + " ,"
                    + CommonClass.T11.QuotedStr(attlog.PIN) + " , "
                    + CommonClass.T11.DateToInt(DateTime.Now).ToString() + " , "
                    + CommonClass.T11.TimeToInts(DateTime.Now).ToString() + ", "
                    + CommonClass.T11.QuotedStr(attlog.Status) + " , "
                    + CommonClass.T11.QuotedStr(attlog.Verify) + " , "
                    + CommonClass.T11.QuotedStr(attlog.WorkCode) +
                    ")";
                int zk = SqliteHelper.Exec_S_Access(strAccessSql);
                return rt == 0 ? 0 : zk;
            }
            catch (Exception ex)
            {
                CommonClass.ConsoleWrite("error:" + ex.Message);
                return 0;
            }




        }
    }
}
