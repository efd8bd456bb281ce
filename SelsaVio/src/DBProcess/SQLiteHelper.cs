/*
 * Moves data between a local SQLite file and an Access database and wraps common SQLite command
 * calls. openDataBase creates the SQLite tables and indexes, then empties them. The migrate
 * methods copy rows either from Access into SQLite through a data adapter, or from a SQLite reader
 * back into Access with one parameterized insert per row. The ExecuteNonQuery, ExecuteScalar and
 * ExecuteReader overloads all funnel into PrepareCommand, which opens the connection when needed
 * and attaches any transaction and parameters. Overloads that take only command text use
 * connString, and the date and cast helpers choose Access or other syntax from
 * CommonClass.gConnRec.ISAccess.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SQLite;
using System.Data;
using System.Data.OleDb;
using SelsaVio;
using System.Data.Common;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// Holds only static members, so callers use it without creating an instance.
    /// </summary>
    public sealed class SqliteHelper
    {
        /// <summary>
        /// Separator arrays for string.Split; delimsemi splits multi-statement SQL in
        /// Exec_S_Access.
        /// </summary>
        public static char[] delimcomma = new char[] { ',' };
        public static char[] delimsemi = new char[] { ';' };
        public static char[] delimpipe = new char[] { '|' };
        public static char[] delimlbr = new char[] { '[' };
        public static char[] delimrbr = new char[] { ']' };
        public static char[] delimnewline = new char[] { '\n' };
        /// <summary>
        /// Evaluated once, when the class is first used, so the database path follows the working
        /// directory at that moment and later directory changes do not move it. Every helper here
        /// that takes no connection argument uses this file.
        /// </summary>
        public static string connString = "Data Source=" + Environment.CurrentDirectory + "\\" + "pushdb.db";

        /// <summary>
        /// 从Access迁移到SQLite内表
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="TableName"></param>
        /// <param name="FieldsNames"></param>
        public static void MigrateDBFromIntime(SQLiteConnection connection, string TableName, string FieldsNames)
        {
            try
            {
                string sSql = "Select " + FieldsNames + " From  " + TableName;
                DataTable pData = new DataTable();
                using (OleDbDataAdapter pDataAdaper = new OleDbDataAdapter(sSql, CommonClass.T11.GetConnectionString()))
                {
                    // With AcceptChangesDuringFill off, filled rows stay in the Added state, so
                    // Update below treats each one as a new row and runs the insert command for
                    // it. With it on, the rows would count as unchanged and nothing would be
                    // written.
                    pDataAdaper.AcceptChangesDuringFill = false;
                    pDataAdaper.Fill(pData);
                }
                // The same SELECT is given to the SQLite adapter so the command builder can derive
                // the target table and columns for its INSERT; no data is read through it here.
                using (SQLiteDataAdapter pAdapter = new SQLiteDataAdapter(sSql, connString))
                {
                    SQLiteCommandBuilder cmdBld = new SQLiteCommandBuilder(pAdapter);
                    pAdapter.InsertCommand = cmdBld.GetInsertCommand();
                    pAdapter.Update(pData);
                }
            }
            catch (Exception ex)
            {
                // A failure in reading or writing is only logged; the method returns normally and
                // rows already inserted stay.
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
        }
        /// <summary>
        /// 转换日期类型值为Access类型的值
        /// </summary>
        /// <param name="dateDate"></param>
        /// <returns></returns>
        public static string SqlAccessSqlDate(DateTime dateDate)
        {
            // Month and day are not zero-padded: month 3 and day 5 come out as /3/5, between #
            // signs as Access date literals require.
            return "#" + dateDate.Year.ToString() + "/" + dateDate.Month.ToString() + "/" + dateDate.Day.ToString() + "#";
        }
        /// <summary>
        /// 转换日期时间类型值为目标数据库类型的值
        /// </summary>
        /// <param name="dateDate"></param>
        /// <returns></returns>
        public static string SqlAccessSqlDatetime(DateTime dateDate)
        {
            // Non-Access targets get a quoted 'Y-M-D h:m:s' text literal, while Access gets the
            // same parts with slashes between # signs. Hour, minute and second go through
            // T11.Int2Str with a width argument of 2; year, month and day use plain ToString.
            if (SelsaVio.CommonClass.gConnRec.ISAccess != true)
            {
                return "'" + dateDate.Year.ToString() + "-" + dateDate.Month.ToString() + "-" + dateDate.Day.ToString() + " " + SelsaVio.CommonClass.T11.Int2Str(dateDate.Hour, 2) + ":" + SelsaVio.CommonClass.T11.Int2Str(dateDate.Minute, 2) + ":" + SelsaVio.CommonClass.T11.Int2Str(dateDate.Second, 2) + "'";
            }
            else
            {
                return "#" + dateDate.Year.ToString() + "/" + dateDate.Month.ToString() + "/" + dateDate.Day.ToString() + " " + SelsaVio.CommonClass.T11.Int2Str(dateDate.Hour, 2) + ":" + SelsaVio.CommonClass.T11.Int2Str(dateDate.Minute, 2) + ":" + SelsaVio.CommonClass.T11.Int2Str(dateDate.Second, 2) + "#";
            }
        }

        public static void MigrateDevicesToAccess()
        {
            try
            {
                // An exception from reading or from any insert stops the loop. Devices added
                // before it remain in Access, and the error is discarded.
                List<Device> lstDevice = OptDevice.Get();
                for (int i = 0; i < lstDevice.Count ; i++)
                {
                    OptDevice.AddAccess(lstDevice[i]);
                }
              
            }
            catch (Exception)
            {

                
            }
        }
        public static void MigrateUsersToAccess()
        {
            // Each record group has its own try block, so a failure in faces does not stop
            // fingerprints or users from being copied. The order is faces, version 10
            // fingerprints, version 9 fingerprints, then user info. Within a group, the first
            // failing record ends that group.
            try
            {
                List<Face> lstFace = OptFace.Get();
                foreach (Face m in lstFace)
                {
                    OptFace.AddAccess(m);
                }
            }
            catch
            {

            }
            try
            {
                List<FPVer10> lstFP = OptFPVer10.Get();
                foreach (FPVer10 m in lstFP)
                {
                    OptFPVer10.AddAccess(m);
                }
            }
            catch
            {

            }
            try
            {
                List<FPVer9> lstFP = OptFPVer9.Get();
                foreach (FPVer9 m in lstFP)
                {
                    OptFPVer9.AddAccess(m);
                }
            }
            catch
            {

            }
            try
            {
                List<UserInfo> lstUserInfo = OptUserInfo.Get();
                foreach (UserInfo m in lstUserInfo)
                {
                    OptUserInfo.AddAccess(m);
                }
            }
            catch
            {

            }

        }
        public static void MigrateWorkcodeToAccess()
        {
            try
            {
                // Reads all work codes and adds each one to Access; the first exception ends the
                // copy and is discarded.
                List<Workcode> lstWorkcode = OptWorkcode.Get();
                foreach (Workcode m in lstWorkcode)
                {
                    OptWorkcode.AddAccess(m);
                }
            }
            catch
            {

            }
        }
        public static void MigrateAttLogToAccess()
        {
        }
        /// <summary>
        /// 根据表名,从SQLITE迁移到Access
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="TableName"></param>
        /// <param name="FieldsNames"></param>
        public static void MigrateDBToIntime(SQLiteConnection connection, string TableName, string FieldsNames)
        {
            // Copies rows from a SQLite table into the Access table of the same name. Each row
            // gets its own parameterized INSERT, with column names taken from the reader.
            StringBuilder strSql = new StringBuilder();
            strSql.Append("select " + FieldsNames + " from " + TableName);
            string sbInsert = "";

            // The Access connection opens only when the first row with columns is inserted, and it
            // closes when the using block ends. The reader closes its own SQLite connection on
            // dispose, because ExecuteReader requests CommandBehavior.CloseConnection.
            using (OleDbConnection accessConn = new OleDbConnection(CommonClass.T11.GetConnectionString()))
            using (SQLiteDataReader reader = ExecuteReader(strSql.ToString()))
            {
                while (reader.Read())
                {
                    string FieldName = "";
                    string sql = "";
                    string Values = "";
                    List<OleDbParameter> rowParams = new List<OleDbParameter>();
                    // Builds the column list in sql and the matching ? marks in Values. OleDb
                    // parameters are positional, so rowParams must be filled in the same order as
                    // the marks; their @p names bind nothing.
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        FieldName = reader.GetName(i).Trim();
                        if (FieldName.Trim() != "")
                        {
                            // The column type is compared by its full .NET type name in upper
                            // case. Date types become Date parameters, numeric types pass the raw
                            // value, and every other type passes as a string.
                            if (reader.GetFieldType(i).ToString().ToUpper() == "System.Date".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.DateTime2".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.DateTime".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Time".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.DateTimeOffset".ToUpper())
                            {
                                // Ordinal 0 is never greater than 0, so the first column of the
                                // SELECT is not copied. The same check repeats in the other two
                                // branches.
                                if (reader.GetOrdinal(FieldName) > 0)
                                {
                                    if (Values != "")
                                    {
                                        sql += ",";
                                        Values += ",";
                                    }
                                    sql += "[" + FieldName + "]";
                                    Values += "?";
                                    OleDbParameter pDate = new OleDbParameter("@p" + rowParams.Count, OleDbType.Date);
                                    // The date is read as text and parsed, so it depends on the
                                    // stored text being parseable in the current culture; NULL
                                    // stays NULL.
                                    pDate.Value = reader.IsDBNull(i) ? (object)DBNull.Value : Convert.ToDateTime(reader.GetString(reader.GetOrdinal(FieldName)));
                                    rowParams.Add(pDate);
                                }
                            }
                            else if (reader.GetFieldType(i).ToString().ToUpper() == "System.Int".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Int64".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Int32".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Int16".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Float".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Decimal".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.BigInt".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Money".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.Real".ToUpper() || reader.GetFieldType(i).ToString().ToUpper() == "System.TinyInt".ToUpper())
                            {
                                if (reader.GetOrdinal(FieldName) > 0)
                                {
                                    if (Values != "")
                                    {
                                        sql += ",";
                                        Values += ",";
                                    }
                                    sql += "[" + FieldName + "]";
                                    Values += "?";
                                    // GetValue hands over the stored value; a NULL comes back as
                                    // DBNull and is inserted as NULL.
                                    rowParams.Add(new OleDbParameter("@p" + rowParams.Count, reader.GetValue(reader.GetOrdinal(FieldName))));
                                }
                            }
                            else
                            {
                                if (reader.GetOrdinal(FieldName) > 0)
                                {
                                    if (Values != "")
                                    {
                                        sql += ",";
                                        Values += ",";
                                    }
                                    sql += "[" + FieldName + "]";
                                    Values += "?";
                                    // Any other type is read with GetString; NULL stays NULL.
                                    rowParams.Add(new OleDbParameter("@p" + rowParams.Count, reader.IsDBNull(i) ? (object)DBNull.Value : reader.GetString(reader.GetOrdinal(FieldName))));
                                }
                            }
                        }
                    }
                    // Example: columns ID, PIN and AttTime from AttLog give sql "[PIN],[AttTime]"
                    // and Values "?,?". The statement becomes insert into [AttLog]
                    // ([PIN],[AttTime]) values (?,?), and Values is reused to hold it.
                    Values = "insert into [" + TableName + "] (" + sql + ") values (" + Values + ")";
                    // Each statement's text, with ? marks instead of values, is collected for the
                    // log written after the loop. This includes rows skipped just below.
                    sbInsert += Values + ";";
                    // A row with no copyable column would give an empty column list, so it is not
                    // sent.
                    if (sql == "") continue;
                    try
                    {
                        if (accessConn.State != ConnectionState.Open) accessConn.Open();
                        using (OleDbCommand insertCmd = new OleDbCommand(Values, accessConn))
                        {
                            insertCmd.Parameters.AddRange(rowParams.ToArray());
                            insertCmd.ExecuteNonQuery();
                        }
                    }
                    catch (Exception ex)
                    {
                        // An insert failure is logged, and the loop goes on with the next row.
                        CommonClass.ConsoleWrite("error:" + ex.Message);
                    }
                }
            }
            CommonClass.ConsoleWrite(sbInsert);

        }

        public static int Exec_S(string SQLstr)
        {
            // Runs the text on the SQLite file with no parameters and returns the affected row
            // count.
            return ExecuteNonQuery(SqliteHelper.ConnString, SQLstr);
        }
        /// <summary>
        /// 在Access中执行SQL语句
        /// </summary>
        /// <param name="SQLstr"></param>
        /// <returns></returns>
        public static int Exec_S_Access(string SQLstr)
        {
            // In server mode the whole text goes to CommonClass.T11.Exec_S, and its boolean result
            // maps to 1 or 0.
            if (SelsaVio.CommonClass.gConnRec.Iservermode == true)
            {
                int r = 0;
                if (CommonClass.T11.Exec_S(SQLstr)) r = 1;
                return r;
            }

            string cConnectionString = CommonClass.T11.GetConnectionString();
            // Opened before the empty-input check, so an empty string opens a connection, closes it
            // and returns 0.
            OleDbConnection Conn = new OleDbConnection(cConnectionString);
            Conn.Open();
            if (Conn.State == System.Data.ConnectionState.Closed)
            {
                return 0;
            }
            if (SQLstr.Trim() == "")
            {
                Conn.Close();
                return 0;
            }
            int Retval = 0;
            // The text is split at every ';', and each non-empty piece runs on the same
            // connection; "A;B;" gives A, B and an empty piece that is skipped. Retval becomes 1
            // once any piece reports success, so 0 means none did.
            string[] SQLstrlist = SQLstr.Split(delimsemi);
            foreach (string SQLstr1 in SQLstrlist)
            {
                if (SQLstr1.Length > 0)
                {
                    if (CommonClass.T11.Excute_SQLOLE(Conn, SQLstr1)) Retval = 1;
                }
            }
            if (Conn.State != System.Data.ConnectionState.Closed) Conn.Close();
            return Retval;
        }
        /// <summary>
        /// 建立SQLITE基础数据库文件.不存在文件会新建一个,否则如果原来有表则会清空掉
        /// </summary>
        /// <returns></returns>
        public static SQLiteConnection openDataBase()
        {
            // The caller owns the returned open connection and must close it. Each CREATE uses IF
            // NOT EXISTS, so existing tables keep their columns; the DELETE statements that follow
            // then empty all ten tables.
            SQLiteConnection connection = new SQLiteConnection(SqliteHelper.connString);
            connection.Open();
            // One command object is reused: each step replaces CommandText and runs it before the
            // next, so the order below is the order of execution.
            SQLiteCommand cmd = new SQLiteCommand(@"CREATE TABLE IF NOT EXISTS [AttLog] (
  [ID]  integer PRIMARY KEY AUTOINCREMENT,
  [PIN]  Varchar(50),
  [AttTime]  datetime,
  [Status]  varchar(10),
  [Verify]  varchar(10),
  [WorkCode]  Varchar(50),
  [Reserved1]  varchar(50),
  [Reserved2]  varchar(50),
  [DeviceID]  varchar(50)
);", connection);
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [Device] (
  [ID] integer PRIMARY KEY AUTOINCREMENT,  
  [DevSN] varchar(50),  
  [DevName] varchar(50),  
  [ATTLOGStamp] varchar(50),  
  [OPERLOGStamp] varchar(50),  
  [ATTPHOTOStamp] varchar(50),  
  [ErrorDelay] varchar(50),  
  [Delay] varchar(50),  
  [TransFlag] varchar(100),  
  [Realtime] varchar(1),  
  [TransInterval] varchar(10),  
  [TransTimes] varchar(60),  
  [Encrypt] varchar(1),  
  [LastRequestTime] datetime,  
  [DevIP] varchar(50),  
  [DevMac] varchar(50),  
  [DevFPVersion] varchar(50),  
  [DevFirmwareVersion] varchar(50),  
  [UserCount] int,  
  [AttCount] int,  
  [FpCount] int,  
  [TimeZone] varchar(50),  
  [Timeout] int,  
  [SyncTime] int,  
  [VendorName] varchar(50)
);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [DeviceCmds] (
  [ID] integer  PRIMARY KEY AUTOINCREMENT NULL,
  [DevSN] varchar(50)  NULL,
  [Content] TEXT  NULL,
  [CommitTime] datetime  NULL,
  [TransTime] datetime  NULL,
  [ResponseTime] datetime  NULL,
  [ReturnValue] varchar(8000)  NULL
);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [Face] (
  [ID]  integer PRIMARY KEY AUTOINCREMENT,
  [PIN]  Varchar(50),
  [FID]  varchar(2),
  [Size]  smallint,
  [Valid]  varchar(1),
  [TmpStr]  varchar(60000),
  [Version]  varchar(10),
  [Reserved]  INt
);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [FPVer10] (
  [ID]  integer PRIMARY KEY AUTOINCREMENT,
  [PIN]  Varchar(50),
  [FID]  varchar(2),
  [Size]  smallint,
  [Valid]  varchar(1),
  [TmpStr]  varchar(8000),
  [Version]  varchar(10),
  [Reserved]  INt
);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [FPVer9] (
  [ID]  integer PRIMARY KEY AUTOINCREMENT,
  [PIN]  Varchar(50),
  [FID]  varchar(2),
  [Size]  smallint,
  [Valid]  varchar(1),
  [TmpStr]  varchar(8000),
  [Version]  varchar(10),
  [Reserved]  smallint
);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [OpLog] (
  [ID]  integer PRIMARY KEY AUTOINCREMENT,
  [Operator]  Varchar(50),
  [OpTime]  datetime,
  [OpType]  varchar(10),
  [User]  varchar(50),
  [Obj1]  Varchar(50),
  [Obj2]  varchar(50),
  [Obj3]  varchar(50),
  [Obj4]  varchar(50),
  [DeviceID]  varchar(50)
);";

            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [SMS] (  
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,   
  [SMSId] INTEGER,   
  [Type] INTEGER,   
  [ValidTime] INTEGER,   
  [BeginTime] DATETIME,   
  [UserID] CHAR(50),   
  [Content] CHAR(320)
);";


            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [UserInfo](
[ID] integer PRIMARY KEY AUTOINCREMENT,
[DevSN] Varchar(50),
[PIN] varchar(50),
[UserName] varchar(20),
[Passwd] varchar(20),
[IDCard] varchar(50),
[Grp] varchar(50),
[TZ] varchar(50),
[Pri] varchar(2)   
);";

            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE TABLE IF NOT EXISTS [Workcode] (  
[ID] integer PRIMARY KEY AUTOINCREMENT,   
[workcode] varchar(4) NOT NULL,   
[workname] varchar(50)
);";

            cmd.ExecuteNonQuery();
            // These unique indexes make an insert fail for a second device with the same DevSN, a
            // second user with the same PIN, or a second attendance record with the same PIN and
            // AttTime.
            cmd.CommandText = @"CREATE UNIQUE INDEX IF NOT EXISTS  
  [Unique_DevSN] ON 
  [Device] ([DevSN]);";

            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE UNIQUE INDEX IF NOT EXISTS [Unique_PIN] On [UserInfo] ([PIN] );";

            cmd.ExecuteNonQuery();
            cmd.CommandText = @"CREATE UNIQUE INDEX IF NOT EXISTS  
  [Unique_Record] ON 
  [AttLog] (
    [PIN] ASC, 
    [AttTime] ASC
  );";
            cmd.ExecuteNonQuery();

            // Emptying runs after creation, so on a fresh file the tables already exist when they
            // are cleared. The file itself is kept.
            cmd.CommandText = "Delete from [AttLog];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [Device];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [DeviceCmds];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [Face];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [FPVer10] ;";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [FPVer9] ;";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [OpLog] ;";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [SMS];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [UserInfo];";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "Delete from [Workcode] ;";
            cmd.ExecuteNonQuery();

            return connection;
        }

        public static void TansferDataBase()
        {
            // The four Access tables are emptied first, so the work codes copied next replace old
            // rows instead of adding to them. The other three tables are only cleared here.
            Exec_S_Access("Delete from [DeviceCmds];Delete from [OpLog] ;Delete from [SMS];Delete from [Workcode] ;");
            MigrateWorkcodeToAccess();
        }

        /// <summary>
        /// Connstring
        /// </summary>
        public static string ConnString
        {
            get { return connString; }
        }

        #region  ExecuteNonQuery

        /// <summary>
        /// 执行增,删,改命令
        /// </summary>
        /// <param name="cmdText">要执行的T-sql命令</param>
        /// <returns>返回值为受影响的行数</returns>
        public static int ExecuteNonQuery(string cmdText)
        {
            // Passes an empty parameter array, for which PrepareCommand adds no parameters.
            return ExecuteNonQuery(SqliteHelper.ConnString, cmdText, new SQLiteParameter[] { });
        }

        /// <summary>
        /// 执行增,删,改命令
        /// </summary>
        /// <param name="cmdText">要执行的T-sql命令</param>
        /// <returns>返回值为受影响的行数</returns>
        public static int ExecuteNonQuery(SQLiteTransaction trans, string cmdText, params SQLiteParameter[] parameters)
        {
            int val = 0;
            using (SQLiteCommand cmd = new SQLiteCommand())
            {
                // Runs on the transaction's own connection, inside that transaction. Committing or
                // rolling back stays with the caller, and so does the connection.
                PrepareCommand(cmd, trans.Connection, trans, cmdText, parameters);
                val = cmd.ExecuteNonQuery();
                // Removes the parameters from the command after it runs, so the command no longer
                // holds the caller's parameter objects.
                cmd.Parameters.Clear();
            }
            return val;
        }

        /// <summary>
        /// 执行增,删,改命令
        /// </summary>
        /// <param name="cmdText">要执行的T-sql命令</param>
        /// <returns>返回值为受影响的行数</returns>
        public static int ExecuteNonQuery(string connString, string cmdText, params SQLiteParameter[] parameters)
        {
            // The connection is opened inside PrepareCommand and disposed when this using block
            // ends, after the command has run.
            using (SQLiteConnection conn = new SQLiteConnection(connString))
            {
                return ExecuteNonQuery(conn, cmdText, parameters);
            }
        }
        /// <summary>
        /// 执行增,删,改命令
        /// </summary>
        /// <param name="cmdText">要执行的T-sql命令</param>
        /// <returns>返回值为受影响的行数</returns>
        public static int ExecuteNonQuery(SQLiteConnection connection, string cmdText, params SQLiteParameter[] parameters)
        {
            int val = 0;
            using (SQLiteCommand cmd = new SQLiteCommand())
            {
                // The connection is left open afterwards; closing it is the caller's job.
                PrepareCommand(cmd, connection, null, cmdText, parameters);
                val = cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
            }
            return val;
        }


        #endregion

        #region ExecuteScalar
        /// <summary>
        /// 执行一查询，并返回查询所返回的结果集中第一行的第一列，忽略其他行和列
        /// </summary>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回值为Object类型，使用是进行相应类型的转换</returns>
        public static object ExecuteScalar(string cmdText)
        {
            return ExecuteScalar(ConnString, cmdText);
        }

        /// <summary>
        /// 执行一查询，并返回查询所返回的结果集中第一行的第一列，忽略其他行和列
        /// </summary>
        /// <param name="connString">connString连接</param>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回值为Object类型，使用是进行相应类型的转换</returns>
        public static object ExecuteScalar(string connString, string cmdText)
        {
            using (SQLiteConnection conn = new SQLiteConnection(connString))
            {
                return ExecuteScalar(conn, cmdText);
            }
        }
        /// <summary>
        /// 执行一查询，并返回查询所返回的结果集中第一行的第一列，忽略其他行和列
        /// </summary>
        /// <param name="connection">数据库连接</param>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回值为Object类型，使用是进行相应类型的转换</returns>
        public static object ExecuteScalar(SQLiteConnection connection, string cmdText)
        {
            object val;
            using (SQLiteCommand cmd = new SQLiteCommand())
            {
                // Returns the first column of the first row of the result, with no parameters
                // attached.
                PrepareCommand(cmd, connection, null, cmdText, new SQLiteParameter[0]);
                val = cmd.ExecuteScalar();
            }
            return val;
        }

        #endregion

        #region ExecuteReader
        /// <summary>
        /// 执行一查询，返回一个只读的SQLiteDataReader对象，供查找使用
        /// </summary>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回一个只读的SQLiteDataReader对象</returns>
        public static SQLiteDataReader ExecuteReader(string cmdText)
        {
            // The cast to a null array selects the params overload; PrepareCommand skips a null
            // parameter array.
            return ExecuteReader(ConnString, cmdText, (SQLiteParameter[])null);
        }
        /// <summary>
        /// Wraps a field expression for integer conversion in the active dialect: Access gets
        /// CLng(x), others get CAST(x AS INT). The trailing space lets the result be joined
        /// straight into SQL text.
        /// </summary>
        public static string GetIntSQLFun(string Fieldtxt)
        {
            if (CommonClass.gConnRec.ISAccess == true)
                return "CLng(" + Fieldtxt + ") ";
            else
                return "CAST(" + Fieldtxt + " AS INT) ";
        }
        /// <summary>
        /// The double and currency helpers both cast non-Access targets to numeric(9,2), which
        /// keeps two decimal places; Access gets CDbl or CCur.
        /// </summary>
        public static string GetDoubleSQLFun(string Fieldtxt)
        {
            if (CommonClass.gConnRec.ISAccess == true)
                return "CDbl(" + Fieldtxt + ") ";
            else
                return "CAST(" + Fieldtxt + " AS numeric(9,2)) ";
        }
        public static string GetCurrencySQLFun(string Fieldtxt)
        {
            if (CommonClass.gConnRec.ISAccess == true)
                return "CCur(" + Fieldtxt + ") ";
            else
                return "CAST(" + Fieldtxt + " AS numeric(9,2)) ";
        }

        /// <summary>
        /// 执行一查询，返回一个只读的SQLiteDataReader对象，供查找使用
        /// </summary>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回一个只读的SQLiteDataReader对象</returns>
        public static SQLiteDataReader ExecuteReader(string cmdText, params SQLiteParameter[] parameters)
        {
            return ExecuteReader(ConnString, cmdText, parameters);
        }

        /// <summary>
        /// 执行一查询，返回一个只读的SQLiteDataReader对象，供查找使用
        /// </summary>
        /// <param name="cmdText">T-sql语句</param>
        /// <returns>返回一个只读的SQLiteDataReader对象</returns>
        public static SQLiteDataReader ExecuteReader(string connString, string cmdText, params SQLiteParameter[] parameters)
        {
            SQLiteConnection conn = new SQLiteConnection(connString);
            SQLiteCommand cmd = new SQLiteCommand();
            try
            {
                PrepareCommand(cmd, conn, null, cmdText, parameters);
                // CommandBehavior.CloseConnection ties the connection to the reader, so disposing
                // the reader closes it and callers must dispose the reader. If preparing or
                // executing throws, the connection is closed here and the exception rethrown.
                SQLiteDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);
                cmd.Parameters.Clear();
                return reader;
            }
            catch
            {
                conn.Close();
                throw;
            }

        }
        #endregion

        #region PrepareCommand

        private static void PrepareCommand(SQLiteCommand cmd, SQLiteConnection conn, SQLiteTransaction trans, string cmdText, params SQLiteParameter[] parameters)
        {
            // Opens the connection only when it is not already open, so one open connection can
            // serve many calls. A transaction is attached only when one is given, and parameters
            // only when the array is non-null and non-empty.
            if (conn.State != ConnectionState.Open)
                conn.Open();
            cmd.Connection = conn;
            cmd.CommandText = cmdText;

            if (trans != null)
                cmd.Transaction = trans;

            if (parameters != null && parameters.Length > 0)
            {
                cmd.Parameters.AddRange(parameters);
            }
        }
        #endregion

        #region 批量执行SQL语句
        /// <summary>
        /// 执行批量SQL语句，带参数
        /// </summary>
        /// <param name="SQLStringList">SQL语句队列</param>
        public static void ExecuteManySql(List<ManySql> SQLStringList)
        {
            using (SQLiteConnection conn = new SQLiteConnection(connString))
            {
                using (SQLiteCommand cmd = new SQLiteCommand())
                {
                    // All statements share one command and one transaction. Nothing is committed
                    // until every statement has run, and any exception rolls back all of them and
                    // is rethrown.
                    conn.Open();
                    using (SQLiteTransaction tx = conn.BeginTransaction())
                    {
                        try
                        {
                            foreach (ManySql manysql in SQLStringList)
                            {
                                PrepareCommand(cmd, conn, tx, manysql.sSql, manysql.Paras);
                                cmd.ExecuteNonQuery();
                                // Clearing is needed because PrepareCommand appends with AddRange;
                                // without it, each statement would also carry the previous
                                // statements' parameters.
                                cmd.Parameters.Clear();
                            }
                            tx.Commit();
                        }
                        catch
                        {
                            tx.Rollback();
                            throw;
                        }
                    }
                }

            }
        }
        #endregion
    }
}
