/*
 * Exercises the Opt* data classes and SqliteHelper against the per-test databases that
 * Wiring.Fresh prepares. It covers users, face and fingerprint templates and work codes in pushdb,
 * copying between pushdb and the office database, and batch execution. Each test starts from
 * Fresh, so rows from earlier tests do not carry over. Where t is used, it is the office database
 * object returned by Fresh, read through DCount and DLookup.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;
using SelsaVio;
using SelsaVio.DBProcess;
using Xunit;

namespace App.Tests
{
    public class UsersAndLocalDbTests
    {
        [Fact]
        public void UsersAreAddedUpdatedFoundByPinAndDeleted()
        {
            Wiring.Fresh("users");
            var ann = new UserInfo { PIN = "7", UserName = "Ann", Passwd = "", IDCard = "99", Grp = "1", TZ = "", Pri = "0", DevSN = "A1" };
            OptUserInfo.Add(ann);
            OptUserInfo.Add(new UserInfo { PIN = "8", UserName = "Bob" });
            // Add writes the new row's ID back into the object, so the first user gets ID 1.
            Assert.Equal(1, ann.ID);
            ann.UserName = "Anne";
            OptUserInfo.Update(ann);
            // The PIN lookup matches "007" to the stored "7", so leading zeros make no difference.
            Assert.Equal("Anne", OptUserInfo.Get("007").UserName);
            Assert.Null(OptUserInfo.Get("9"));
            // PIN 9 does not exist and is simply left out. The result is sorted before comparing,
            // so the test does not depend on its order.
            Assert.Equal(new[] { "7", "8" }, OptUserInfo.Get(new List<string> { "7", "8", "9" }).Select(u => u.PIN).OrderBy(p => p));
            Assert.Equal(2, OptUserInfo.Get().Count);
            OptUserInfo.Delete(new List<string> { "8" });
            Assert.Equal(new[] { "7" }, OptUserInfo.Get().Select(u => u.PIN));
            OptUserInfo.ClearAll();
            Assert.Empty(OptUserInfo.Get());
        }

        [Fact]
        public void FaceAndFingerprintTemplates()
        {
            Wiring.Fresh("templates");
            OptFace.Add(new Face { ID = 1, PIN = "7", TmpStr = "face-7" });
            OptFace.Add(new Face { ID = 2, PIN = "8", TmpStr = "face-8" });
            OptFPVer9.Add(new FPVer9 { ID = 1, PIN = "7", FID = "0", TmpStr = "fp-7-0" });
            OptFPVer9.Add(new FPVer9 { ID = 2, PIN = "7", FID = "1", TmpStr = "fp-7-1" });
            OptFPVer9.Add(new FPVer9 { ID = 3, PIN = "8", FID = "0", TmpStr = "fp-8-0" });

            Assert.Equal(2, OptFace.Get().Count);
            // Get takes the column to match as a string. PIN matching treats "07" as "7" here too.
            Assert.Equal("face-8", OptFace.Get(new List<string> { "2" }, "ID").Single().TmpStr);
            Assert.Equal("face-7", OptFace.Get(new List<string> { "07" }, "PIN").Single().TmpStr);
            Assert.Equal(1, OptFace.GetUserFaceCountFromDB("7"));
            // Fingerprints come back in the order they were added, one per finger number (FID).
            Assert.Equal(new[] { "fp-7-0", "fp-7-1" }, OptFPVer9.Get(new List<string> { "7" }, "PIN").Select(f => f.TmpStr));
            Assert.Equal("fp-8-0", OptFPVer9.Get(new List<string> { "3" }, "ID").Single().TmpStr);
            Assert.Equal(2, OptFPVer9.GetUser9FPCountFromDB("7"));

            // Deleting by PIN 7 removes both of that user's fingerprints.
            OptFPVer9.Delete(new List<string> { "7" });
            Assert.Equal(new[] { "8" }, OptFPVer9.Get().Select(f => f.PIN));
            OptFace.Delete(new List<string> { "8" });
            Assert.Equal(new[] { "7" }, OptFace.Get().Select(f => f.PIN));
            OptFace.ClearAll();
            OptFPVer9.ClearAll();
            Assert.Empty(OptFace.Get());
            Assert.Empty(OptFPVer9.Get());
        }

        [Fact]
        public void WorkCodesInPushDb()
        {
            Wiring.Fresh("workcodes");
            OptWorkcode.Add(new Workcode { WorkCode = "1", WorkName = "Office" });
            OptWorkcode.Add(new Workcode { WorkCode = "2", WorkName = "Site" });
            OptWorkcode.Add(new Workcode { WorkCode = "3" });
            OptWorkcode.Update(new Workcode { WorkCode = "2", WorkName = "Field" });
            Assert.Equal("Field", OptWorkcode.Get("2").WorkName);
            // A work code saved without a name reads back with a null name. An unknown code
            // returns an object whose WorkCode is null, not null itself.
            Assert.Null(OptWorkcode.Get("3").WorkName);
            Assert.Null(OptWorkcode.Get("4").WorkCode);
            Assert.Equal(3, OptWorkcode.Get().Count);
            // Delete returns the number of rows removed: codes 1 and 3 exist and 4 does not, which
            // gives 2.
            Assert.Equal(2, OptWorkcode.Delete(new List<string> { "1", "3", "4" }));
            Assert.Equal(new[] { "2" }, OptWorkcode.Get().Select(w => w.WorkCode));
            OptWorkcode.ClearAll();
            Assert.Empty(OptWorkcode.Get());
        }

        [Fact]
        public void LocalDatabaseIsEmptiedAndCopiedBothWays()
        {
            var t = Wiring.Fresh("localdb");
            OptWorkcode.Add(new Workcode { WorkCode = "1", WorkName = "Office" });
            Assert.Single(OptWorkcode.Get());
            // Opening pushdb through openDataBase empties it, which is why the work code saved
            // just before is gone.
            SqliteHelper.openDataBase().Dispose();
            Assert.Empty(OptWorkcode.Get());

            // office -> pushdb.db
            t.Exec_S("insert into UserInfo (ID, PIN, UserName) values (5, '7', 'Ann')");
            // MigrateDBFromIntime copies the listed UserInfo columns from the office database into
            // pushdb.
            using (var conn = new SQLiteConnection(SqliteHelper.ConnString))
                SqliteHelper.MigrateDBFromIntime(conn, "UserInfo", "ID, PIN, UserName");
            Assert.Equal("Ann", SqliteHelper.ExecuteScalar("select UserName from UserInfo where PIN = '7'"));

            // pushdb.db -> office: the first column (ID) is left to the office table; NULLs stay NULL
            SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, "insert into OpLog (OpType, DeviceID) values ('5', 'A1')");
            // This row carries a full date and time, to check that it reaches the office table
            // unchanged.
            SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString, "insert into OpLog (Operator, OpTime, OpType, DeviceID) values ('0', @t, '4', 'A1')",
                new SQLiteParameter("@t", new DateTime(2024, 3, 5, 8, 7, 9)));
            using (var conn = new SQLiteConnection(SqliteHelper.ConnString))
                SqliteHelper.MigrateDBToIntime(conn, "OpLog", "ID, Operator, OpTime, OpType, DeviceID");
            Assert.Equal(new DateTime(2024, 3, 5, 8, 7, 9), t.DLookup("OpLog", "OpTime", "OpType = '4' and DeviceID = 'A1'"));
            // The row inserted with only OpType and DeviceID arrives with Operator and OpTime
            // still null.
            Assert.Equal(1, t.DCount("OpLog", "OpType = '5' and Operator is null and OpTime is null"));

            // These office rows, planted before the transfer, show which tables TansferDataBase
            // empties and which it fills from pushdb.
            t.Exec_S("insert into SMS (SMSId) values (1); insert into DeviceCmds (DevSN) values ('A1'); insert into Workcode (ID, workcode) values (9, '9')");
            OptWorkcode.Add(new Workcode { WorkCode = "3", WorkName = "Home" });
            SqliteHelper.TansferDataBase();
            // Afterwards the office OpLog, SMS and DeviceCmds tables are empty, including the two
            // OpLog rows migrated above. Workcode holds only pushdb's code 3, and the office's
            // code 9 is gone.
            Assert.Equal(0, t.DCount("OpLog", "") + t.DCount("SMS", "") + t.DCount("DeviceCmds", ""));
            Assert.Equal("3", t.DLookup("Workcode", "workcode", ""));
            Assert.Equal(1, t.DCount("Workcode", ""));
        }

        [Fact]
        public void ExecSAccessAndManySqlAllOrNothing()
        {
            var t = Wiring.Fresh("execs");
            // Exec_S_Access returns 1 on success and 0 when the statement fails, without throwing.
            Assert.Equal(1, SqliteHelper.Exec_S_Access("insert into Firms values (1, 0, 'A')"));
            Assert.Equal(0, SqliteHelper.Exec_S_Access("insert into NoSuchTable values (1)"));
            Assert.Equal(1, t.DCount("Firms", ""));

            var good = new ManySql { sSql = "insert into Workcode(workcode,workname) values(@c,'x')", Paras = new[] { new SQLiteParameter("@c", "1") } };
            var bad = new ManySql { sSql = "insert into NoSuchTable values (1)", Paras = null };
            // ExecuteManySql runs the batch as one unit: the failing second statement throws and
            // the first insert is not kept. Paras may be null for a statement without parameters.
            Assert.ThrowsAny<Exception>(() => SqliteHelper.ExecuteManySql(new List<ManySql> { good, bad }));
            Assert.Empty(OptWorkcode.Get());
            good.Paras = new[] { new SQLiteParameter("@c", "2") };
            var second = new ManySql { sSql = "insert into Workcode(workcode,workname) values('3','y')" };
            // The second item has no Paras set at all. With both statements valid, both rows are
            // stored in the order given.
            SqliteHelper.ExecuteManySql(new List<ManySql> { good, second });
            Assert.Equal(new[] { "2", "3" }, OptWorkcode.Get().Select(w => w.WorkCode));
        }
    }
}
