/*
 * Opens frmEnroll the way frmMain does and drives its click handlers, then checks each result in
 * several places: the message label, the terminal's record, the KJ_tblEnroll and tblEnroll tables,
 * and the log and list files. The constructor gives each test its own fresh setup and an emptied
 * list file, and Dispose closes both forms afterwards. Terminal records travel through pinned
 * buffers in the ENROLL_DATA_SIZE layout that EnrollData reads and writes. Answerer answers the
 * modal confirmations and prompts as they open.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using RalvaFen.RalvaFen;
using SDKHelper;
using SFC3KCSharpSample;
using Xunit;
using static App.Tests.Wiring;

namespace App.Tests
{
    /// <summary>The enrolment screen as frmMain opens it, against the stand-in terminal.</summary>
    public class EnrollScreenTests : IDisposable
    {
        private readonly T11_ t;
        private readonly frmMain main;
        private readonly frmEnroll form;

        public EnrollScreenTests()
        {
            t = Fresh("enroll");
            // The list file is appended to (see the second GetEnrollInfo below), so it is deleted
            // first so that its line counts start at zero.
            File.Delete(Program.gConnRec.enrollFileNameList);
            main = new frmMain();
            main.Show();
            Click(main, "btnEnroll_Click");
            // The enrol click opens frmEnroll, which is then found by its name among the open
            // forms.
            form = (frmEnroll)Application.OpenForms["frmEnroll"];
        }

        public void Dispose()
        {
            form.Dispose();
            main.Dispose();
        }

        /// <summary>
        /// Reads one of the form's private controls by its field name through Wiring.Field.
        /// </summary>
        private T Get<T>(string name) { return Field<T>(form, name); }
        private string Message { get { return Get<Label>("lblMessage").Text; } }
        private void Number(int n) { Get<TextBox>("txtEnrollNum").Text = n.ToString(); }

        private static EnrollData Card(int card)
        {
            // Only the card flag is set, which is enough for the terminal to keep the record;
            // every other field stays zero.
            var d = new EnrollData { dwValidCard = 1 };
            d.dwCardData[0] = card;
            return d;
        }

        /// <summary>A user enrolled at the terminal itself.</summary>
        private static void Enroll(int n, EnrollData d)
        {
            byte[] data = d.Serialize();
            // The buffer is pinned so its address stays fixed while the terminal copies from it.
            // It can be freed right after the call, because SetEnrollData copies the bytes into a
            // new array of its own.
            GCHandle h = GCHandle.Alloc(data, GCHandleType.Pinned);
            Assert.True(Program.GetSFC3KPC_DLL().SetEnrollData(Program.machineId, n, h.AddrOfPinnedObject()));
            h.Free();
        }

        private static EnrollData OnTerminal(int n)
        {
            byte[] data = new byte[Constants.ENROLL_DATA_SIZE];
            GCHandle h = GCHandle.Alloc(data, GCHandleType.Pinned);
            // The result is ignored: a number never set fills the buffer with zeros, so a cleared
            // card flag means the user is gone.
            Program.GetSFC3KPC_DLL().GetEnrollData(Program.machineId, n, h.AddrOfPinnedObject());
            h.Free();
            return EnrollData.GetFromBinary(data);
        }

        /// <summary>A click on a grid row (-1: the header), as the grid raises it.</summary>
        private void ClickGrid(int row)
        {
            // The handler is private, so it is invoked by reflection with a left single click on
            // column 0 of the given row.
            form.GetType().GetMethod("dgvEnrollUsers_CellMouseClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(form, new object[] { Get<DataGridView>("dgvEnrollUsers"), new DataGridViewCellMouseEventArgs(0, row, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)) });
        }

        private DataRow Row(int n)
        {
            // Returns null when the number has no row; more than one row would throw.
            return t.OpenRecordSet("select * from KJ_tblEnroll where EnrollNumber = " + n).Rows.Cast<DataRow>().SingleOrDefault();
        }

        [Fact]
        public void SetAndGetEnrollData()
        {
            Number(3);
            Get<CheckBox>("chkCard").Checked = true;
            Get<TextBox>("txtCard0").Text = "1234";
            // Setting writes only to the terminal; no database row is made.
            Click(form, "btnSetEnrollData_Click");
            Assert.Equal("No Error", Message);
            Assert.Equal(1234, OnTerminal(3).dwCardData[0]);
            Assert.Null(Row(3));

            Click(form, "btnClearText_Click");
            Number(3);
            Click(form, "btnGetEnrollData_Click");
            Assert.True(Get<CheckBox>("chkCard").Checked);
            Assert.Equal("1234", Get<TextBox>("txtCard0").Text);
            // Getting stores the screen's text in the row, and the terminal's raw bytes byte for
            // byte.
            Assert.Equal("1234", Row(3)["txtCard0"]);
            Assert.Equal(OnTerminal(3).Serialize(), (byte[])Row(3)["EnrollData"]);
            // The log line carries the enrol number padded to eight digits.
            Assert.Contains("Enroll 00000003: T 0 CD 1", File.ReadAllText(t.LogFile));

            var fp = new EnrollData { dwValidFp1 = 1 };
            // The template bytes run 1 to 64; the list shows one item per byte, and the row joins
            // them with line breaks.
            for (int i = 0; i < Constants.FP_SIZE_COM; i++) fp.byFpData1[i] = (byte)(i + 1);
            Enroll(4, fp);
            Number(4);
            Click(form, "btnGetEnrollData_Click");
            Assert.Equal(Constants.FP_SIZE_COM, Get<ListBox>("lstFinger1").Items.Count);
            Assert.Equal("1", Get<ListBox>("lstFinger1").Items[0]);
            Assert.StartsWith("1" + Environment.NewLine + "2" + Environment.NewLine, (string)Row(4)["lstFinger1"]);

            Number(9);
            Click(form, "btnGetEnrollData_Click");
            // Number 9 was never enrolled; the terminal still answers with an all-clear record,
            // which the form reports as unused.
            Assert.Equal("Unused User ID !", Message);
            Number(0);
            Click(form, "btnGetEnrollData_Click");
            // Number 0 fails the terminal's number check, which sets ERR_INVALID_NUMBER.
            Assert.Equal("Invalid Enroll Number", Message);
            Get<TextBox>("txtEnrollNum").Text = "";
            Assert.ThrowsAny<Exception>(() => Click(form, "btnGetEnrollData_Click"));
            // Even after the throw, the terminal must be enabled again rather than left held by
            // the PC.
            Assert.True(Program.GetSFC3KPC_DLL().Enabled);

            Number(5);
            Get<CheckBox>("chkTempId").Checked = true;
            Get<CheckBox>("chkCard").Checked = true;
            Click(form, "btnSetEnrollData_Click");
            Assert.Equal("Invalid Data", Message);
            // Nothing reaches the terminal: user 5 still has no card.
            Assert.Equal(0, OnTerminal(5).dwValidCard);

            // nothing checked deletes the user, once confirmed
            Click(form, "btnClearText_Click");
            Number(3);
            foreach (string box in new[] { "txtTempId", "txtCard0", "txtCard1" }) Get<TextBox>(box).Text = "0";
            // No keeps the record. Yes writes an all-clear record, which the terminal's
            // SetEnrollData takes as removing the user.
            using (new Answerer(new[] { "No" })) Click(form, "btnSetEnrollData_Click");
            Assert.Equal(1, OnTerminal(3).dwValidCard);
            using (new Answerer(new[] { "Yes" })) Click(form, "btnSetEnrollData_Click");
            Assert.Equal(0, OnTerminal(3).dwValidCard);
        }

        [Fact]
        public void NamesPrivilegeAndDelete()
        {
            Enroll(6, Card(66));
            Number(6);
            Click(form, "btnGetEnrollData_Click");
            Get<TextBox>("txtUserName").Text = "Ann";
            // The get above created row 6, and SetUserName fills its name column.
            Click(form, "btnSetUsername_Click");
            Assert.Equal("SetUserName OK", Message);
            Assert.Equal("Ann", Row(6)["txtUserName"]);
            Get<TextBox>("txtUserName").Text = "";
            Click(form, "btnGetUserName_Click");
            Assert.Equal("GetUserName OK", Message);
            Assert.Equal("Ann", Get<TextBox>("txtUserName").Text);
            Click(form, "btnGetEnrollData_Click");
            // A later get keeps the stored name in the row.
            Assert.Equal("Ann", Row(6)["txtUserName"]);
            Number(8);
            Click(form, "btnGetUserName_Click");
            // Number 8 has no name on the terminal, so the lookup fails with ERR_NOT_ENROLLED.
            Assert.Equal("User Not Enrolled", Message);

            Number(6);
            Get<CheckBox>("chkManager").Checked = true;
            // The checked manager box becomes privilege 1 on the terminal and a true chkManager
            // column in the row.
            Click(form, "btnModifyPrifilege_Click");
            Assert.Equal("No Error", Message);
            Assert.Equal(1, OnTerminal(6).dwManager);
            Assert.True(t.AsBooleanF(Row(6)["chkManager"]));

            Click(form, "btnDeleteEnrollData_Click");
            Assert.Equal(0, OnTerminal(6).dwValidCard);
            // A second delete finds no record and gets ERR_NOT_ENROLLED.
            Click(form, "btnDeleteEnrollData_Click");
            Assert.Equal("User Not Enrolled", Message);
        }

        [Fact]
        public void GetAllListAndSetAll()
        {
            Enroll(1, Card(11));
            Enroll(2, Card(22));
            Enroll(30, Card(33));
            // Users 1, 2 and 30 come back in number order through ReadAllUserID and GetAllUserID,
            // and each gets one row in both tables.
            Click(form, "btnGetAllEnrollData_Click");
            Assert.Equal("GetAllUserData OK", Message);
            Assert.Equal(3, t.DCount("tblEnroll", ""));
            Assert.Equal(3, t.DCount("KJ_tblEnroll", ""));
            Enroll(2, Card(222));
            // Reading again after user 2's card changed to 222 replaces that user's rows instead
            // of adding new ones.
            Click(form, "btnGetAllEnrollData_Click");
            Assert.Equal(3, t.DCount("tblEnroll", ""));
            Assert.Equal(OnTerminal(2).Serialize(), (byte[])t.DLookup("tblEnroll", "EnrollData", "EnrollNumber = 2"));
            Assert.Equal("222", Row(2)["txtCard0"]);

            Click(form, "btnGetEnrollInfo_Click");
            var info = Get<ListBox>("lstEnrollInfo").Items.Cast<string>().ToList();
            Assert.Equal(4, info.Count);
            // The list holds one header line plus a line per user; the last line is user 30, the
            // third user, with its number padded to eight digits.
            Assert.Equal("0003    00000030     0     1     0     0     0", info[3]);
            string[] file = File.ReadAllLines(Program.gConnRec.enrollFileNameList);
            Assert.Equal(info, file);
            Click(form, "btnGetEnrollInfo_Click");
            // A second listing appends its four lines, making eight in all.
            Assert.Equal(8, File.ReadAllLines(Program.gConnRec.enrollFileNameList).Length);

            Program.GetSFC3KPC_DLL().EmptyEnrollData(Program.machineId);
            // With the terminal emptied, SetAll writes every stored user back, user 2 with its
            // latest card, 222.
            Click(form, "btnSetAllEnrollData_Click");
            Assert.Equal("SetAllUserData OK", Message);
            Assert.Equal(new[] { 11, 222, 33 }, new[] { 1, 2, 30 }.Select(n => OnTerminal(n).dwCardData[0]));
        }

        [Fact]
        public void EmptyAndClearAllOnlyWhenConfirmed()
        {
            // Both handlers ask for confirmation the same way, so one loop body checks each of
            // them.
            foreach (string handler in new[] { "btnEmptyEnroll_Click", "btnClearAllData_Click" })
            {
                Enroll(1, Card(11));
                using (var no = new Answerer(new[] { "No" }))
                {
                    Click(form, handler);
                    // Exactly one box is shown, and answering No stops the action.
                    Assert.Single(no.Seen);
                }
                Assert.Equal(1, OnTerminal(1).dwValidCard);
                using (new Answerer(new[] { "Yes" })) Click(form, handler);
                Assert.Equal(0, OnTerminal(1).dwValidCard);
                // Yes clears the terminal, and the form reports no error.
                Assert.Equal("No Error", Message);
            }
        }

        [Fact]
        public void GridRefreshPicksClearsAndTheScreenCloses()
        {
            Enroll(1, Card(11));
            Enroll(2, Card(22));
            Click(form, "btnGetAllEnrollData_Click");
            Click(form, "btnRefresh_Click");
            DataGridView grid = Get<DataGridView>("dgvEnrollUsers");
            // Refresh fills the grid from the two rows that the get-all stored.
            Assert.Equal(2, ((DataTable)grid.DataSource).Rows.Count);
            // The row is found by its first cell, so the grid's order does not matter.
            int row = grid.Rows.Cast<DataGridViewRow>().First(r => Convert.ToInt32(r.Cells[0].Value) == 2).Index;
            ClickGrid(row);
            Assert.Equal("2", Get<TextBox>("txtEnrollNum").Text);
            Assert.Equal("22", Get<TextBox>("txtCard0").Text);
            Assert.True(Get<CheckBox>("chkCard").Checked);
            // A header click (row -1) resets the screen: number 0, card unchecked.
            ClickGrid(-1);
            Assert.Equal("0", Get<TextBox>("txtEnrollNum").Text);
            Assert.False(Get<CheckBox>("chkCard").Checked);

            Get<TextBox>("txtCard0").Text = "5";
            Get<CheckBox>("chkManager").Checked = true;
            // ClearText empties the text boxes and unchecks the flags.
            Click(form, "btnClearText_Click");
            Assert.Equal("", Get<TextBox>("txtCard0").Text);
            Assert.False(Get<CheckBox>("chkManager").Checked);

            // frmMain stays hidden while the enrol screen is open and shows again on exit.
            Assert.False(main.Visible);
            Click(form, "btnExit_Click");
            Assert.True(main.Visible);
        }

        [Fact]
        public void ChangeUserNoThenDeleteThePickedRow()
        {
            Enroll(3, Card(33));
            Enroll(4, Card(44));
            Click(form, "btnGetAllEnrollData_Click");
            Number(3);
            Click(form, "btnGetEnrollData_Click");

            // The first answer confirms; the second types 4 into the New User Id prompt and
            // presses OK.
            using (var answers = new Answerer(new[] { "Yes" }, new[] { "OK", "4" }))
            {
                Click(form, "btnChangeUserNo_Click");
                Assert.Equal(new[] { "Confirm", "New User Id " }, answers.Seen);
            }
            // User 4 already exists, so nothing moves: user 3 keeps card 33.
            Assert.Equal("new user id already exist Duplicate No", Message);
            Assert.Equal(33, OnTerminal(3).dwCardData[0]);

            // With 7 free, the record moves on the terminal and in the database, and the number
            // box shows 7.
            using (new Answerer(new[] { "Yes" }, new[] { "OK", "7" })) Click(form, "btnChangeUserNo_Click");
            Assert.Equal(0, OnTerminal(3).dwValidCard);
            Assert.Equal(33, OnTerminal(7).dwCardData[0]);
            Assert.Null(Row(3));
            Assert.NotNull(Row(7));
            Assert.Equal("7", Get<TextBox>("txtEnrollNum").Text);

            DataGridView grid = Get<DataGridView>("dgvEnrollUsers");
            int row = grid.Rows.Cast<DataGridViewRow>().First(r => Convert.ToInt32(r.Cells[0].Value) == 7).Index;
            ClickGrid(row);
            // Deleting the picked row removes only database row 7; the terminal keeps user 7, and
            // row 4 stays.
            using (new Answerer(new[] { "OK" })) Click(form, "btnDeleteRecord_Click");
            Assert.Null(Row(7));
            Assert.NotNull(Row(4));
            Assert.Equal(33, OnTerminal(7).dwCardData[0]);
        }

        [Fact]
        public void MoveToMyDbAndDeleteDb()
        {
            Enroll(11, Card(1));
            Click(form, "btnGetAllEnrollData_Click");
            Assert.Equal(1, t.DCount("tblEnroll", ""));
            string hex11 = BitConverter.ToString(Card(111).Serialize()).Replace("-", "");
            string hex12 = BitConverter.ToString(Card(122).Serialize()).Replace("-", "");
            // The tblEnroll1 rows for 11 and 12 are written as hex blob literals of serialized
            // card records.
            Assert.True(t.Exec_S("insert into tblEnroll1 values (11, X'" + hex11 + "'); insert into tblEnroll1 values (12, X'" + hex12 + "')"));

            // Move copies tblEnroll1 into KJ_tblEnroll: row 11 is replaced with card 111 and row
            // 12 is added, two rows in all.
            using (new Answerer(new[] { "OK" })) Click(form, "btnMoveToMyDB_Click");
            Assert.Equal(2, t.DCount("KJ_tblEnroll", ""));
            Assert.Equal("111", Row(11)["txtCard0"]);
            Assert.Equal(Card(111).Serialize(), (byte[])Row(11)["EnrollData"]);
            Assert.Equal("122", Row(12)["txtCard0"]);

            // DeleteDB empties tblEnroll but leaves KJ_tblEnroll untouched.
            Click(form, "btnDeleteDB_Click");
            Assert.Equal(0, t.DCount("tblEnroll", ""));
            Assert.Equal(2, t.DCount("KJ_tblEnroll", ""));
        }
    }
}
