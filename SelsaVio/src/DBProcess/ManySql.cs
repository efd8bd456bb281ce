using System.Data.SQLite;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One statement and its parameters for SqliteHelper.ExecuteManySql.
    /// </summary>
    public class ManySql
    {
        public string sSql;
        public SQLiteParameter[] Paras;
    }
}
