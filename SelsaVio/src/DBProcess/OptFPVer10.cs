/*
 * Moves rows of the office database's FPVer10 table. Get reads every row through T11.OpenRecordSet
 * and converts each column with T11's As functions. AddAccess writes one row by building literal
 * SQL with T11's formatting helpers and runs it through SqliteHelper.Exec_S_Access.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// Reads and copies the FPVer10 table of the office database, as OptFPVer9 does on its own.
    /// </summary>
    public class OptFPVer10
    {
        public static List<FPVer10> Get()
        {
            List<FPVer10> list = new List<FPVer10>();
            DataTable dt = CommonClass.T11.OpenRecordSet("select * from FPVer10 ");
            // When OpenRecordSet gives null, the result is an empty list rather than an exception.
            if (dt != null)
            {
                foreach (DataRow dr in dt.Rows)
                {
                    FPVer10 fp = new FPVer10();
                    fp.ID = CommonClass.T11.AsIntegerF(dr["ID"]);
                    fp.PIN = CommonClass.T11.AsstringF(dr["PIN"]);
                    fp.FID = CommonClass.T11.AsstringF(dr["FID"]);
                    fp.Size = CommonClass.T11.AsIntegerF(dr["Size"]);
                    fp.Valid = CommonClass.T11.AsstringF(dr["Valid"]);
                    fp.TmpStr = CommonClass.T11.AsstringF(dr["TmpStr"]);
                    fp.Version = CommonClass.T11.AsstringF(dr["Version"]);
                    fp.Reserved = CommonClass.T11.AsIntegerF(dr["Reserved"]);
                    list.Add(fp);
                }
            }
            return list;
        }

        /// <summary>
        /// Inserts the template with its ID as given; a failure is logged and gives 0.
        /// </summary>
        public static int AddAccess(FPVer10 fp)
        {
            // Values are spliced into the text in the same order as the column names: numbers
            // through IntAsStrF and texts through QuotedStr. Changing one list means changing the
            // other to match.
            string sql = "insert into FPVer10([ID],[PIN],[FID],[Size],[Valid],[TmpStr],[Version],[Reserved]) values (" +
                CommonClass.T11.IntAsStrF(fp.ID) + "," + CommonClass.T11.QuotedStr(fp.PIN) + "," +
                CommonClass.T11.QuotedStr(fp.FID) + "," + CommonClass.T11.IntAsStrF(fp.Size) + "," +
                CommonClass.T11.QuotedStr(fp.Valid) + "," + CommonClass.T11.QuotedStr(fp.TmpStr) + "," +
                CommonClass.T11.QuotedStr(fp.Version) + "," + CommonClass.T11.IntAsStrF(fp.Reserved) + ")";
            try
            {
                return SqliteHelper.Exec_S_Access(sql);
            }
            catch (Exception ex)
            {
                // Only the message reaches the console and the exception goes no further, so a
                // return of 0 can mean the insert failed.
                CommonClass.ConsoleWrite("error:" + ex.Message);
            }
            return 0;
        }
    }
}
