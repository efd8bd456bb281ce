/*
 * Shows operation-log records in a list view and lets the user fetch all of them or those in a
 * time range for one device serial number. On load, the time boxes are set to the start and end of
 * today and the serial combo is filled; the combo is rebuilt again on every drop-down. Both fetch
 * buttons first get a list of OpLog records, then clear the view and add each record through
 * AddNewOpLogToListview, which numbers rows and turns type codes into text through GetOpTypeStr.
 * LoadLng replaces captions and the period-query warning from an ini file.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

using SelsaVio.DBProcess;

namespace SelsaVio.NewControl
{
    public partial  class OpLogMngTab : UserControl
    {
        public OpLogMngTab()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Translated warning for an empty time box; it stays empty until LoadLng reads it, so the
        /// warning label would then show blank text.
        /// </summary>
        string labMsgText = "";
        /// <summary>
        /// The path is taken relative to the current working directory. Column indexes 0 to 8
        /// follow the order given to Columns.AddRange, so reordering columns there changes which
        /// caption each key sets. If a read throws, a message box appears and the captions after
        /// that read keep their earlier text.
        /// </summary>
        public void LoadLng(string langPath)
        {
            try
            {
                Ini ini = new Ini(Directory.GetCurrentDirectory() + "/" + langPath);
                lvOplog.Columns[0].Text = ini.Read("OpLog Manage", "colIndex");
                lvOplog.Columns[1].Text = ini.Read("OpLog Manage", "colOperator");
                lvOplog.Columns[2].Text = ini.Read("OpLog Manage", "colOptype");
                lvOplog.Columns[3].Text = ini.Read("OpLog Manage", "colOptime");
                lvOplog.Columns[4].Text = ini.Read("OpLog Manage", "colObj1");
                lvOplog.Columns[5].Text = ini.Read("OpLog Manage", "colObj2");
                lvOplog.Columns[6].Text = ini.Read("OpLog Manage", "colObj3");
                lvOplog.Columns[7].Text = ini.Read("OpLog Manage", "colObj4");
                lvOplog.Columns[8].Text = ini.Read("OpLog Manage", "colOpSN");
                labOpSN.Text = ini.Read("OpLog Manage", "labOpSN");
                labStarttimeOplog.Text = ini.Read("OpLog Manage", "labStarttimeOplog");
                labEndtimeOplog.Text = ini.Read("OpLog Manage", "labEndtimeOplog");
                labMsgText = ini.Read("OpLog Manage", "labMsgOplog1");
                btnClearOpLog.Text = ini.Read("OpLog Manage","btnClearOpLog");
                btnGetAllOplog.Text = ini.Read("OpLog Manage", "btnGetAllOplog");
                btnGetPeriodLog.Text = ini.Read("OpLog Manage", "btnGetPeriodLog");
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Runs on every drop-down, so the list always reflects the current device serials. The
        /// leading empty item lets the user choose no serial, which the period query passes on as
        /// an empty string. If fetching serials fails, the error is ignored and only the empty item
        /// remains.
        /// </summary>
        private void GetAllDevSNToCmbo(object sender, EventArgs e)
        {
            cboOpSN.Items.Clear();
            cboOpSN.Items.Add("");
            try
            {
                List<string> devSNInfoList = OptDevice.GetAllDevSN();
                for (int i = 0; i < devSNInfoList.Count; i++)
                {
                    cboOpSN.Items.Add(devSNInfoList[i]);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Flag 1 gives midnight and flag 2 gives 23:59:59 of today; any other flag gives the fixed
        /// string. Month and day are not zero-padded, so month 3 and day 5 produce "-3-5" rather
        /// than "-03-05".
        /// </summary>
        private string GetNowDateStr(int flag)
        {
            string getnowdatetimestr = "";
            //2015-02-03 00:00:00
            int flagDateBegin = 1;
            int flagDateEnd = 2;
            int year = System.DateTime.Now.Year;
            int month = System.DateTime.Now.Month;
            int day = System.DateTime.Now.Day;

            if (flag == flagDateBegin)
            {
                getnowdatetimestr = (year).ToString() + "-" + (month).ToString() + "-" + (day).ToString() + " " + "00:00:00";
            }
            else if (flag == flagDateEnd)
            {
                getnowdatetimestr = (year).ToString() + "-" + (month).ToString() + "-" + (day).ToString() + " " + "23:59:59";
            }
            else
            {
                getnowdatetimestr = "2015-02-03 00:00:00";
            }
            return getnowdatetimestr;
        }

        /// <summary>
        /// Fills the period boxes with today's full range and preloads the serial combo, so a
        /// period query works without typing.
        /// </summary>
        private void LoadDefaultData(object sender, EventArgs e)
        {
            int flagDateBegin = 1;
            int flagDateEnd = 2;
            txtStarttimeOplog.Text = GetNowDateStr(flagDateBegin);
            txtEndtimeOplog.Text = GetNowDateStr(flagDateEnd);
            GetAllDevSNToCmbo(sender, e);
        }

        private void OplogManageTab_Load(object sender, EventArgs e)
        {
            LoadDefaultData(sender, e);

            // This property is static, so the setting applies to every control in the process, not
            // just this tab.
            Control.CheckForIllegalCrossThreadCalls = false;
        }

        /// <summary>
        /// The row number is the item count plus one at the time of adding, so numbering restarts
        /// at 1 after the list is cleared. Subitems must be appended in column order: admin, type,
        /// time, four params, SN. The Count - 1 lookups refer to the row just added.
        /// </summary>
        public void AddNewOpLogToListview(OpLog oplog)
        {
            lvOplog.Items.Add((lvOplog.Items.Count + 1).ToString());
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.Operator);
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(GetOpTypeStr(oplog.OpType));
            // Day first with a 24-hour clock, unlike the year-first text expected in the period
            // boxes.
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.OpTime.ToString("dd/MM/yyyy HH:mm:ss"));
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.Obj1);
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.Obj2);
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.Obj3);
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.Obj4);
            lvOplog.Items[lvOplog.Items.Count - 1].SubItems.Add(oplog.DeviceID);
        }

        /// <summary>
        /// Codes "0" to "32" map to fixed English labels that LoadLng does not translate. Any other
        /// code is shown unchanged; for example, "40" displays as "40".
        /// </summary>
        private string GetOpTypeStr(string optype)
        {
            string opinfo = "";
            switch (optype)
            {
                case "0": opinfo = "Power ON Device"; break;
                case "1": opinfo = "Power OFF Device"; break;
                case "2": opinfo = "Fail Verification"; break;
                case "3": opinfo = "Generate an Alarm"; break;
                case "4": opinfo = "Enter Menu"; break;
                case "5": opinfo = "Modify Configuration"; break;
                case "6": opinfo = "Enroll FingerPrint"; break;
                case "7": opinfo = "Enroll Password"; break;
                case "8": opinfo = "Enroll HID Card"; break;
                case "9": opinfo = "Delete one User"; break;
                case "10": opinfo = "Delete FingerPrint"; break;
                case "11": opinfo = "Delete Password"; break;
                case "12": opinfo = "Delete RF Card"; break;
                case "13": opinfo = "Purge Data"; break;
                case "14": opinfo = "Create MF Card"; break;
                case "15": opinfo = "Enroll MF Card"; break;
                case "16": opinfo = "Register MF Card"; break;
                case "17": opinfo = "Delete MF Card"; break;
                case "18": opinfo = "Clean MF Card"; break;
                case "19": opinfo = "Copy Data to Card"; break;
                case "20": opinfo = "Copy C. D. to Device"; break;
                case "21": opinfo = "Set New Time"; break;
                case "22": opinfo = "Factory Setting"; break;
                case "23": opinfo = "Delete Att. Records"; break;
                case "24": opinfo = "Clean Admin. Privilege"; break;
                case "25": opinfo = "Modify Group Settings"; break;
                case "26": opinfo = "Modify User AC Settings"; break;
                case "27": opinfo = "Modify Time Zone"; break;
                case "28": opinfo = "Modify Unlock Settings"; break;
                case "29": opinfo = "Open Door Lock"; break;
                case "30": opinfo = "Enroll one User"; break;
                case "31": opinfo = "Modify FP Template"; break;
                case "32": opinfo = "Duress Alarm"; break;
                default: opinfo = optype; break;
            }
            return opinfo;
        }
        private void btnGetAllOplog_Click(object sender, EventArgs e)
        {
            try
            {
                // The fetch happens before the clear, so if Get throws, the rows already shown
                // stay in place.
                List<OpLog> oplogList = OptOpLog.Get();
                int size = oplogList.Count;
                lvOplog.Items.Clear();
                for (int i = 0; i < size; i++)
                {
                    this.AddNewOpLogToListview(oplogList[i]);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Load Oplog info error:" + ex.ToString());
            }
        }

        private void btnGetPeriodLog_Click(object sender, EventArgs e)
        {
            string starttime = "";
            string endtime = "";
            string sn = "";
            labMsg.Visible = false;

            //2012-02-09 01:00:01
            if ((txtStarttimeOplog.Text.Trim() != "") && (txtEndtimeOplog.Text.Trim() != ""))
            {
                starttime = txtStarttimeOplog.Text.Trim();
                endtime = txtEndtimeOplog.Text.Trim();
                sn = cboOpSN.Text.Trim();
            }
            else
            {
                labMsg.Visible = true;
                labMsg.Text = labMsgText;
                return;
            }
            try
            {
                // The times are passed as the trimmed text without parsing, and sn may be empty.
                // As with the full fetch, the list is cleared only after this call returns.
                List<OpLog> oplogList = OptOpLog.GetOplogByTime(starttime, endtime, sn);
                int size = oplogList.Count;
                lvOplog.Items.Clear();

                for (int i = 0; i < size; i++)
                {
                    this.AddNewOpLogToListview(oplogList[i]);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Load Oplog info error:" + ex.ToString());
            }
        }

        private void btnClearOpLog_Click(object sender, EventArgs e)
        {
            // Clears only the displayed rows; stored log records are not touched.
            lvOplog.Items.Clear();
        }
    }
}
