/*
 * Drives the main window's OpLog and SMS tabs through their private controls and click handlers,
 * against a freshly prepared database for each test. Open shows the window and visits the SMS tab
 * before going back to the first tab. Each test then sets text boxes, calls handlers by name, and
 * checks the list views, the status label and the rows in the database. Handlers and fields are
 * found by reflection through Wiring's Field and Click, so renaming one in a tab class breaks
 * these tests only when they run.
 */
using System;
using System.Data.SQLite;
using System.Linq;
using System.Windows.Forms;
using SelsaVio;
using SelsaVio.DBProcess;
using SelsaVio.NewControl;
using SFC3KCSharpSample;
using Xunit;
using static App.Tests.Wiring;

namespace App.Tests
{
    public class MainWindowTabsTests
    {
        /// <summary>
        /// The caller owns the returned form and must dispose it. The DoEvents after each selection
        /// lets the tab-change handling finish before the next step starts.
        /// </summary>
        private static frmMain Open()
        {
            var main = new frmMain();
            main.Show();
            main.tabs.SelectedIndex = 1;   // the SMS tab loads when it is first shown
            Application.DoEvents();
            main.tabs.SelectedIndex = 0;
            Application.DoEvents();
            return main;
        }

        /// <summary>
        /// Writes one OpLog row straight into pushdb with OpType '4', User '7' and Obj1–Obj4 set to
        /// 'a'–'d'. Only the operator, the time and the device differ between rows.
        /// </summary>
        private static void AddOpLog(string op, DateTime at, string device)
        {
            SqliteHelper.ExecuteNonQuery(SqliteHelper.ConnString,
                "insert into OpLog (Operator, OpTime, OpType, User, Obj1, Obj2, Obj3, Obj4, DeviceID) values (@o, @t, '4', '7', 'a', 'b', 'c', 'd', @d)",
                new SQLiteParameter("@o", op), new SQLiteParameter("@t", at), new SQLiteParameter("@d", device));
        }

        [Fact]
        public void OpLogTabListsAllOrAPeriodAndClears()
        {
            Fresh("oplogtab");
            OptDevice.Add(new Device { DevSN = "A1" });
            OptDevice.Add(new Device { DevSN = "B2" });
            DateTime today = DateTime.Today;
            // Two rows fall today and one falls three days back, so the period query and the full
            // query differ by exactly one row.
            AddOpLog("0", today.AddHours(9), "A1");
            AddOpLog("1", today.AddHours(10), "B2");
            AddOpLog("2", today.AddDays(-3), "A1");
            using (frmMain main = Open())
            {
                OpLogMngTab tab = main.opLogTab;
                var start = Field<TextBox>(tab, "txtStarttimeOplog");
                var end = Field<TextBox>(tab, "txtEndtimeOplog");
                var sn = Field<ComboBox>(tab, "cboOpSN");
                var list = Field<ListView>(tab, "lvOplog");
                var msg = Field<Label>(tab, "labMsg");
                // The default start time is today's midnight with an unpadded month and day, so
                // month 3 and day 5 give "-3-5", not "-03-05".
                Assert.Equal(today.Year + "-" + today.Month + "-" + today.Day + " 00:00:00", start.Text);
                // The device filter begins with an empty entry and then lists the serial numbers
                // in the order they were added.
                Assert.Equal(new[] { "", "A1", "B2" }, sn.Items.Cast<string>());
                Assert.Equal("Get Period Oplog", Field<Button>(tab, "btnGetPeriodLog").Text);

                Click(tab, "btnGetAllOplog_Click");
                // The full list is newest first, so the 10:00 B2 row leads. OpType '4' is shown as
                // "Enter Menu" and the time is formatted dd/MM/yyyy HH:mm:ss.
                Assert.Equal(3, list.Items.Count);
                ListViewItem first = list.Items[0];
                Assert.Equal(new[] { "1", "1", "Enter Menu", today.AddHours(10).ToString("dd/MM/yyyy HH:mm:ss"), "a", "b", "c", "d", "B2" },
                    first.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text));

                Click(tab, "btnGetPeriodLog_Click");
                // With the filter still blank, the period holds only today's two rows, newest
                // first. SubItems[8] is the device column.
                Assert.Equal(new[] { "B2", "A1" }, list.Items.Cast<ListViewItem>().Select(i => i.SubItems[8].Text));
                sn.Text = "A1";
                Click(tab, "btnGetPeriodLog_Click");
                // Choosing A1 narrows the result to operator "0" (SubItems[1]), because the other
                // A1 row is from three days back and outside the period.
                Assert.Equal(new[] { "0" }, list.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text));

                end.Text = "";
                Click(tab, "btnGetPeriodLog_Click");
                // An empty end time stops the query with a message and leaves the previous one-row
                // result in the list.
                Assert.True(msg.Visible);
                Assert.Equal("Please enter the start and the end time.", msg.Text);
                Assert.Single(list.Items);

                Click(tab, "btnClearOpLog_Click");
                Assert.Empty(list.Items);
                // Clearing empties only the list view; all three rows are still in the database.
                Assert.Equal(3, OptOpLog.Get().Count);
            }
        }

        [Fact]
        public void SmsTabSavesUploadsAndRemovesMessages()
        {
            Fresh("smstab");
            OptDevice.Add(new Device { DevSN = "A1" });
            using (frmMain main = Open())
            {
                SMSMngTab tab = main.smsTab;
                var id = Field<TextBox>(tab, "txtSMSID");
                var type = Field<ComboBox>(tab, "cbSMSType");
                var valid = Field<TextBox>(tab, "txtValidMin");
                var content = Field<TextBox>(tab, "txtSMSContent");
                var user = Field<TextBox>(tab, "txtUserID");
                var device = Field<ComboBox>(tab, "cbSMSDevSn");
                var list = Field<ListView>(tab, "lstSMSInfo");
                var msg = Field<Label>(tab, "labSMSMsg");
                // Unlike the OpLog filter, this device list has no empty first entry.
                Assert.Equal(new[] { "A1" }, device.Items.Cast<string>());

                Click(tab, "btnSMSMngNew_Click");
                // New resets the form to a public message (type index 0), valid for 60 minutes,
                // with no ID.
                Assert.Equal(0, type.SelectedIndex);
                Assert.Equal("60", valid.Text);
                Assert.Equal("", id.Text);
                Click(tab, "btnSMSMngAdd_Click");
                Assert.Equal("Please enter the SMS ID.", msg.Text);

                // A non-numeric ID gets past the missing-ID check and fails at save time with the
                // general error.
                id.Text = "5x";
                Click(tab, "btnSMSMngAdd_Click");
                Assert.Equal("The message could not be saved.", msg.Text);
                id.Text = "5";
                content.Text = "Hello";
                Click(tab, "btnSMSMngAdd_Click");
                Assert.Equal("The message was added.", msg.Text);
                // A public message is stored with Type 253. Saving again under the same ID updates
                // that row and does not add a second one.
                Assert.Equal(253, OptSMS.Get(5).Type);
                content.Text = "Hello all";
                Click(tab, "btnSMSMngAdd_Click");
                Assert.Equal("The message was updated.", msg.Text);
                Assert.Equal("Hello all", OptSMS.Get(5).Content);
                Assert.Single(OptSMS.Get());
                Assert.Equal("Hello all", list.Items[0].SubItems[4].Text);

                Click(tab, "btnSMSMngNew_Click");
                id.Text = "6";
                // Type index 1 selects a personal message, which enables the user ID box and
                // requires a value in it before saving.
                type.SelectedIndex = 1;
                Assert.True(user.Enabled);
                content.Text = "See me";
                Click(tab, "btnSMSMngAdd_Click");
                Assert.Equal("A personal message needs a user ID.", msg.Text);
                Assert.Null(OptSMS.Get(6));
                user.Text = "7";
                Click(tab, "btnSMSMngAdd_Click");
                // Personal messages are stored with Type 254.
                Assert.Equal(254, OptSMS.Get(6).Type);
                Assert.Equal(2, list.Items.Count);

                device.Text = "A1";
                // With no row selected in the list, upload reports no such message, even though
                // message 6 is in the database.
                Click(tab, "btnSMSMngUpload_Click");
                Assert.Equal("There is no such message.", msg.Text);
                // Selecting a row fills the form from it; DoEvents lets the selection event run
                // before the ID is checked.
                list.Items[0].Selected = true;
                Application.DoEvents();
                Assert.Equal("5", id.Text);
                Click(tab, "btnSMSMngUpload_Click");
                Assert.Equal("The public message was queued for the device.", msg.Text);
                list.Items[0].Selected = false;
                list.Items[1].Selected = true;
                Click(tab, "btnSMSMngUpload_Click");
                Assert.Equal("The personal message was queued for the device.", msg.Text);
                // The public upload queued one command and the personal upload queued two: the
                // message itself, and a USER_SMS line that ties user PIN 7 to message 6.
                var cmds = SqliteHelper.ExecuteReader("select DevSN, Content from DeviceCmds order by ID");
                var rows = new System.Collections.Generic.List<string>();
                using (cmds) while (cmds.Read()) rows.Add(cmds.GetString(0) + "|" + cmds.GetString(1));
                Assert.Equal(3, rows.Count);
                // StartsWith is used because the rest of the line holds a StartTime value that the
                // test does not fix.
                Assert.StartsWith("A1|DATA UPDATE SMS MSG=Hello all\tTAG=253\tUID=5\tMIN=60\tStartTime=", rows[0]);
                Assert.StartsWith("A1|DATA UPDATE SMS MSG=See me\tTAG=254\tUID=6\t", rows[1]);
                Assert.Equal("A1|DATA UPDATE USER_SMS PIN=7\tUID=6", rows[2]);
                // An unknown serial number is reported as no such device.
                device.Text = "Z9";
                Click(tab, "btnSMSMngUpload_Click");
                Assert.Equal("There is no such device.", msg.Text);

                // Remove works from the ID text box, not from the list selection, and refreshes
                // the list down to the one remaining message.
                id.Text = "6";
                Click(tab, "btnSMSMngRemove_Click");
                Assert.Equal("The message was removed.", msg.Text);
                Assert.Null(OptSMS.Get(6));
                Assert.Equal(new[] { "5" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
                // An absent ID and a non-numeric ID both give the same no-such-message result.
                id.Text = "9";
                Click(tab, "btnSMSMngRemove_Click");
                Assert.Equal("There is no such message.", msg.Text);
                id.Text = "x";
                Click(tab, "btnSMSMngRemove_Click");
                Assert.Equal("There is no such message.", msg.Text);
            }
        }
    }
}
