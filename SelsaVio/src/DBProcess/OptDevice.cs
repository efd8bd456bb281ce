/*
 * Keeps the server-side Device table in step with the terminals that connect. Readers run a select
 * through CommonClass.T11.OpenRecordSet and copy each row into a Device; writers build SQL text
 * from formatted values and pass it to SqliteHelper.Exec_S_Access. Update finds its row by ID,
 * while Get(devSN), Delete and the stamp, request-time and vendor-name setters find theirs by
 * serial number. Update relies on Get() and AddAccess and replaces a row by delete-then-insert.
 * The stamp reset methods batch one update statement per serial into a single call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// 提供服务器端记录的设备数据库记录操作
    /// </summary>
    public class OptDevice
    {
        /// <summary>
        /// 获取所有设备
        /// </summary>
        /// <returns></returns>
        public static List<Device> Get()
        {
            var rt = new List<Device>();
            // A null table gives an empty list. All rows are returned, in no stated order.
            var dt = CommonClass.T11.OpenRecordSet("Select * From Device ");
            if (dt != null)
            {
                
                Device tt;
                foreach (DataRow dr in dt.Rows)
                {
                    tt = new Device();
                    tt.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    tt.DevSN = CommonClass.T11.AsstringF(dr["DevSN"]);
                    tt.TransInterval = CommonClass.T11.AsstringF(dr["TransInterval"]);
                    tt.TransTimes = CommonClass.T11.AsstringF(dr["TransTimes"]);
                    tt.Encrypt = CommonClass.T11.AsstringF(dr["Encrypt"]);
                    // Unlike the guarded parse in OptAttLog, a LastRequestTime text that
                    // Convert.ToDateTime cannot read throws here. That aborts the whole load, and
                    // Update too, since Update calls Get().
                    tt.LastRequestTime = Convert.ToDateTime(CommonClass.T11.AsstringF(dr["LastRequestTime"]));
                    tt.DevIP = CommonClass.T11.AsstringF(dr["DevIP"]);
                    tt.DevMac = CommonClass.T11.AsstringF(dr["DevMac"]);
                    tt.DevFPVersion = CommonClass.T11.AsstringF(dr["DevFPVersion"]);
                    tt.DevFirmwareVersion = CommonClass.T11.AsstringF(dr["DevFirmwareVersion"]);
                    tt.UserCount = CommonClass.T11.AsIntegerF(dr["UserCount"]);
                    tt.AttCount = CommonClass.T11.AsIntegerF(dr["AttCount"]);
                    tt.DevName = CommonClass.T11.AsstringF(dr["DevName"]);
                    tt.FpCount = CommonClass.T11.AsIntegerF(dr["FpCount"]);
                    tt.TimeZone = CommonClass.T11.AsstringF(dr["TimeZone"]);
                    tt.Timeout = CommonClass.T11.AsIntegerF(dr["Timeout"]);
                    tt.SyncTime = CommonClass.T11.AsIntegerF(dr["SyncTime"]);
                    tt.ATTLOGStamp = CommonClass.T11.AsstringF(dr["ATTLOGStamp"]);
                    tt.OPERLOGStamp = CommonClass.T11.AsstringF(dr["OPERLOGStamp"]);
                    tt.ATTPHOTOStamp = CommonClass.T11.AsstringF(dr["ATTPHOTOStamp"]);
                    tt.ErrorDelay = CommonClass.T11.AsstringF(dr["ErrorDelay"]);
                    tt.Delay = CommonClass.T11.AsstringF(dr["Delay"]);
                    tt.TransFlag = CommonClass.T11.AsstringF(dr["TransFlag"]);
                    tt.Realtime = CommonClass.T11.AsstringF(dr["Realtime"]);
                    tt.VendorName = CommonClass.T11.AsstringF(dr["VendorName"]);
                    rt.Add(tt);
                }
            }
            return rt;
        }
        /// <summary>
        /// 获取所有的设备序列号的集合 字符数组
        /// </summary>
        /// <returns></returns>
        public static List<string> GetAllDevSN()
        {
            var rt = new List<string>();
            var dt = CommonClass.T11.OpenRecordSet("select DevSN From Device ");

            if (dt != null)
            {
                string devsn;
                foreach (DataRow dr in dt.Rows)
                {
                    devsn = CommonClass.T11.AsstringF(dr["DevSN"]);
                    // Rows whose serial converts to empty text are skipped, so the list can be
                    // shorter than the table. Duplicate serials are all kept.
                    if (devsn != "")
                    {
                        rt.Add(devsn);
                    }
                }
            }
            return rt;
        }
        /// <summary>
        /// An unmatched serial, or a null table, returns the freshly constructed Device rather than
        /// null. Callers must test a field such as DevSN to tell a miss from a hit.
        /// </summary>
        public static Device Get(string devSN)
        {
            Device device = new Device();
            // The serial is matched exactly. If several rows match, each overwrites the same
            // object, so the last row wins.
            var dt = CommonClass.T11.OpenRecordSet("Select * From Device where DevSN = " + CommonClass.T11.QuotedStr(devSN));
            if (dt != null)
            {
                foreach (DataRow dr in dt.Rows)
                {
                    device.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    device.DevSN = CommonClass.T11.AsstringF(dr["DevSN"]);
                    device.TransInterval = CommonClass.T11.AsstringF(dr["TransInterval"]);
                    device.TransTimes = CommonClass.T11.AsstringF(dr["TransTimes"]);
                    device.Encrypt = CommonClass.T11.AsstringF(dr["Encrypt"]);
                    // A matching row with an unreadable LastRequestTime throws, and no Device is
                    // returned.
                    device.LastRequestTime = Convert.ToDateTime(CommonClass.T11.AsstringF(dr["LastRequestTime"]));
                    device.DevIP = CommonClass.T11.AsstringF(dr["DevIP"]);
                    device.DevMac = CommonClass.T11.AsstringF(dr["DevMac"]);
                    device.DevFPVersion = CommonClass.T11.AsstringF(dr["DevFPVersion"]);
                    device.DevFirmwareVersion = CommonClass.T11.AsstringF(dr["DevFirmwareVersion"]);
                    device.UserCount = CommonClass.T11.AsIntegerF(dr["UserCount"]);
                    device.AttCount = CommonClass.T11.AsIntegerF(dr["AttCount"]);
                    device.DevName = CommonClass.T11.AsstringF(dr["DevName"]);
                    device.FpCount = CommonClass.T11.AsIntegerF(dr["FpCount"]);
                    device.TimeZone = CommonClass.T11.AsstringF(dr["TimeZone"]);
                    device.Timeout = CommonClass.T11.AsIntegerF(dr["Timeout"]);
                    device.SyncTime = CommonClass.T11.AsIntegerF(dr["SyncTime"]);
                    device.ATTLOGStamp = CommonClass.T11.AsstringF(dr["ATTLOGStamp"]);
                    device.OPERLOGStamp = CommonClass.T11.AsstringF(dr["OPERLOGStamp"]);
                    device.ATTPHOTOStamp = CommonClass.T11.AsstringF(dr["ATTPHOTOStamp"]);
                    device.ErrorDelay = CommonClass.T11.AsstringF(dr["ErrorDelay"]);
                    device.Delay = CommonClass.T11.AsstringF(dr["Delay"]);
                    device.TransFlag = CommonClass.T11.AsstringF(dr["TransFlag"]);
                    device.Realtime = CommonClass.T11.AsstringF(dr["Realtime"]);
                    device.VendorName = CommonClass.T11.AsstringF(dr["VendorName"]);
                }
                return device;
            }
            return device;
        }
        /// <summary>
        /// 添加设备记录。
        /// </summary>
        /// <param name="device">要添加的设备</param>
        /// <returns></returns>
        public static int Add(Device device)
        {
            // Both names share one insert path and return the same value.
            return AddAccess(device);
        }

        /// <summary>
        /// Inserts one full row and returns Exec_S_Access's result. It returns 0 when anything
        /// inside the try throws, including the ID lookup; such failures are logged, not rethrown.
        /// </summary>
        public static int AddAccess(Device device)
        {
            int rt = 0;
            string strSql = "";
            try
            {
                strSql = "insert into Device([ID],[DevSN],[TransInterval],[TransTimes],[Encrypt],[LastRequestTime],[DevIP],[DevMac],[DevFPVersion],[DevFirmwareVersion],[UserCount],[AttCount],[DevName],[FpCount],[TimeZone],[Timeout],[SyncTime],[ATTLOGStamp],[OPERLOGStamp],[ATTPHOTOStamp],[ErrorDelay],[Delay],[TransFlag],[Realtime],[VendorName]) values (@Id,@DevSN,@TransInterval,@TransTimes,@Encrypt,@LastRequestTime,@DevIP,@DevMac,@DevFPVersion,@DevFirmwareVersion,@UserCount,@AttCount,@DevName,@FpCount,@TimeZone,@Timeout,@SyncTime,@ATTLOGStamp,@OPERLOGStamp,@ATTPHOTOStamp,@ErrorDelay,@Delay,@TransFlag,@Realtime,@VendorName) ";
                // A nonzero ID is kept as given, which lets Update reinsert a row under its old
                // ID. Only 0 draws a fresh ID from Get_Next_ID_S, and that ID is also written back
                // into the caller's object.
                if (device.ID == 0)
                    device.ID = CommonClass.T11.Get_Next_ID_S("Device", "Id","");
                // Replace swaps every occurrence, so each placeholder must stay unique and must
                // not be the start of another. @Delay and @ErrorDelay stay apart because "@Delay"
                // does not occur inside "@ErrorDelay".
                strSql = strSql.Replace("@Id", device.ID.ToString());
                CommonClass.ConsoleWrite("error:" + CommonClass.T11.QuotedStr(device.DevSN));
                strSql = strSql.Replace("@DevSN", CommonClass.T11.QuotedStr(device.DevSN));
                strSql = strSql.Replace("@TransInterval", CommonClass.T11.QuotedStr(device.TransInterval));
                strSql = strSql.Replace("@TransTimes", CommonClass.T11.QuotedStr(device.TransTimes));
                strSql = strSql.Replace("@Encrypt", CommonClass.T11.QuotedStr(device.Encrypt));
                strSql = strSql.Replace("@LastRequestTime", SqliteHelper.SqlAccessSqlDatetime(device.LastRequestTime));
                strSql = strSql.Replace("@DevIP", CommonClass.T11.QuotedStr(device.DevIP));
                strSql = strSql.Replace("@DevMac", CommonClass.T11.QuotedStr(device.DevMac));
                strSql = strSql.Replace("@DevFPVersion", CommonClass.T11.QuotedStr(device.DevFPVersion));
                strSql = strSql.Replace("@DevFirmwareVersion", CommonClass.T11.QuotedStr(device.DevFirmwareVersion));
                // Counts and timing values go in unquoted through IntAsStrF, text columns through
                // QuotedStr, and the date through SqlAccessSqlDatetime. A new column needs a name
                // in the column list and a placeholder at the same position in the values list.
                strSql = strSql.Replace("@UserCount", CommonClass.T11.IntAsStrF(device.UserCount));
                strSql = strSql.Replace("@AttCount", CommonClass.T11.IntAsStrF(device.AttCount));
                strSql = strSql.Replace("@DevName", CommonClass.T11.QuotedStr(device.DevName));
                strSql = strSql.Replace("@FpCount", CommonClass.T11.IntAsStrF(device.FpCount));
                strSql = strSql.Replace("@TimeZone", CommonClass.T11.QuotedStr(device.TimeZone));
                strSql = strSql.Replace("@Timeout", CommonClass.T11.IntAsStrF(device.Timeout));
                strSql = strSql.Replace("@SyncTime", CommonClass.T11.IntAsStrF(device.SyncTime));
                strSql = strSql.Replace("@ATTLOGStamp", CommonClass.T11.QuotedStr(device.ATTLOGStamp));
                strSql = strSql.Replace("@OPERLOGStamp", CommonClass.T11.QuotedStr(device.OPERLOGStamp));
                strSql = strSql.Replace("@ATTPHOTOStamp", CommonClass.T11.QuotedStr(device.ATTPHOTOStamp));
                strSql = strSql.Replace("@ErrorDelay", CommonClass.T11.QuotedStr(device.ErrorDelay));
                strSql = strSql.Replace("@Delay", CommonClass.T11.QuotedStr(device.Delay));
                strSql = strSql.Replace("@TransFlag", CommonClass.T11.QuotedStr(device.TransFlag));
                strSql = strSql.Replace("@Realtime", CommonClass.T11.QuotedStr(device.Realtime));
                strSql = strSql.Replace("@VendorName", CommonClass.T11.QuotedStr(device.VendorName));
                rt = SqliteHelper.Exec_S_Access(strSql);
                CommonClass.ConsoleWrite("error:" + strSql);
            }
            catch (Exception ex)
            {
                CommonClass.ConsoleWrite("error:" + strSql);
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
            return rt;
        }


        /// <summary>
        /// 按照数据状态更新设备配置信息
        /// </summary>
        /// <param name="device">设备参数信息</param>
        /// <returns></returns>
        public static int Update(Device device)
        {
            // The whole row is replaced, so every field of device must already hold its intended
            // value, not just the changed ones. The delete and the insert are separate statements,
            // so when the insert fails the old row is written back. With ID 0 the delete matches
            // nothing and AddAccess assigns a new ID.
            Device old = Get().Find(d => d.ID == device.ID);
            // The snapshot in old is taken before this delete, so a failed insert still has the
            // previous row to write back. Deleting first also keeps the reinsert under the same ID
            // from meeting the old row.
            SqliteHelper.Exec_S_Access("delete from Device  where [ID]="+device.ID.ToString());
            int rt = AddAccess(device);
            if (rt == 0 && old != null) AddAccess(old);
            return rt;
        }

        /// <summary>
        /// 更新考勤信息时间戳
        /// </summary>
        /// <param name="stamp"></param>
        /// <param name="devSN"></param>
        public static void UpdateATTLOGStamp(string stamp, string devSN)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            sbSql.Append(" ATTLOGStamp =  " + CommonClass.T11.QuotedStr(stamp));
            // The serial is matched exactly with "=", as in Get(devSN). An unknown serial changes no
            // row and raises no error.
            sbSql.Append(" where DevSN= " + CommonClass.T11.QuotedStr(devSN));
            SqliteHelper.Exec_S_Access(sbSql.ToString());
        }
        /// <summary>
        /// 将所有连接到服务器的设备的时间戳设置为0
        /// </summary>
        /// <param name="snList"></param>
        public static void SetZeroATTLOGStamp(List<string> snList)
        {

            // For two serials A and B, the batch is the same update text twice, each copy ending
            // in one quoted serial and a semicolon. An empty list sends an empty string, and any
            // exception from the call is swallowed.
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            sbSql.Append(" ATTLOGStamp = '0' ");
            // The where clause is left open so that each serial can be appended to its own copy of
            // the statement.
            sbSql.Append(" where DevSN= ");

            string sql = sbSql.ToString();

            string sqlAll = "";

            for (int i = 0, len = snList.Count; i < len; i++)
            {
                sqlAll = sqlAll + sql + CommonClass.T11.QuotedStr(snList[i]) + ";";
            }
            try
            {
                SqliteHelper.Exec_S_Access(sqlAll);
            }
            catch
            {
            }
        }

        /// <summary>
        /// 更新工作记录时间戳
        /// </summary>
        /// <param name="stamp"></param>
        /// <param name="devSN"></param>
        public static void UpdateOPERLOGStamp(string stamp, string devSN)
        {
            // Same shape as UpdateATTLOGStamp but writes OPERLOGStamp. Exceptions from
            // Exec_S_Access are not caught here and reach the caller.
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            sbSql.Append(" OPERLOGStamp =  " + CommonClass.T11.QuotedStr(stamp));
            sbSql.Append(" where DevSN= " + CommonClass.T11.QuotedStr(devSN));
            SqliteHelper.Exec_S_Access(sbSql.ToString());
        }
        /// <summary>
        /// 更新客户端考勤照片的存储信息时间戳
        /// </summary>
        /// <param name="stamp"></param>
        /// <param name="devSN"></param>
        public static void UpdateATTPHOTOStamp(string stamp, string devSN)
        {
            // Writes ATTPHOTOStamp for the exactly matching serial only. An unknown serial updates
            // nothing, and the method reports no result.
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            sbSql.Append(" ATTPHOTOStamp = " + CommonClass.T11.QuotedStr(stamp));
            sbSql.Append(" where DevSN=" + CommonClass.T11.QuotedStr(devSN));
            SqliteHelper.Exec_S_Access(sbSql.ToString());
        }

        /// <summary>
        /// 将时间戳设置为0
        /// </summary>
        /// <param name="snList"></param>
        public static void SetZeroStamp(List<string> snList)
        {

            // Resets all three stamps to the text '0' with one statement per serial, batched and
            // error-swallowed as in SetZeroATTLOGStamp, so each listed device's stamps read '0'
            // afterwards.
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            sbSql.Append(" OPERLOGStamp = '0', ");
            sbSql.Append(" ATTLOGStamp = '0', ");
            sbSql.Append(" ATTPHOTOStamp = '0' ");
            sbSql.Append(" where DevSN=");

            string sql = sbSql.ToString();

            string sqlAll = "";

            for (int i = 0, len = snList.Count; i < len; i++)
            {
                sqlAll = sqlAll + sql + CommonClass.T11.QuotedStr(snList[i]) + ";";
            }
            try
            {
                SqliteHelper.Exec_S_Access(sqlAll);
            }
            catch
            {
            }
        }
        /// <summary>
        /// 设置设备最近一次请求时间。
        /// </summary>
        /// <param name="DevSN"></param>
        public static void SetLastRequestTime(string DevSN)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            // The stored time is the server's local DateTime.Now at the moment of this call, not a
            // time sent by the device. It is formatted by SqlAccessSqlDatetime, the same way as in
            // AddAccess.
            sbSql.Append(" LastRequestTime =" + SqliteHelper.SqlAccessSqlDatetime(DateTime.Now));
            sbSql.Append(" where DevSN=" + CommonClass.T11.QuotedStr(DevSN));
            SqliteHelper.Exec_S_Access(sbSql.ToString());
        }
        /// <summary>
        /// 更新设备数据记录
        /// </summary>
        /// <param name="sn">设备序列号</param>
        /// <param name="vendorName">要更新的名称</param>
        public static void UpdateVendorName(string sn, string vendorName)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("update Device set ");
            // Only VendorName changes; every other column of the matching rows is left as is,
            // unlike Update, which rewrites the whole row.
            sbSql.Append(" VendorName =" + CommonClass.T11.QuotedStr(vendorName));
            sbSql.Append(" where DevSN=" + CommonClass.T11.QuotedStr(sn));
            SqliteHelper.Exec_S_Access(sbSql.ToString());
        }

        /// <summary>
        /// 从本地数据库中删除那些连接到服务器的设备
        /// </summary>
        /// <param name="snList"></param>
        /// <returns></returns>
        public static int Delete(List<string> snList)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("delete from Device ");
            // The text from Tools.UnionString is placed verbatim inside the IN parentheses, so
            // that helper alone decides how serials are quoted and what an empty list produces.
            // The method returns Exec_S_Access's result.
            sbSql.Append(string.Format("  where DevSN in ({0}) ", Tools.UnionString(snList)));
            return SqliteHelper.Exec_S_Access(sbSql.ToString());
        }
        /// <summary>
        /// 清除所有连接到服务器的设备信息
        /// </summary>
        /// <returns></returns>
        public static int ClearAll()
        {
            // Removes every device row without touching AttLog or ZKAttlog, so stored punches keep
            // their DeviceID text after their device is gone.
            string strSql = "delete from Device";
            return SqliteHelper.Exec_S_Access(strSql);
        }
    }
}
