/*
 * Manages SMS records in a tab: rows from DBProcess.OptSMS fill the list, selecting a row copies
 * its columns into the edit fields, and the buttons save, delete or send a record. Save and delete
 * act on the SMS ID typed into the edit fields and keep the list in step with the database. Upload
 * reads the selected list row instead and queues text commands through DBProcess.OptDeviceCmds for
 * the device named in the device box. Type codes 253, 254 and 255 map to combo indexes 0, 1 and 2
 * both ways, and index 1 alone enables the user ID box. Status texts come from labMsg by index,
 * and only LoadLng fills it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Threading;
namespace SelsaVio.NewControl
{
    public partial class SMSMngTab : UserControl
    {

        /// <summary>
        /// Status texts for SMSMessageShow, one slot per key labMsg0 to labMsg12; every slot is
        /// null until LoadLng runs. Indexes used below: 0 empty SMS ID, 1 missing user ID, 2 added,
        /// 3 updated, 4 bad input or save error, 5 unknown device, 6 to 8 upload stages, 9 upload
        /// failed, 10 no such record, 11 deleted, 12 delete failed.
        /// </summary>
        private string[] labMsg = new String[13];

        public SMSMngTab()
        {
            InitializeComponent();
        }

        /// <summary>
        /// 语言初始化
        /// </summary>
        /// <param name="langPath"></param>
        public void LoadLng(string langPath)
        {
            try
            {
                // The path is built from the process's current directory, and every text below
                // comes from the "SMS Manage" section.
                Ini lng = new Ini(Directory.GetCurrentDirectory() + "/" + langPath);
                this.lstSMSInfo.Columns[0].Text = lng.Read("SMS Manage", "colSMSId");
                this.lstSMSInfo.Columns[1].Text = lng.Read("SMS Manage", "colSMSType");
                this.lstSMSInfo.Columns[2].Text = lng.Read("SMS Manage", "colValidTime");
                this.lstSMSInfo.Columns[3].Text = lng.Read("SMS Manage", "colStartTime");
                this.lstSMSInfo.Columns[4].Text = lng.Read("SMS Manage", "colContent");
                this.lstSMSInfo.Columns[5].Text = lng.Read("SMS Manage", "colUserID");
                this.labSmsType.Text = lng.Read("SMS Manage", "labSmsType");
                this.labSMSId.Text = lng.Read("SMS Manage", "labSMSId");
                this.labValidTime.Text = lng.Read("SMS Manage", "labValidTime");
                this.labStartTime.Text = lng.Read("SMS Manage", "labStartTime");
                this.labSMSContent.Text = lng.Read("SMS Manage", "labSMSContent");
                this.labUserID.Text = lng.Read("SMS Manage", "labUserID");
                this.labDeviceSel.Text = lng.Read("SMS Manage", "labDeviceSel");
                this.btnSMSMngNew.Text = lng.Read("SMS Manage", "btnSMSMngNew");
                this.btnSMSMngAdd.Text = lng.Read("SMS Manage", "btnSMSMngAdd");
                this.btnSMSMngUpload.Text = lng.Read("SMS Manage", "btnSMSMngUpload");
                this.btnSMSMngRemove.Text = lng.Read("SMS Manage", "btnSMSMngRemove");

                // Replacing the items drops the current selection. Keep the cbSMSType0, 1, 2
                // order, because save and row selection map indexes 0, 1 and 2 to type codes 253,
                // 254 and 255.
                this.cbSMSType.Items.Clear();
                this.cbSMSType.Text = "";
                this.cbSMSType.Items.Add(lng.Read("SMS Manage", "cbSMSType0"));
                this.cbSMSType.Items.Add(lng.Read("SMS Manage", "cbSMSType1"));
                this.cbSMSType.Items.Add(lng.Read("SMS Manage", "cbSMSType2"));

                this.labMsg[0] = lng.Read("SMS Manage", "labMsg0");
                this.labMsg[1] = lng.Read("SMS Manage", "labMsg1");
                this.labMsg[2] = lng.Read("SMS Manage", "labMsg2");
                this.labMsg[3] = lng.Read("SMS Manage", "labMsg3");
                this.labMsg[4] = lng.Read("SMS Manage", "labMsg4");
                this.labMsg[5] = lng.Read("SMS Manage", "labMsg5");
                this.labMsg[6] = lng.Read("SMS Manage", "labMsg6");
                this.labMsg[7] = lng.Read("SMS Manage", "labMsg7");
                this.labMsg[8] = lng.Read("SMS Manage", "labMsg8");
                this.labMsg[9] = lng.Read("SMS Manage", "labMsg9");
                this.labMsg[10] = lng.Read("SMS Manage", "labMsg10");
                this.labMsg[11] = lng.Read("SMS Manage", "labMsg11");
                this.labMsg[12] = lng.Read("SMS Manage", "labMsg12");
            }
            catch (System.Exception ex)
            {
                // An exception stops reading at that point and is shown in a message box; texts
                // already set keep their new values.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// 短信信息显示
        /// </summary>
        /// <param name="msgindex"></param>
        private void SMSMessageShow(int msgindex)
        {
            // Shown here because each button handler hides the label before it starts; an index
            // outside 0 to 12 throws.
            this.labSMSMsg.Visible = true;
            this.labSMSMsg.Text = this.labMsg[msgindex];
        }

        /// <summary>
        ///  下发短信到控件
        /// </summary>
        private void LoadAllSMS()
        {
            // Clearing first means repeated calls rebuild the list instead of adding duplicate
            // rows; rows follow the order OptSMS.Get returns.
            lstSMSInfo.Items.Clear();
            List<SMS> sms = DBProcess.OptSMS.Get();

            foreach (SMS sm in sms)
            {
                lstSMSAddToList(sm);
            }
        }

        /// <summary>
        /// 刷新设备下拉框
        /// </summary>
        private void cbSMSDevSn_DropDown(object sender, EventArgs e)
        {
            // Runs every time the list opens, and once from Load, so devices added later appear.
            // Because the list is cleared first, a failed read leaves it empty or partly filled,
            // and no message is shown.
            cbSMSDevSn.Items.Clear();
            try
            {
                List<string> devs = DBProcess.OptDevice.GetAllDevSN();
                for (int i = 0; i < devs.Count; i++)
                {
                    cbSMSDevSn.Items.Add(devs[i]);
                }
            }
            catch (System.Exception)
            {
                return;
            }
        }

        /// <summary>
        /// 控件加载时的初始化
        /// </summary>
        private void SMSMngTab_Load(object sender, EventArgs e)
        {
            labSMSMsg.Visible = false;
            // Start time is prefilled in GetNowDateStr's unpadded form, which save later parses
            // with DateTime.TryParse.
            txtStartTime.Text = GetNowDateStr();
            txtUserID.Enabled = false;
            LoadAllSMS();
            cbSMSDevSn_DropDown(sender, e);
            // The property is static, so this turns off cross-thread checking for every control in
            // the process, not only this tab.
            Control.CheckForIllegalCrossThreadCalls = false;
        }

        /// <summary>
        /// 短信显示控件中加新的内容
        /// </summary>
        /// <param name="sms"></param>
        public void lstSMSAddToList(SMS sms)
        {

            // The first column holds SMSId as text; lstSMSUpdate and lstSMSInfoDel find rows by
            // comparing against it. Items[Count - 1] is the new row because the list does not
            // sort.
            lstSMSInfo.Items.Add(sms.SMSId.ToString());
            // Sub-items follow column order (type code, valid minutes, start time, content, user
            // ID); the selection and upload handlers read them back by these indexes.
            lstSMSInfo.Items[lstSMSInfo.Items.Count - 1].SubItems.Add(sms.Type.ToString());
            lstSMSInfo.Items[lstSMSInfo.Items.Count - 1].SubItems.Add(sms.ValidTime.ToString());
            // Written zero-padded, e.g. 2015-02-28 11:48:00, and this text is what upload sends as
            // StartTime.
            lstSMSInfo.Items[lstSMSInfo.Items.Count - 1].SubItems.Add(sms.BeginTime.ToString("yyyy-MM-dd HH:mm:ss"));
            lstSMSInfo.Items[lstSMSInfo.Items.Count - 1].SubItems.Add(sms.Content);
            lstSMSInfo.Items[lstSMSInfo.Items.Count - 1].SubItems.Add(sms.UserID);

            lstSMSInfo.Refresh();
        }

        /// <summary>
        /// 短信显示控件中更新内容
        /// </summary>
        /// <param name="sms"></param>
        private void lstSMSUpdate(SMS sms)
        {
            // BeginInvoke queues the change on the UI thread and returns at once, so the row is
            // updated after the save handler finishes. Only the first row whose ID text matches is
            // changed; with no match the list stays as it is.
            this.BeginInvoke(new ThreadStart(delegate             {
                foreach (ListViewItem ls in lstSMSInfo.Items)
                {
                    if (ls.Text == sms.SMSId.ToString())
                    {
                        ls.SubItems[1].Text = sms.Type.ToString();
                        ls.SubItems[2].Text = sms.ValidTime.ToString();
                        ls.SubItems[3].Text = sms.BeginTime.ToString("yyyy-MM-dd HH:mm:ss");
                        ls.SubItems[4].Text = sms.Content;
                        ls.SubItems[5].Text = sms.UserID;
                        break;
                    }
                }
                lstSMSInfo.Refresh();
            }));
        }

        /// <summary>
        /// 短信列表框选中项改变
        /// </summary>
        private void lstSMSInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The event also fires when the selection is cleared; the edit fields then keep their
            // values.
            if (lstSMSInfo.SelectedItems.Count > 0)
            {
                txtSMSID.Text = lstSMSInfo.SelectedItems[0].SubItems[0].Text;
                int iType = Convert.ToInt32(lstSMSInfo.SelectedItems[0].SubItems[1].Text);
                int iselIndex = 0;
                // Type code back to combo index: 253 gives 0, 254 gives 1, anything else 2.
                // Setting SelectedIndex runs cbSMSType_SelectedIndexChanged, so a 254 row enables
                // the user ID box.
                if (iType == 253)
                {
                    iselIndex = 0;
                }
                else if (iType == 254)
                {
                    iselIndex = 1;
                }
                else
                {
                    iselIndex = 2;
                }
                cbSMSType.SelectedIndex = iselIndex;
                txtValidMin.Text = lstSMSInfo.SelectedItems[0].SubItems[2].Text;
                txtStartTime.Text = lstSMSInfo.SelectedItems[0].SubItems[3].Text;
                txtSMSContent.Text = lstSMSInfo.SelectedItems[0].SubItems[4].Text;
                txtUserID.Text = lstSMSInfo.SelectedItems[0].SubItems[5].Text;
            }
        }

        /// <summary>
        /// 控件中删除当前项
        /// </summary>
        private void lstSMSInfoDel(SMS sms)
        {
            // Compares the ID column with the same SMSId text lstSMSAddToList writes.
            foreach (ListViewItem Litem in lstSMSInfo.Items)
            {
                if (String.Compare(Litem.SubItems[0].Text, sms.SMSId.ToString()) == 0)
                {
                    lstSMSInfo.Items.Remove(Litem);
                }
            }
            lstSMSInfo.Refresh();
        }

        /// <summary>
        /// 获取当前时间
        /// </summary>
        private string GetNowDateStr()
        {
            string nowDateStr = "";
            DateTime now = DateTime.Now;
            int year = now.Year;
            int month = now.Month;
            int day = now.Day;
            int hour = now.Hour;
            int minute = now.Minute;
            int second = now.Second;
            // Fields are not zero-padded: 8 Feb 2015 09:05:03 gives "2015-2-8 9:5:3", unlike the
            // "yyyy-MM-dd HH:mm:ss" format used in the list. All fields come from one reading of
            // the clock.
            nowDateStr = year.ToString() + "-" + month.ToString() + "-" + day.ToString() + " " + hour.ToString() + ":" + minute.ToString() + ":" + second.ToString();
            return nowDateStr;
        }

        /// <summary>
        /// 下拉列表选中项改变
        /// </summary>
        private void cbSMSType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only index 1 enables the box; any other index, including -1 with nothing selected,
            // disables it. Save maps that same index to type 254, the only type that keeps a user
            // ID.
            txtUserID.Enabled = false;
            if (cbSMSType.SelectedIndex == 1)
            {
                txtUserID.Enabled = true;
            }
        }

        #region temporary button event define

        /// <summary>
        ///  SMS system 短信控制系统  ，新建按钮按下
        /// 功能为，清除，并自动添加可用的的内容。
        /// </summary>
        private void btnSMSMngNew_Click(object sender, EventArgs e)
        {
            labSMSMsg.Visible = false;
            // Index 0 also disables the user ID box through the type handler. The SMS ID is left
            // empty, so Save shows message 0 until one is typed.
            cbSMSType.SelectedIndex = 0;
            txtSMSID.Text = String.Empty;
            txtValidMin.Text = "60";
            txtStartTime.Text = GetNowDateStr();
            txtSMSContent.Text = String.Empty;
            txtUserID.Text = String.Empty;
        }

        /// <summary>
        /// 保存短信
        /// </summary>
        private void btnSMSMngAdd_Click(object sender, EventArgs e)
        {
            labSMSMsg.Visible = false;
            if (txtSMSID.Text.Trim() == "")
            {
                SMSMessageShow(0);
                return;
            }
            SMS sm;
            // A database hit means this save is an update; otherwise a new SMS is built, and its
            // ID (0 when not loaded) selects Add below. An ID, minutes or start time that does not
            // parse is not saved.
            int smsId, validMin;
            DateTime beginTime;
            if (!int.TryParse(txtSMSID.Text, out smsId) || !int.TryParse(txtValidMin.Text.Trim(), out validMin) || !DateTime.TryParse(txtStartTime.Text.Trim(), out beginTime))
            {
                SMSMessageShow(4);
                return;
            }
            sm = DBProcess.OptSMS.Get(smsId);
            if (sm == null)
            {
                sm = new SMS();
            }
            // Index 0 gives 253, 1 gives 254, and anything else, including -1 with no selection,
            // gives 255.
            int typeIndex = cbSMSType.SelectedIndex;
            int type = 253;
            if (typeIndex == 0)
            {
                type = 253;
            }
            else if (typeIndex == 1)
            {
                type = 254;
            }
            else
            {
                type = 255;
            }

            sm.Type = type;
            sm.SMSId = smsId;
            // The start time is parsed using the current culture; the New button fills this field
            // with GetNowDateStr text such as "2015-2-8 9:5:3".
            sm.BeginTime = beginTime;
            sm.Content = txtSMSContent.Text.Trim();
            sm.ValidTime = validMin;
            sm.UserID = txtUserID.Text.Trim();
            // Type 254 needs a user ID, message 1 otherwise; for 253 and 255 any typed user ID is
            // cleared before saving.
            if (type == 254)
            {
                if (sm.UserID == "")
                {
                    SMSMessageShow(1);
                    return;
                }
            }
            else
            {
                sm.UserID = "";
            }
            int iRet = 0;

            try
            {
                // ID, not SMSId, chooses insert or update. An exception from the database call
                // skips the list change and shows message 4.
                if (sm.ID == 0)
                {
                    iRet = DBProcess.OptSMS.Add(sm);
                    lstSMSAddToList(sm);
                    SMSMessageShow(2);//新加短信成功
                }
                else
                {
                    iRet = DBProcess.OptSMS.Update(sm);
                    lstSMSUpdate(sm);
                    SMSMessageShow(3);//更新短信信息成功
                }
            }
            catch
            {
                SMSMessageShow(4);                 
            }
        }

        /// <summary>
        /// 向设备下发信息
        /// </summary>
        private void btnSMSMngUpload_Click(object sender, EventArgs e)
        {
            labSMSMsg.Visible = false;
            // The serial is whatever the combo shows, typed or picked; a looked-up record with a
            // null DevSN counts as no device.
            if (null == DBProcess.OptDevice.Get(cbSMSDevSn.Text).DevSN)
            {
                SMSMessageShow(5);//设备不存在
                return;
            }

            // This object holds the device serial and commit time; for type 254 it is reused for a
            // second command with only Content changed.
            DBProcess.DeviceCmds devCmd = new DBProcess.DeviceCmds();
            devCmd.DevSN = cbSMSDevSn.Text;
            devCmd.CommitTime = DateTime.Now;

            // Reads the selected list row rather than the edit fields, so unsaved edits are not
            // sent; with no row selected there is no message to send.
            if (lstSMSInfo.SelectedItems.Count == 0)
            {
                SMSMessageShow(10);//信息不存在
                return;
            }
            String uid = lstSMSInfo.SelectedItems[0].SubItems[0].Text;//当前选中的项中的值。
            String type = lstSMSInfo.SelectedItems[0].SubItems[1].Text;
            String min = lstSMSInfo.SelectedItems[0].SubItems[2].Text;
            String start = lstSMSInfo.SelectedItems[0].SubItems[3].Text;
            String msg = lstSMSInfo.SelectedItems[0].SubItems[4].Text;
            String pin = lstSMSInfo.SelectedItems[0].SubItems[5].Text;


            // Tab-separated key=value fields from the list row: row 1, 253, 60, 2015-02-28
            // 11:48:00, Welcome! gives MSG=Welcome!, TAG=253, UID=1, MIN=60, StartTime=2015-02-28
            // 11:48:00 after the prefix.
            devCmd.Content = String.Format("DATA UPDATE SMS MSG={0}\tTAG={1}\tUID={2}\tMIN={3}\tStartTime={4}", msg, type, uid, min, start);
            try
            {
                // A negative result from Add is failure, message 9; zero or more counts as queued.
                if (DBProcess.OptDeviceCmds.Add(devCmd) >= 0)
                {
                    SMSMessageShow(6);//下发命令成功
                    // Type 254 also sends a command pairing the SMS ID with the row's user ID as
                    // PIN, then shows message 7; other types show message 8, so message 6 is
                    // replaced at once.
                    if (Convert.ToInt32(type) == 254)
                    {
                        devCmd.Content = String.Format("DATA UPDATE USER_SMS PIN={0}\tUID={1}", pin, uid);
                        DBProcess.OptDeviceCmds.Add(devCmd);
                        SMSMessageShow(7);
                        return;
                    }
                    SMSMessageShow(8);
                    return;
                }
                SMSMessageShow(9);//失败
            }
            catch
            {
                SMSMessageShow(9);
            }
        }

        /// <summary>
        /// 删除短信
        /// </summary>
        private void btnSMSMngRemove_Click(object sender, EventArgs e)
        {
            labSMSMsg.Visible = false;
            // The ID is not trimmed here, so a blank-only ID passes this check and fails the parse
            // below with message 10.
            if (txtSMSID.Text == "")
            {
                SMSMessageShow(0);
                return;
            }

            SMS sm;
            int smsId;
            // The record must exist in the database; sm is then used to find the list row to
            // remove.
            if (!int.TryParse(txtSMSID.Text, out smsId) || null == (sm = DBProcess.OptSMS.Get(smsId)))
            {
                SMSMessageShow(10);//信息不存在
                return;
            }
            // The ID goes in as a one-element list of strings; only a result above zero removes
            // the row and shows message 11, otherwise message 12.
            if (DBProcess.OptSMS.Delete(new List<string> { txtSMSID.Text }) > 0)
            {
                lstSMSInfoDel(sm);
                SMSMessageShow(11);//信息删除成功
                return;
            }
            SMSMessageShow(12);//删除失败
        }
        #endregion



    }
}
