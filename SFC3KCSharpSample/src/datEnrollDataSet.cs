/*
 * Keeps enrolment records in memory as a one-table DataSet and moves them to and from the office
 * database's tblEnroll. The table has an int EnrollNumber key and a byte[] EnrollData column.
 * tblEnrollTableAdapter.Fill loads it with one select, and Update writes its added and changed
 * rows back with positional insert and update statements. Delete removes one record by number
 * straight in the database, without touching any loaded table. Each adapter call makes its own
 * connection from T11's connection string.
 */
using System.Data;
using System.Data.OleDb;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The enrolment records of the office table tblEnroll, keyed by EnrollNumber.
    /// </summary>
    class datEnrollDataSet : DataSet
    {
        public readonly tblEnrollDataTable tblEnroll = new tblEnrollDataTable();

        public datEnrollDataSet()
        {
            Tables.Add(tblEnroll);
        }

        public class tblEnrollDataTable : DataTable
        {
            public tblEnrollDataTable() : base("tblEnroll")
            {
                DataColumn key = Columns.Add("EnrollNumber", typeof(int));
                Columns.Add("EnrollData", typeof(byte[]));
                // The primary key makes Rows.Add throw on a second row with the same EnrollNumber,
                // and it lets Rows.Find look a record up by number.
                PrimaryKey = new[] { key };
            }

            public DataRow AddtblEnrollRow(int enrollNumber, byte[] enrollData)
            {
                return Rows.Add(enrollNumber, enrollData);
            }
        }
    }
}

namespace SFC3KCSharpSample.datEnrollDataSetTableAdapters
{
    /// <summary>
    /// Reads and writes tblEnroll through OleDb on the office database; parameters go by position.
    /// </summary>
    class tblEnrollTableAdapter
    {
        private const string SelectSql = "select EnrollNumber, EnrollData from tblEnroll";

        private OleDbConnection Connection()
        {
            return new OleDbConnection(CommonClass.T11.GetConnectionString());
        }

        private static OleDbParameter Column(string name)
        {
            return new OleDbParameter { ParameterName = name, SourceColumn = name };
        }

        public int Fill(datEnrollDataSet.tblEnrollDataTable table)
        {
            using (OleDbDataAdapter adapter = new OleDbDataAdapter(SelectSql, Connection()))
                return adapter.Fill(table);
        }

        public int Update(datEnrollDataSet.tblEnrollDataTable table)
        {
            OleDbConnection conn = Connection();
            using (OleDbDataAdapter adapter = new OleDbDataAdapter(SelectSql, conn))
            {
                adapter.InsertCommand = new OleDbCommand("insert into tblEnroll (EnrollNumber, EnrollData) values (?, ?)", conn);
                adapter.InsertCommand.Parameters.AddRange(new[] { Column("EnrollNumber"), Column("EnrollData") });
                // Parameters bind by position, so their order must follow the ? marks: EnrollData
                // first, then EnrollNumber for the where clause. Column sets SourceColumn, so each
                // row's current values fill them.
                adapter.UpdateCommand = new OleDbCommand("update tblEnroll set EnrollData = ? where EnrollNumber = ?", conn);
                adapter.UpdateCommand.Parameters.AddRange(new[] { Column("EnrollData"), Column("EnrollNumber") });
                return adapter.Update(table);
            }
        }

        public int Delete(int enrollNumber)
        {
            using (OleDbConnection conn = Connection())
            using (OleDbCommand cmd = new OleDbCommand("delete from tblEnroll where EnrollNumber = ?", conn))
            {
                cmd.Parameters.AddWithValue("EnrollNumber", enrollNumber);
                conn.Open();
                return cmd.ExecuteNonQuery();
            }
        }
    }
}
