/*
 * Reads user enrolment records from a terminal through the SDK object returned by
 * Program.GetSFC3KPC_DLL and writes them back, keeping a copy of each record in KJ_tblEnroll with
 * its decoded fields next to the raw bytes. Each device action passes a pinned byte buffer to the
 * SDK and shows Program.GetErrorString in lblMessage. Downloaded bytes go to SaveToDB, which
 * decodes them with EnrollData.GetFromBinary, flattens them into an EnrollUsers value and rewrites
 * the local row. Clicking a grid row decodes the stored bytes into the controls and into the
 * shared enrollData field, which the Set button serialises. Bulk upload copies every KJ_tblEnroll
 * blob back to the terminal.
 */
using SDKHelper;
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// Screen that reads, writes, renumbers and deletes user enrolment records on the terminal and
    /// mirrors them into the KJ_tblEnroll table. Device calls are wrapped between
    /// EnableDevice(false) and EnableDevice(true) so the terminal is held while records change.
    /// </summary>
    public class frmEnroll : Form
    {
        /// <summary>
        /// The user picked in the grid. The fields are written through ref helpers and reset before
        /// each new selection, so values from an earlier row do not carry over.
        /// </summary>
        EnrollUsers selectedEnrollUser;

        /// <summary>
        /// Working copy of the current record. Grid clicks, single reads and the enrolment info
        /// listing all overwrite it, and the Set button serialises it back to the device.
        /// </summary>
        EnrollData enrollData = new EnrollData();

        /// <summary>
        /// Created on first use and reused afterwards. Each method that uses it opens and closes it
        /// around its own command.
        /// </summary>
        System.Data.OleDb.OleDbConnection con = null;
        System.Data.OleDb.OleDbConnection con2 = null;
        /// <summary>
        /// Replaced with a new command by each call to the insert and update helpers, so parameters
        /// never carry over from an earlier command.
        /// </summary>
        System.Data.OleDb.OleDbCommand cmd;
        /// <summary>
        /// Replaced by every DisplayDataUser call with an adapter over the grid query.
        /// </summary>
        System.Data.OleDb.OleDbDataAdapter adapt;

        public frmEnroll()
        {
            InitializeComponent();
        }

        private void frmEnroll_Load(object sender, EventArgs e)
        {
            // The enrollData field is created before ResetEnrollUsers so the selected user never
            // holds a null record.
            selectedEnrollUser.enrollData = new EnrollData();
            // ResetEnrollUsers also empties both fingerprint list boxes, which are still empty
            // when the form loads.
            ResetEnrollUsers(ref selectedEnrollUser);
        }

        /// <summary>
        /// Application.OpenForms returns null for a name that has no open form, so closing this
        /// form needs the main form to still be open under the name frmMain.
        /// </summary>
        private void frmEnroll_FormClosing(object sender, FormClosingEventArgs e)
        {
            // first form to get back when this form is closed
            Application.OpenForms["frmMain"].Show();
        }

        private void btnExit_Click(object sender, EventArgs e)
        {
            // Close raises FormClosing, so the Exit button also brings the main form back.
            this.Close();
        }

        /// <summary>
        /// True when no temp ID, card or fingerprint flag is set. The manager flag is not counted,
        /// so a manager-only record still counts as empty.
        /// </summary>
        private bool EnrollDataIsEmpty()
        {
            // if no checkbox is checked return true
            if (enrollData.dwValidTempId == 0 && enrollData.dwValidCard == 0 && enrollData.dwValidFp1 == 0 && enrollData.dwValidFp2 == 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// A temp ID must stand alone. If the temp ID flag is set together with the manager, card
        /// or either fingerprint flag, the record is rejected.
        /// </summary>
        private bool EnrollDataIsValid()
        {
            // TempId is not compatible with the other items
            if (enrollData.dwValidTempId == 1 &&
                (enrollData.dwManager == 1 || enrollData.dwValidCard == 1 || enrollData.dwValidFp1 == 1 || enrollData.dwValidFp2 == 1))
                return false;
            else
                return true;
        }

        /// <summary>
        /// Reads one user from the terminal, mirrors the raw bytes into the database and fills the
        /// controls. Convert.ToInt32 throws on a non-numeric enroll number, before the terminal is held.
        /// </summary>
        private void btnGetEnrollData_Click(object sender, EventArgs e)
        {
            int nEnrollNumber = Convert.ToInt32(txtEnrollNum.Text);
            // If the hold fails the handler only shows the error, and the buffer and pin below are
            // never created.
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                bool bResult;
                // Sized to Constants.ENROLL_DATA_SIZE, the length that every enrolment buffer in
                // this form uses and that GetFromBinary is given.
                byte[] btmpEnrollData = new byte[Constants.ENROLL_DATA_SIZE];
                // The buffer is pinned so the native call can write through the raw pointer
                // without the garbage collector moving the array. It must stay pinned until the
                // call returns and is freed at the end.
                GCHandle gchandle = GCHandle.Alloc(btmpEnrollData, GCHandleType.Pinned);
                // The pointer is valid only while the handle is allocated, which is until the Free
                // at the end of this branch.
                IntPtr pEnrollData = gchandle.AddrOfPinnedObject();

                // The SDK fills the pinned array for the requested number, and the bool result
                // decides whether the record is decoded, saved and shown.
                bResult = Program.GetSFC3KPC_DLL().GetEnrollData(
                    Program.machineId,
                    nEnrollNumber,
                    pEnrollData);

                // When the read fails, the controls and enrollData keep whatever they held before,
                // and only the message changes.
                if (bResult)
                {
                    // tmpEnrollData -> EnrollData
                    enrollData = EnrollData.GetFromBinary(btmpEnrollData);
                    // The database copy is refreshed before the controls are filled. The stored
                    // row therefore matches the device even if the controls are changed
                    // afterwards.
                    SaveToDB(CommonClass.T11.AsIntegerF(txtEnrollNum.Text), btmpEnrollData);

                    // Any non-zero flag ticks its box. Appytoconrols uses the same mapping for
                    // records taken from the database.
                    chkTempId.Checked = (enrollData.dwValidTempId == 0) ? false : true;
                    txtTempId.Text = enrollData.dwTempIdNumber.ToString();
                    chkManager.Checked = (enrollData.dwManager == 0) ? false : true;
                    chkCard.Checked = (enrollData.dwValidCard == 0) ? false : true;
                    // Both card values are shown: index 0 goes to txtCard0 and index 1 goes to
                    // txtCard1.
                    txtCard0.Text = enrollData.dwCardData[0].ToString();
                    txtCard1.Text = enrollData.dwCardData[1].ToString();
                    chkFinger1.Checked = (enrollData.dwValidFp1 == 0) ? false : true;
                    lstFinger1.Items.Clear();
                    // The fingerprint list is filled only when the flag is exactly 1. Any other
                    // non-zero value ticks the box but leaves the list empty.
                    if (enrollData.dwValidFp1 == 1)
                    {
                        // Each of the FP_SIZE_COM bytes becomes one list item holding its decimal
                        // value, so a byte of 200 appears as the item "200".
                        for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                            lstFinger1.Items.Add(enrollData.byFpData1[i].ToString());
                    }
                    chkFinger2.Checked = (enrollData.dwValidFp2 == 0) ? false : true;
                    lstFinger2.Items.Clear();
                    if (enrollData.dwValidFp2 == 1)
                    {
                        for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                            lstFinger2.Items.Add(enrollData.byFpData2[i].ToString());
                    }
                }
                // The SDK error text is shown first. When the read succeeded but every flag is
                // clear, it is replaced by the unused-ID notice.
                lblMessage.Text = Program.GetErrorString();
                if (bResult && EnrollDataIsEmpty())
                    lblMessage.Text = "Unused User ID !";

                // The terminal is released on both the success and the failure path of the read.
                bResult = Program.EnableDevice(true);
                // Freeing the handle unpins the array. Nothing after this point uses the raw
                // pointer.
                gchandle.Free();
            }
        }

        /// <summary>
        /// Builds a record from the checkboxes and text boxes and writes it to the terminal.
        /// Fingerprint bytes are not taken from the controls; they come from whatever enrollData
        /// already holds from the last read or grid click.
        /// </summary>
        private void btnSetEnrollData_Click(object sender, EventArgs e)
        {
            bool bResult;

            // The number is parsed before any field of enrollData is changed, so a bad number
            // leaves the shared record untouched.
            int nEnrollNumber = Convert.ToInt32(txtEnrollNum.Text);

            // Every numeric field goes through Convert.ToInt32, which throws on empty or
            // non-numeric text before anything reaches the device.
            enrollData.dwValidTempId = (chkTempId.Checked) ? 1 : 0;
            enrollData.dwTempIdNumber = Convert.ToInt32(txtTempId.Text);
            enrollData.dwManager = (chkManager.Checked) ? 1 : 0;
            enrollData.dwValidCard = (chkCard.Checked) ? 1 : 0;
            enrollData.dwCardData[0] = Convert.ToInt32(txtCard0.Text);
            enrollData.dwCardData[1] = Convert.ToInt32(txtCard1.Text);
            // Only the two fingerprint flags come from the checkboxes. Ticking Finger 1 on a
            // record that has no stored print sets the flag over whatever bytes byFpData1
            // currently holds.
            enrollData.dwValidFp1 = (chkFinger1.Checked) ? 1 : 0;
            enrollData.dwValidFp2 = (chkFinger2.Checked) ? 1 : 0;

            // Validation runs after the new flags are written into enrollData, so a rejected
            // record still leaves them in the shared field. Example: Temp ID and Card both ticked
            // give dwValidTempId 1 and dwValidCard 1, EnrollDataIsValid returns false, and the
            // handler stops with "Invalid Data".
            if (!EnrollDataIsValid())
            {
                lblMessage.Text = "Invalid Data";
                return;
            }

            // Writing a record with no flags set clears that user on the device, so the user must
            // confirm first. Answering No leaves the device untouched.
            if (EnrollDataIsEmpty())
            {
                if (MessageBox.Show("Nothing is checked ! Are you sure delete ?", "Confirm", MessageBoxButtons.YesNo) == DialogResult.No)
                    return;
            }

            // The terminal is held only after both checks have passed, so a rejected or cancelled
            // Set never reaches the device.
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                // A fresh byte array is serialised, and it stays pinned only for the length of the
                // native write.
                byte[] btmpEnrollData = enrollData.Serialize();
                GCHandle gchandle = GCHandle.Alloc(btmpEnrollData, GCHandleType.Pinned);
                IntPtr pEnrollData = gchandle.AddrOfPinnedObject();
                // The device reads the record from the pinned buffer and stores it under
                // nEnrollNumber. KJ_tblEnroll is not updated by this handler.
                bResult = Program.GetSFC3KPC_DLL().SetEnrollData(
                    Program.machineId,
                    nEnrollNumber,
                    pEnrollData);
                // The array is unpinned right after the call, before the message is shown and the
                // terminal is released.
                gchandle.Free();

                lblMessage.Text = Program.GetErrorString();
                // saving data after downloading
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// Deletes one user on the terminal, using the number in the text box. The KJ_tblEnroll row
        /// and the grid are left as they are.
        /// </summary>
        private void btnDeleteEnrollData_Click(object sender, EventArgs e)
        {
            int nEnrollNumber = Convert.ToInt32(txtEnrollNum.Text);
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                bool bResult = Program.GetSFC3KPC_DLL().DeleteEnrollData(
                    Program.machineId,
                    nEnrollNumber);

                lblMessage.Text = Program.GetErrorString();
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// The label is set and DoEvents runs before the call, so "Working..." is painted before
        /// the blocking SDK call.
        /// </summary>
        private void btnGetUserName_Click(object sender, EventArgs e)
        {
            bool bResult;
            // Starts empty and is overwritten through ref by the SDK. Its value is shown only when
            // the call succeeds.
            string name = "";

            lblMessage.Text = "Working...";
            Application.DoEvents();

            int nEnrollNumber = Convert.ToInt32(txtEnrollNum.Text);
            // Unlike the record calls, this call is made without holding the terminal through
            // EnableDevice.
            bResult = Program.GetSFC3KPC_DLL().GetUserName(
                Program.machineId,
                nEnrollNumber,
                ref name);

            if (bResult)
            {
                // Only the text box is updated. A read does not change the name stored in
                // KJ_tblEnroll.
                txtUserName.Text = name;
                lblMessage.Text = "GetUserName OK";
            }
            else
            {
                lblMessage.Text = Program.GetErrorString();
            }
        }

        /// <summary>
        /// Writes the name in the text box to the terminal for the number in txtEnrollNum, without
        /// holding the device, and mirrors the name into the local row when the write succeeds.
        /// </summary>
        private void btnSetUsername_Click(object sender, EventArgs e)
        {
            lblMessage.Text = "Working...";
            Application.DoEvents();
            bool bResult;
            string name;
            int enrollId = Convert.ToInt32(txtEnrollNum.Text);
            name = txtUserName.Text;
            // name is passed by ref, and the value it holds after the call is the one copied into
            // the database.
            bResult = Program.GetSFC3KPC_DLL().SetUserName(Program.machineId, enrollId, ref name);
            if (bResult)
            {
                lblMessage.Text = "SetUserName OK";
                // The local name is updated only after the device accepts it, so a failed write
                // leaves the database as it was.
                CommonClass.T11.Exec_S("Update [KJ_tblEnroll] Set [txtUserName]=" + CommonClass.T11.QuotedStr(name) +" where EnrollNumber= " + enrollId.ToString());
            }
            else
                lblMessage.Text = Program.GetErrorString();
        }

        // including empty users
        private void btnGetEnrollInfo_Click(object sender, EventArgs e)
        {
            // Runs the full download first, so both local tables are refreshed. The download holds
            // and releases the terminal on its own before this listing holds it again.
            btnGetAllEnrollData_Click(btnGetAllEnrollData, null);
            bool bResult;
            int nTotal;
            // Starts at 0, and GetAllUserID overwrites it with each user's number.
            int nEnrollNumber = 0;

            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                // A second ReadAllUserID is made here because the download above already ran its
                // own pass over the users that GetAllUserID returns.
                bResult = Program.GetSFC3KPC_DLL().ReadAllUserID(Program.machineId);
                lblMessage.Text = Program.GetErrorString();

                if (bResult)
                {
                    // Counts the users listed so far, and its value fills the No. column.
                    nTotal = 0;
                    lstEnrollInfo.Items.Clear();
                    // The header is written both to the list box and to the file named by
                    // enrollFileNameList. The file is appended to, so earlier runs remain in it.
                    lstEnrollInfo.Items.Add("No.         EnNo       T  CD  FP1  FP2   P");
                    File.AppendAllText(Program.gConnRec.enrollFileNameList, "No.         EnNo       T  CD  FP1  FP2   P" + Environment.NewLine);
                    // Unlike the download, this pass reuses one buffer for every user, because
                    // each record is decoded and saved before the next call overwrites the buffer.
                    byte[] btmpEnrollData = new byte[Constants.ENROLL_DATA_SIZE];
                    GCHandle gchandle = GCHandle.Alloc(btmpEnrollData, GCHandleType.Pinned);
                    IntPtr pEnrollData = gchandle.AddrOfPinnedObject();

                    // GetAllUserID returns the next user after each ReadAllUserID and returns
                    // false when there are no more. nEnrollNumber is updated by ref on each pass.
                    while (true)
                    {
                        bResult = Program.GetSFC3KPC_DLL().GetAllUserID(Program.machineId, ref nEnrollNumber, pEnrollData);

                        if (!bResult)
                            break;

                        nTotal++;
                        // Overwrites the shared enrollData on each pass. After the loop it holds
                        // the last listed user, which is the record a later Set would send.
                        enrollData = EnrollData.GetFromBinary(btmpEnrollData);
                        // Each listed user is saved a second time, on top of the save the download
                        // has just made.
                        SaveToDB(nEnrollNumber, btmpEnrollData);

                            // Row layout example: the 7th user with number 123 prints as "0007
                            // 00000123     " followed by the T, CD, FP1, FP2 and P flags.
                            string ss = string.Format("{0:D4}    ", nTotal) + string.Format("{0:D8}     ", nEnrollNumber) + enrollData.dwValidTempId + "     " + enrollData.dwValidCard + "     " + enrollData.dwValidFp1 + "     " + enrollData.dwValidFp2 + "     " + enrollData.dwManager;
                            // Writes the same text as ss plus a newline. The file and the list box
                            // only stay alike if both expressions are changed together.
                            File.AppendAllText(Program.gConnRec.enrollFileNameList, string.Format("{0:D4}    ", nTotal) + string.Format("{0:D8}     ", nEnrollNumber) + enrollData.dwValidTempId + "     " + enrollData.dwValidCard + "     " + enrollData.dwValidFp1 + "     " + enrollData.dwValidFp2 + "     " + enrollData.dwManager + Environment.NewLine);
                            lstEnrollInfo.Items.Add(ss);
                    }
                    // The array is pinned and freed only when ReadAllUserID succeeded. A failed
                    // enumeration skips both.
                    gchandle.Free();
                }
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// Sends the Manager checkbox to the terminal as 1 or 0 for the number in the text box.
        /// </summary>
        private void btnModifyPrifilege_Click(object sender, EventArgs e)
        {
            int nEnrollNumber = Convert.ToInt32(txtEnrollNum.Text);
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                bool bResult = Program.GetSFC3KPC_DLL().ModifyPrivilege(
                    Program.machineId,
                    nEnrollNumber,
                    (chkManager.Checked) ? 1 : 0);
                lblMessage.Text = Program.GetErrorString();
                // The local manager flag follows the checkbox whatever the device call returned.
                CommonClass.T11.Exec_S("Update [KJ_tblEnroll] Set [chkManager]=" + CommonClass.booleanTOSQLstring(chkManager.Checked) + " where EnrollNumber= " + nEnrollNumber.ToString());
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// The confirmation dialog comes first. Answering no skips the hold, and the device is not
        /// touched.
        /// </summary>
        private void btnEmptyEnroll_Click(object sender, EventArgs e)
        {
            // Wipes every enrolment on the terminal after confirmation. The local table is not
            // touched.
            if (CommonClass.SureDialog("Are you Sure Empty All Enroll Data", "Are you Sure Empty All Enroll Data"))
            {
                if (!Program.EnableDevice(false))
                {
                    lblMessage.Text = Program.GetErrorString();
                }
                else
                {
                    bool bResult = Program.GetSFC3KPC_DLL().EmptyEnrollData(Program.machineId);
                    lblMessage.Text = Program.GetErrorString();
                    bResult = Program.EnableDevice(true);
                }
            }

        }

        /// <summary>
        /// Calls EmptyAllData on the terminal after confirmation. KJ_tblEnroll, tblEnroll and the
        /// grid are left as they were.
        /// </summary>
        private void btnClearAllData_Click(object sender, EventArgs e)
        {
            if (CommonClass.SureDialog("Are you Sure Empty All Log Data", "Are you Sure Empty All Log Data"))
            {
                if (!Program.EnableDevice(false))
                {
                    lblMessage.Text = Program.GetErrorString();
                }
                else
                {
                    bool bResult = Program.GetSFC3KPC_DLL().EmptyAllData(Program.machineId);
                    lblMessage.Text = Program.GetErrorString();
                    bResult = Program.EnableDevice(true);
                }
            }
        }

        /// <summary>
        /// Downloads every user from the terminal into the typed tblEnroll table and into
        /// KJ_tblEnroll. The typed table is filled first so existing rows are found by primary key.
        /// </summary>
        private void btnGetAllEnrollData_Click(object sender, EventArgs e)
        {
            // The typed adapter works on tblEnroll, a separate table from KJ_tblEnroll. It is
            // loaded before the terminal is held, so a Fill error throws before any device call.
            datEnrollDataSetTableAdapters.tblEnrollTableAdapter ta = new datEnrollDataSetTableAdapters.tblEnrollTableAdapter();
            datEnrollDataSet ds = new datEnrollDataSet();
            ta.Fill(ds.tblEnroll);

            bool bResult;
            // Passed by ref so that GetAllUserID can return each user's number in turn.
            int nEnrollNumber = 0;

            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else {
                bResult = Program.GetSFC3KPC_DLL().ReadAllUserID(Program.machineId);
                // When ReadAllUserID fails, the wait cursor is never set and the loop is skipped,
                // but the terminal is still released at the end.
                if (!bResult)
                {
                    lblMessage.Text = Program.GetErrorString();
                }
                else
                {
                    // The cursor is restored after the loop, whether the download finished or was
                    // aborted.
                    Cursor = Cursors.WaitCursor;
                    // Set only by Abort in the retry dialog. It stops the outer loop and skips the
                    // write-back of tblEnroll.
                    bool aborted = false;

                    while (true)
                    {
                        // A new array is made on each pass because the DataRow keeps a reference
                        // to it. Reusing one buffer would make every row hold the last user's
                        // bytes.
                        byte[] btmpEnrollData = new byte[Constants.ENROLL_DATA_SIZE];
                        GCHandle gchandle = GCHandle.Alloc(btmpEnrollData, GCHandleType.Pinned);
                        IntPtr pEnrollData = gchandle.AddrOfPinnedObject();
                        // GetAllUserID fills the buffer too, but the inner loop then reads the
                        // full record again into the same pointer with GetEnrollData.
                        bResult = Program.GetSFC3KPC_DLL().GetAllUserID(
                            Program.machineId, ref nEnrollNumber, pEnrollData);

                        if (!bResult)
                        {
                            // The handle is freed here because this break skips the Free at the
                            // end of the pass.
                            gchandle.Free();
                            break;
                        }

                        DataRow r;
                        // Retry loop for one user. Retry calls GetEnrollData again, Abort stops
                        // the whole download, and Ignore leaves r null so the row is added below
                        // with the bytes already in the buffer.
                        while (true)
                        {
                            //get enroll data of given user
                            bResult = Program.GetSFC3KPC_DLL().GetEnrollData(Program.machineId, nEnrollNumber, pEnrollData);

                            // Reset on every attempt, so a Retry starts from null, and so does an
                            // Ignore.
                            r = null;
                            if (!bResult)
                            {
                                DialogResult mr = MessageBox.Show(Program.GetErrorString() + " : Retry ?", "Confirm", MessageBoxButtons.AbortRetryIgnore);

                                if (mr == DialogResult.Retry)
                                    continue;
                                else if (mr == DialogResult.Abort)
                                {
                                    aborted = true;
                                    break;
                                }
                            }
                            else
                            {
                                // Find works only because EnrollNumber is the table's primary key.
                                // It returns null for users not yet stored, and those are added
                                // below.
                                r = ds.tblEnroll.Rows.Find(nEnrollNumber);
                                // For a row already stored, the new bytes replace the blob in
                                // memory, and KJ_tblEnroll is rewritten straight away through
                                // SaveToDB.
                                if (r != null)
                                {
                                    r["EnrollData"] = btmpEnrollData;
                                    SaveToDB(nEnrollNumber, btmpEnrollData);
                                }
                            }
                            break;
                        }
                        gchandle.Free();

                        // After an abort the loop ends at once. The typed table is then not
                        // written back, but rows already passed to SaveToDB stay in KJ_tblEnroll.
                        if (aborted)
                            break;

                        // Reached for users not yet in tblEnroll and after an Ignore.
                        // AddtblEnrollRow creates the row in memory, and ta.Update inserts it
                        // later.
                        if (r == null)
                        {
                            SaveToDB(nEnrollNumber, btmpEnrollData);
                            r = ds.tblEnroll.AddtblEnrollRow(nEnrollNumber, btmpEnrollData);
                        }

                        // The current number is shown in both the label and the title bar.
                        // DoEvents lets them repaint during the long loop.
                        lblMessage.Text = string.Format("{0:D8}", nEnrollNumber); this.Text = string.Format("{0:D8}", nEnrollNumber);
                        Application.DoEvents();
                    }
                    if (!aborted)
                    {
                        // Sends all changed and added tblEnroll rows to the database in one call
                        // after the last user.
                        ta.Update(ds.tblEnroll);
                        lblMessage.Text = "GetAllUserData OK";
                    }
                    Cursor = Cursors.Default;
                }
                // The terminal is released on every path that held it, including an abort and a
                // failed ReadAllUserID.
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// Uploads every row of KJ_tblEnroll to the terminal, with Retry, Abort and Ignore handling
        /// for each user.
        /// </summary>
        private void btnSetAllEnrollData_Click(object sender, EventArgs e)
        {
            bool bResult;
            // One array serves the whole upload and is allocated before the terminal is held.
            byte[] btmpEnrollData = new byte[Constants.ENROLL_DATA_SIZE];
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                // One pinned buffer serves the whole upload. Rows are copied into it with
                // Array.Copy, so the pointer stays valid for every call.
                GCHandle gchandle = GCHandle.Alloc(btmpEnrollData, GCHandleType.Pinned);
                IntPtr pEnrollData = gchandle.AddrOfPinnedObject();

                Cursor = Cursors.WaitCursor;

                // Rows are read from KJ_tblEnroll, which SaveToDB keeps filled during downloads
                // and reads.
                DataTable t = CommonClass.T11.OpenRecordSet("Select * From KJ_tblEnroll ");
                bool aborted = false;
                // A null table or an empty table skips straight to the unpin and the release, and
                // the OK message is still shown.
                if (t != null && t.Rows.Count > 0)
                {
                    foreach (DataRow r in t.Rows)
                    {
                        // The unboxing cast needs the column to come back as an int, and any other
                        // numeric type throws InvalidCastException.
                        int nEnrollNumber = (int)r["EnrollNumber"];
                        // Exactly ENROLL_DATA_SIZE bytes are copied, so a stored blob shorter than
                        // that makes Array.Copy throw.
                        Array.Copy((byte[])r["EnrollData"], btmpEnrollData, Constants.ENROLL_DATA_SIZE);
                        while (true)
                        {
                            // Retry repeats this write for the same user. Ignore moves on to the
                            // next row and leaves this user unwritten.
                            bResult = Program.GetSFC3KPC_DLL().SetEnrollData(
                                Program.machineId,
                                nEnrollNumber,
                                pEnrollData);
                            if (!bResult)
                            {
                                DialogResult mr = MessageBox.Show(Program.GetErrorString() + " : Retry ?", "Confirm", MessageBoxButtons.AbortRetryIgnore);

                                if (mr == DialogResult.Retry)
                                    continue;
                                else if (mr == DialogResult.Abort)
                                {
                                    aborted = true;
                                    break;
                                }
                            }
                            break;
                        }

                        // After an abort, the rows before this one have already been written to
                        // the terminal.
                        if (aborted)
                            break;

                        lblMessage.Text = string.Format("{0:D8}", nEnrollNumber); this.Text = string.Format("{0:D8}", nEnrollNumber);
                        Application.DoEvents();
                    }
                }
                // The array is unpinned after the loop, however the loop ended.
                gchandle.Free();

                Cursor = Cursors.Default;
                if (!aborted)
                {
                    lblMessage.Text = "Waiting for saving enroll data...";
                    lblMessage.Text = "SetAllUserData OK";
                }
                bResult = Program.EnableDevice(true);
            }
        }

        /// <summary>
        /// Removes every tblEnroll row one key at a time through the table adapter. The terminal is
        /// not touched.
        /// </summary>
        private void btnDeleteDB_Click(object sender, EventArgs e)
        {
            datEnrollDataSetTableAdapters.tblEnrollTableAdapter ta = new datEnrollDataSetTableAdapters.tblEnrollTableAdapter();
            datEnrollDataSet ds = new datEnrollDataSet();
            ta.Fill(ds.tblEnroll);

            foreach (DataRow r in ds.tblEnroll.Rows)
            {
                // Delete takes only the key and runs its own database command. The rows in memory
                // are only read, so the foreach does not modify the collection it walks.
                ta.Delete((int)r["EnrollNumber"]);
            }
        }

        private void DisplayDataUser2()
        {
        }

        /// <summary>
        /// Reloads the grid from KJ_tblEnroll. EnrollNumber must stay the first selected column,
        /// because the grid click reads Cells[0] as the key.
        /// </summary>
        private void DisplayDataUser()
        {
            // The connection is created once and reused. Open here and Close below must pair,
            // because calling Open on a connection that is already open throws.
            if (con == null) con = new System.Data.OleDb.OleDbConnection(CommonClass.T11.GetConnectionString());
            con.Open();
            DataTable dt = new DataTable();
            // Only the decoded columns are selected, not EnrollData, so the grid does not hold the
            // raw blob.
            adapt = new System.Data.OleDb.OleDbDataAdapter("select EnrollNumber, EnrollNum , chkTempId , txtTempId , chkManager , chkCard , txtCard0,txtCard1 , txtUserName , chkFinger1, lstFinger1, chkFinger2 , lstFinger2  from KJ_tblEnroll", con);
            adapt.Fill(dt);
            // Binding a new table replaces the grid's rows. The form does not call this on load,
            // so the grid stays empty until Refresh, a delete or a renumber.
            dgvEnrollUsers.DataSource = dt;
            con.Close();
        }

        private void btnRefresh_Click(object sender, EventArgs e)
        {
            DisplayDataUser();
        }
        /// <summary>
        /// Each matching row resets enUser and pushes its decoded record into the controls, so with
        /// several matches the last row is the one left showing.
        /// </summary>
        private void GetUserListFromDB(string cri, ref EnrollUsers enUser)
        {
            // cri is appended as raw SQL after the table name, so it must be empty or begin with a
            // WHERE clause.
            DataTable dt = CommonClass.T11.OpenRecordSet("Select * From KJ_tblEnroll " + cri);
            if (dt != null) if (dt.Rows.Count > 0)
                {
                    foreach (System.Data.DataRow r in dt.Rows)
                    {
                        ResetEnrollUsers(ref enUser);
                        enUser.EnrollNumber = CommonClass.T11.AsIntegerF(r["EnrollNumber"]);

                        // The cast needs a stored blob, and a DBNull value in EnrollData throws
                        // InvalidCastException.
                        enUser.enrollDataBinary = (byte[])r["EnrollData"];
                        enUser.enrollData = EnrollData.GetFromBinary(enUser.enrollDataBinary);
                        // The controls show the stored bytes. The stored user name is not copied
                        // into txtUserName.
                        Appytoconrols(enUser.enrollData);
                    }
                }
        }
        /// <summary>
        /// Loads one user by number. When no row matches, enUser and the controls stay as the
        /// caller left them.
        /// </summary>
        private void FillUserEnrollRecord(int EnrollNumber1, ref EnrollUsers enUser)
        {
            GetUserListFromDB("where EnrollNumber=" + EnrollNumber1.ToString(), ref enUser);
        }
        private void dgvEnrollUsers_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A RowIndex of -1 is the column header. Clicking it clears the selection and the form
            // instead of loading a record.
            if (e.RowIndex > -1)
            {
                // ResetEnrollUsers does not touch EnrollNumber, so it is set from the first cell
                // of the clicked row next.
                ResetEnrollUsers(ref selectedEnrollUser);
                selectedEnrollUser.EnrollNumber = CommonClass.T11.AsIntegerF(dgvEnrollUsers.Rows[e.RowIndex].Cells[0].Value);
                FillUserEnrollRecord(selectedEnrollUser.EnrollNumber, ref selectedEnrollUser);
                // Set before SetEnrollDataFromconrols, which reads the number back from this text
                // box.
                txtEnrollNum.Text = selectedEnrollUser.EnrollNumber.ToString();
                // Builds the text fields and fingerprint strings from the controls just filled.
                // The shared enrollData then points at this user for the next Set.
                SetEnrollDataFromconrols(ref selectedEnrollUser);
                enrollData = selectedEnrollUser.enrollData;
            }
            else
            {
                ResetEnrollUsers(ref selectedEnrollUser);
                // ResetEnrollUsers leaves EnrollNumber alone, so it is zeroed here.
                // btnDeleteRecord treats 0 as meaning no selection.
                selectedEnrollUser.EnrollNumber = 0;

                txtEnrollNum.Text = "0";
                chkTempId.Checked = false;
                txtTempId.Text = "";
                chkManager.Checked = false;
                chkCard.Checked = false;
                txtCard0.Text = "";
                txtCard1.Text = "";
                txtUserName.Text = "";
                chkFinger1.Checked = false;
                lstFinger1.Text = "";
                chkFinger2.Checked = false;
                lstFinger2.Text = "";
                // Setting Text on a ListBox only changes which item is selected. These Clear calls
                // are what empty the lists.
                lstFinger1.Items.Clear();
                lstFinger2.Items.Clear();
            }
        }

        /// <summary>
        /// OleDb binds parameters by position, not by name. The AddWithValue calls must follow the
        /// column order of the INSERT list.
        /// </summary>
        private void InserttblEnrollRow(EnrollUsers enUser)
        {
            if (con == null) con = new System.Data.OleDb.OleDbConnection(CommonClass.T11.GetConnectionString());
            cmd = new System.Data.OleDb.OleDbCommand("Insert Into [KJ_tblEnroll]([EnrollNumber] , [EnrollNum] ,[chkTempId] , [txtTempId] , [txtUserName] , [chkFinger1] , [lstFinger1] , [chkFinger2] , [lstFinger2] , [chkManager] , [chkCard] , [txtCard0] , [txtCard1],EnrollData ) " +
                " Values (@EnrollNumber , @EnrollNum , @chkTempId , @txtTempId , @txtUserName , @chkFinger1 , @lstFinger1 ,@chkFinger2 , @lstFinger2 , @chkManager , @chkCard ,@txtCard0 , @txtCard1,@EnrollData )", con);
            con.Open();
            // EnrollNumber is bound as the integer key, while EnrollNum holds the text box text as
            // a string.
            cmd.Parameters.AddWithValue("@EnrollNumber", enUser.EnrollNumber);
            cmd.Parameters.AddWithValue("@EnrollNum", CommonClass.T11.AsstringF(enUser.EnrollNum));
            // Flags pass through booleanTOSQLstring, the same conversion that the manager UPDATE
            // in btnModifyPrifilege builds into its SQL text.
            cmd.Parameters.AddWithValue("@chkTempId", CommonClass.booleanTOSQLstring(enUser.chkTempId));
            cmd.Parameters.AddWithValue("@txtTempId", CommonClass.T11.AsstringF(enUser.txtTempId));
            cmd.Parameters.AddWithValue("@txtUserName", CommonClass.T11.AsstringF(enUser.txtUserName));
            cmd.Parameters.AddWithValue("@chkFinger1", CommonClass.booleanTOSQLstring(enUser.chkFinger1));
            cmd.Parameters.AddWithValue("@lstFinger1", CommonClass.T11.AsstringF(enUser.lstFinger1));
            cmd.Parameters.AddWithValue("@chkFinger2", CommonClass.booleanTOSQLstring(enUser.chkFinger2));
            cmd.Parameters.AddWithValue("@lstFinger2", CommonClass.T11.AsstringF(enUser.lstFinger2));

            cmd.Parameters.AddWithValue("@chkManager", CommonClass.booleanTOSQLstring(enUser.chkManager));
            cmd.Parameters.AddWithValue("@chkCard", CommonClass.booleanTOSQLstring(enUser.chkCard));
            cmd.Parameters.AddWithValue("@txtCard0", CommonClass.T11.AsstringF(enUser.txtCard0));
            cmd.Parameters.AddWithValue("@txtCard1", CommonClass.T11.AsstringF(enUser.txtCard1));

            // The bytes are bound as given. When called from SaveToDB they are the same array the
            // SDK filled.
            cmd.Parameters.AddWithValue("@EnrollData", enUser.enrollDataBinary);
            cmd.ExecuteNonQuery();
            con.Close();
        }

        /// <summary>
        /// Rewrites every column of the row whose key equals enUser.EnrollNumber. The key is set to
        /// the value it already has, so this method cannot renumber a row.
        /// </summary>
        private void UpdatetblEnrollRow(EnrollUsers enUser)
        {
            if (con == null) con = new System.Data.OleDb.OleDbConnection(CommonClass.T11.GetConnectionString());
            cmd = new System.Data.OleDb.OleDbCommand("Update [KJ_tblEnroll] Set [EnrollNumber]=@EnrollNumber  , [EnrollNum]= @EnrollNum ,[chkTempId]= @chkTempId , [txtTempId]=@txtTempId  , " +
                "[txtUserName]= @txtUserName , [chkFinger1]=@chkFinger1  , [lstFinger1]= @lstFinger1 ,[chkFinger2]=@chkFinger2  ,[lstFinger2]=@lstFinger2  , " +
                "[chkManager]=@chkManager  ,[chkCard]=  @chkCard, [txtCard0]=  @txtCard0,[txtCard1]= @txtCard1 , [EnrollData]= @EnrollData  where EnrollNumber=@id ", con);
            con.Open();
            cmd.Parameters.AddWithValue("@EnrollNumber", enUser.EnrollNumber);
            cmd.Parameters.AddWithValue("@EnrollNum", CommonClass.T11.AsstringF(enUser.EnrollNum));
            cmd.Parameters.AddWithValue("@chkTempId", CommonClass.booleanTOSQLstring(enUser.chkTempId));
            cmd.Parameters.AddWithValue("@txtTempId", CommonClass.T11.AsstringF(enUser.txtTempId));
            cmd.Parameters.AddWithValue("@txtUserName", CommonClass.T11.AsstringF(enUser.txtUserName));
            cmd.Parameters.AddWithValue("@chkFinger1", CommonClass.booleanTOSQLstring(enUser.chkFinger1));
            cmd.Parameters.AddWithValue("@lstFinger1", CommonClass.T11.AsstringF(enUser.lstFinger1));
            cmd.Parameters.AddWithValue("@chkFinger2", CommonClass.booleanTOSQLstring(enUser.chkFinger2));
            cmd.Parameters.AddWithValue("@lstFinger2", CommonClass.T11.AsstringF(enUser.lstFinger2));

            cmd.Parameters.AddWithValue("@chkManager", CommonClass.booleanTOSQLstring(enUser.chkManager));
            cmd.Parameters.AddWithValue("@chkCard", CommonClass.booleanTOSQLstring(enUser.chkCard));
            cmd.Parameters.AddWithValue("@txtCard0", CommonClass.T11.AsstringF(enUser.txtCard0));
            cmd.Parameters.AddWithValue("@txtCard1", CommonClass.T11.AsstringF(enUser.txtCard1));

            cmd.Parameters.AddWithValue("@EnrollData", enUser.enrollDataBinary);
            // @id is bound last because its placeholder comes last, in the WHERE clause, and it
            // repeats EnrollNumber.
            cmd.Parameters.AddWithValue("@id", enUser.EnrollNumber);
            cmd.ExecuteNonQuery();
            con.Close();
        }

        /// <summary>
        /// Joins values with a newline. Null or empty starts a new string, so no leading newline
        /// appears. Example: "", "12", "34" gives "12\r\n34".
        /// </summary>
        private void AddTostr(ref string Source, string str)
        {
            if ((Source == "")) Source = str;
            else if ((Source == null)) Source = str;
            else Source = Source + Environment.NewLine + str;
        }

        /// <summary>
        /// The fingerprint strings come from enUser.enrollData, not from the list boxes. The
        /// enrollData must therefore be set before this call.
        /// </summary>
        private void SetEnrollDataFromconrols(ref EnrollUsers enUser)
        {
            enUser.EnrollNumber = CommonClass.T11.AsIntegerF(txtEnrollNum.Text);
            // EnrollNum keeps the text exactly as typed, next to the parsed EnrollNumber.
            enUser.EnrollNum = txtEnrollNum.Text;
            enUser.chkTempId = chkTempId.Checked;
            enUser.txtTempId = txtTempId.Text;
            enUser.chkManager = chkManager.Checked;
            enUser.chkCard = chkCard.Checked;
            enUser.txtCard0 = txtCard0.Text;
            enUser.txtCard1 = txtCard1.Text;
            enUser.chkFinger1 = chkFinger1.Checked;
            // txtUserName is not set here, so the record keeps whatever name enUser already held.
            enUser.chkFinger2 = chkFinger2.Checked;
            // The string is emptied before appending because AddTostr starts a new string only
            // when Source is empty or null.
            enUser.lstFinger1 = "";
            if (enUser.enrollData.dwValidFp1 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    AddTostr(ref enUser.lstFinger1, enUser.enrollData.byFpData1[i].ToString());
            }
            enUser.lstFinger2 = "";
            if (enUser.enrollData.dwValidFp2 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    AddTostr(ref enUser.lstFinger2, enUser.enrollData.byFpData2[i].ToString());
            }
        }

        /// <summary>
        /// Clears every field of enUser and also empties both fingerprint list boxes on the form.
        /// Calling it for a background save still clears what is shown.
        /// </summary>
        private void ResetEnrollUsers(ref EnrollUsers enUser)
        {
            // Each call makes a new zeroed buffer, so a reset value shares no bytes with an
            // earlier record.
            enUser.enrollDataBinary = new byte[Constants.ENROLL_DATA_SIZE];
            enUser.enrollData = new EnrollData();
            // EnrollNumber, EnrollNum and txtUserName are not cleared, so callers set or keep
            // them.
            enUser.chkTempId =false;
            enUser.txtTempId="";
            enUser.chkManager=false; 
            enUser.chkCard =false;
            enUser.txtCard0="";
            enUser.txtCard1="";
            enUser.chkFinger1=false;
            enUser.chkFinger2=false;
            enUser.lstFinger1="";
            enUser.lstFinger2="";
            lstFinger1.Items.Clear() ;
            lstFinger2.Items.Clear() ;
        }

        /// <summary>
        /// Copies every row of tblEnroll1 into KJ_tblEnroll. It passes each record through the
        /// controls, then updates when the number exists and inserts otherwise.
        /// </summary>
        private void MoveFinguresDataFromEnrollDB(string cri, ref EnrollUsers enUser)
        {
            // Reads from tblEnroll1. cri follows the table name as raw SQL and is empty when every
            // row is wanted.
            DataTable dt = CommonClass.T11.OpenRecordSet("Select * From tblEnroll1 " + cri);
            if (dt != null) if (dt.Rows.Count > 0)
                {
                    foreach (System.Data.DataRow r in dt.Rows)
                    {
                        ResetEnrollUsers(ref enUser);
                        enUser.EnrollNumber = CommonClass.T11.AsIntegerF(r["EnrollNumber"]);
                        enUser.enrollDataBinary = (byte[])r["EnrollData"];
                        enUser.enrollData = EnrollData.GetFromBinary(enUser.enrollDataBinary);
                        // The record passes through the controls because SetEnrollDataFromconrols
                        // builds the flat fields from them. The form is left showing the last
                        // copied row.
                        Appytoconrols(enUser.enrollData);
                        // Must be set before SetEnrollDataFromconrols, which parses the number
                        // from this text box.
                        txtEnrollNum.Text = enUser.EnrollNumber.ToString();
                        SetEnrollDataFromconrols(ref enUser);
                        // Unlike SaveToDB, an existing row is updated in place. The name written
                        // is whatever enUser.txtUserName holds, because nothing here reads the
                        // stored name.
                        if ((CommonClass.T11.DCount("KJ_tblEnroll", "EnrollNumber=" + enUser.EnrollNumber.ToString()) > 0)) UpdatetblEnrollRow(enUser);
                        else InserttblEnrollRow(enUser);
                    }
                }
        }

        /// <summary>
        /// Pushes one decoded record into the flag checkboxes, the temp ID and card text boxes and
        /// the fingerprint lists. txtEnrollNum and txtUserName are left alone.
        /// </summary>
        private void Appytoconrols(EnrollData enData)
        {
            chkTempId.Checked = (enData.dwValidTempId == 0) ? false : true;
            txtTempId.Text = enData.dwTempIdNumber.ToString();
            chkManager.Checked = (enData.dwManager == 0) ? false : true;
            chkCard.Checked = (enData.dwValidCard == 0) ? false : true;
            txtCard0.Text = enData.dwCardData[0].ToString();
            txtCard1.Text = enData.dwCardData[1].ToString();
            chkFinger1.Checked = (enData.dwValidFp1 == 0) ? false : true;
            lstFinger1.Items.Clear();
            if (enData.dwValidFp1 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    lstFinger1.Items.Add(enData.byFpData1[i].ToString());
            }
            chkFinger2.Checked = (enData.dwValidFp2 == 0) ? false : true;
            lstFinger2.Items.Clear();
            if (enData.dwValidFp2 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    lstFinger2.Items.Add(enData.byFpData2[i].ToString());
            }
        }

        /// <summary>
        /// Same mapping as SetEnrollDataFromconrols, but it reads only from enUser.enrollData and
        /// leaves the form controls alone.
        /// </summary>
        private void SetEnrollDataFromenrollData(ref EnrollUsers enUser)
        {
            enUser.chkTempId = (enUser.enrollData.dwValidTempId == 0) ? false : true;
            // Numbers are stored as decimal text, so a dwTempIdNumber of 42 becomes "42".
            enUser.txtTempId = enUser.enrollData.dwTempIdNumber.ToString();
            enUser.chkManager = (enUser.enrollData.dwManager == 0) ? false : true;
            enUser.chkCard = (enUser.enrollData.dwValidCard == 0) ? false : true;
            enUser.txtCard0 = enUser.enrollData.dwCardData[0].ToString();
            enUser.txtCard1 = enUser.enrollData.dwCardData[1].ToString();
            enUser.chkFinger1 = (enUser.enrollData.dwValidFp1 == 0) ? false : true;
            enUser.lstFinger1 = "";
            if (enUser.enrollData.dwValidFp1 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    AddTostr(ref enUser.lstFinger1, enUser.enrollData.byFpData1[i].ToString());
            }
            enUser.chkFinger2 = (enUser.enrollData.dwValidFp2 == 0) ? false : true;
            enUser.lstFinger2 = "";
            if (enUser.enrollData.dwValidFp2 == 1)
            {
                for (int i = 0; i < Constants.FP_SIZE_COM; i++)
                    AddTostr(ref enUser.lstFinger2, enUser.enrollData.byFpData2[i].ToString());
            }
        }

        /// <summary>
        /// Replaces the local row for this number by deleting and inserting, so repeated downloads
        /// never leave two rows for one user; the stored user name is kept. Every save is also logged
        /// through AddEnrollLog.
        /// </summary>
        private void SaveToDB(int EnrollNumber, byte[] enrollDataBinary)
        {
            // A new EnrollUsers is made for each call, so nothing from selectedEnrollUser carries
            // into the save.
            EnrollUsers enUser = new EnrollUsers();
            // Reset also empties the form's fingerprint lists. In btnGetEnrollData_Click this
            // happens before the lists are refilled, so the refill still shows.
            ResetEnrollUsers(ref enUser);
            enUser.EnrollNumber = EnrollNumber;
            enUser.enrollDataBinary = enrollDataBinary;
            enUser.enrollData = EnrollData.GetFromBinary(enUser.enrollDataBinary);
            SetEnrollDataFromenrollData(ref enUser);
            // AddEnrollLog is called before the row is replaced, so it runs even if the insert
            // later throws.
            CommonClass.AddEnrollLog(EnrollNumber, enUser.enrollData);
            if ((CommonClass.T11.DCount("KJ_tblEnroll", "EnrollNumber=" + enUser.EnrollNumber.ToString()) > 0))
            {
                // The name is read before the delete because the new row is built from enrollData,
                // which carries no name.
                enUser.txtUserName = CommonClass.T11.AsstringF(CommonClass.T11.DLookup("KJ_tblEnroll", "txtUserName", "EnrollNumber=" + enUser.EnrollNumber.ToString()));
                CommonClass.T11.Exec_S("delete from KJ_tblEnroll where EnrollNumber=" + enUser.EnrollNumber.ToString());
                InserttblEnrollRow(enUser);
            }
            else InserttblEnrollRow(enUser);
        }

        /// <summary>
        /// Copies every tblEnroll1 row into KJ_tblEnroll. The success message is shown whether or
        /// not any rows were found.
        /// </summary>
        private void btnMoveToMyDB_Click(object sender, EventArgs e)
        {
            EnrollUsers enUser = new EnrollUsers();
            MoveFinguresDataFromEnrollDB("", ref enUser);
            MessageBox.Show("Record Updated Successfully");
        }

        /// <summary>
        /// Removes only the local row of the selected user. The terminal keeps the user.
        /// </summary>
        private void btnDeleteRecord_Click(object sender, EventArgs e)
        {
            // A zero number means nothing is selected, because ResetEnrollUsers callers and header
            // clicks set it to 0.
            if (selectedEnrollUser.EnrollNumber != 0)
            {
                string str = "delete from KJ_tblEnroll where   EnrollNumber=" + selectedEnrollUser.EnrollNumber.ToString();
                // The message appears only when Exec_S returns true, and the grid reloads either
                // way.
                if ((CommonClass.T11.Exec_S(str))) MessageBox.Show("Record Deleted Successfully!");
                DisplayDataUser();
            }
            else
            {
                MessageBox.Show("Please Select Record to Delete");
            }
        }

        /// <summary>
        /// Clears the controls only. enrollData and selectedEnrollUser keep the last record, so a
        /// later Set still sends its fingerprint bytes.
        /// </summary>
        private void btnClearText_Click(object sender, EventArgs e)
        {
            // Set to 0 rather than left empty, so the Convert.ToInt32 calls in the device handlers
            // can parse it, and btnChangeUserNo reads it as no user.
            txtEnrollNum.Text = "0";
            chkTempId.Checked = false;
            txtTempId.Text = "";
            chkManager.Checked = false;
            chkCard.Checked = false;
            txtCard0.Text = "";
            txtCard1.Text = "";
            txtUserName.Text = "";
            chkFinger1.Checked = false;
            lstFinger1.Text = "";
            chkFinger2.Checked = false;
            lstFinger2.Text = "";
            lstFinger1.Items.Clear();
            lstFinger2.Items.Clear();
        }

        /// <summary>
        /// Renumbers a user. The old number is deleted on the terminal, the local row is renamed,
        /// and the current record is written back under the new number.
        /// </summary>
        private void btnChangeUserNo_Click(object sender, EventArgs e)
        {
            int Oldid = CommonClass.T11.AsIntegerF(txtEnrollNum.Text);
            // A zero number ends the handler before the confirmation and the prompt.
            if (Oldid == 0) return;
            if (MessageBox.Show("Change User ID ! Are you sure change ?", "Confirm", MessageBoxButtons.YesNo) == DialogResult.No)
                return;

            // The entered text is kept in str and later copied into txtEnrollNum as it stands,
            // while newid holds its parsed value.
            string str = Prompt.ShowDialog("Enter New User ID","New User Id ");
            int newid = CommonClass.T11.AsIntegerF(str);
            // Zero means the input was empty or not a number. Zero and the unchanged number both
            // end the operation without touching anything.
            if (newid == 0 || newid == Oldid) return;
            // The duplicate check runs against the local table only, not against the terminal.
            if ((CommonClass.T11.DCount("KJ_tblEnroll", " [EnrollNumber]=" + newid.ToString()) > 0))
            {
                lblMessage.Text = "new user id already exist Duplicate No"; return;
            }
            if (!Program.EnableDevice(false))
            {
                lblMessage.Text = Program.GetErrorString();
            }
            else
            {
                // The old number is removed from the device before the new one is written.
                // Example: old 5 and new 12 delete user 5 here, move row 5 to 12 below, then write
                // the record under 12.
                bool bResult = Program.GetSFC3KPC_DLL().DeleteEnrollData(
                    Program.machineId,
                    Convert.ToInt32(txtEnrollNum.Text));
                lblMessage.Text = Program.GetErrorString();
                bResult = Program.EnableDevice(true);
                // Continues only when the SDK reported "No Error". Any other text leaves the old
                // number deleted on the device and the local row unchanged.
                if (lblMessage.Text != "No Error") return;
                // btnSetEnrollData_Click reads the number from this text box, so it must hold the
                // new ID before the call below.
                txtEnrollNum.Text = str;
              
                // The local row is renumbered rather than rebuilt, so its stored name and blob
                // follow the new key.
                string ss = "Update [KJ_tblEnroll] Set [EnrollNumber]=  " + newid.ToString() + " where EnrollNumber= " + Oldid.ToString();
                CommonClass.T11.Exec_S(ss);
                // The terminal was released above, so the Set handler can hold it again. Flags and
                // numbers come from the controls and fingerprint bytes from enrollData, so the
                // user should be loaded before renumbering.
                btnSetEnrollData_Click(btnSetEnrollData, null);
                DisplayDataUser();
            }
        }

        /// <summary>
        /// InitializeComponent adds nothing to this container, so it stays null and Dispose skips
        /// it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The container is disposed only when disposing is true. The base Form disposes the child
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and places the controls and wires the button clicks, the grid's CellMouseClick
        /// and the form's Load and FormClosing to the handlers above. btnDeleteDB and btnMoveToMyDB
        /// start hidden, so their handlers can run only if those buttons are made visible.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblMessage = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtEnrollNum = new System.Windows.Forms.TextBox();
            this.chkTempId = new System.Windows.Forms.CheckBox();
            this.txtTempId = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.chkManager = new System.Windows.Forms.CheckBox();
            this.chkCard = new System.Windows.Forms.CheckBox();
            this.txtCard0 = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtCard1 = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtUserName = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.chkFinger1 = new System.Windows.Forms.CheckBox();
            this.lstFinger1 = new System.Windows.Forms.ListBox();
            this.lstFinger2 = new System.Windows.Forms.ListBox();
            this.chkFinger2 = new System.Windows.Forms.CheckBox();
            this.lstEnrollInfo = new System.Windows.Forms.ListBox();
            this.label9 = new System.Windows.Forms.Label();
            this.btnGetEnrollData = new System.Windows.Forms.Button();
            this.btnSetEnrollData = new System.Windows.Forms.Button();
            this.btnDeleteEnrollData = new System.Windows.Forms.Button();
            this.btnGetUserName = new System.Windows.Forms.Button();
            this.btnSetAllEnrollData = new System.Windows.Forms.Button();
            this.btnGetAllEnrollData = new System.Windows.Forms.Button();
            this.btnSetUsername = new System.Windows.Forms.Button();
            this.btnClearAllData = new System.Windows.Forms.Button();
            this.btnEmptyEnroll = new System.Windows.Forms.Button();
            this.btnModifyPrifilege = new System.Windows.Forms.Button();
            this.btnGetEnrollInfo = new System.Windows.Forms.Button();
            this.btnExit = new System.Windows.Forms.Button();
            this.btnDeleteDB = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnMoveToMyDB = new System.Windows.Forms.Button();
            this.btnRefresh = new System.Windows.Forms.Button();
            this.btnDeleteRecord = new System.Windows.Forms.Button();
            this.dgvEnrollUsers = new System.Windows.Forms.DataGridView();
            this.btnClearText = new System.Windows.Forms.Button();
            this.btnChangeUserNo = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvEnrollUsers)).BeginInit();
            this.SuspendLayout();
            // 
            // lblMessage
            // 
            this.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblMessage.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMessage.Location = new System.Drawing.Point(394, 15);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(458, 29);
            this.lblMessage.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(397, 65);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(101, 19);
            this.label2.TabIndex = 2;
            this.label2.Text = "Enroll Number:";
            // 
            // txtEnrollNum
            // 
            this.txtEnrollNum.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtEnrollNum.Location = new System.Drawing.Point(534, 65);
            this.txtEnrollNum.Name = "txtEnrollNum";
            this.txtEnrollNum.Size = new System.Drawing.Size(106, 26);
            this.txtEnrollNum.TabIndex = 3;
            this.txtEnrollNum.Text = "1";
            // 
            // chkTempId
            // 
            this.chkTempId.AutoSize = true;
            this.chkTempId.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkTempId.Location = new System.Drawing.Point(397, 97);
            this.chkTempId.Name = "chkTempId";
            this.chkTempId.Size = new System.Drawing.Size(82, 23);
            this.chkTempId.TabIndex = 4;
            this.chkTempId.Text = "Temp ID";
            this.chkTempId.UseVisualStyleBackColor = true;
            // 
            // txtTempId
            // 
            this.txtTempId.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtTempId.Location = new System.Drawing.Point(534, 127);
            this.txtTempId.Name = "txtTempId";
            this.txtTempId.Size = new System.Drawing.Size(106, 26);
            this.txtTempId.TabIndex = 6;
            this.txtTempId.Text = "1";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(397, 130);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(113, 19);
            this.label3.TabIndex = 5;
            this.label3.Text = "TempId Number:";
            // 
            // chkManager
            // 
            this.chkManager.AutoSize = true;
            this.chkManager.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkManager.Location = new System.Drawing.Point(397, 166);
            this.chkManager.Name = "chkManager";
            this.chkManager.Size = new System.Drawing.Size(82, 23);
            this.chkManager.TabIndex = 7;
            this.chkManager.Text = "Manager";
            this.chkManager.UseVisualStyleBackColor = true;
            // 
            // chkCard
            // 
            this.chkCard.AutoSize = true;
            this.chkCard.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkCard.Location = new System.Drawing.Point(397, 189);
            this.chkCard.Name = "chkCard";
            this.chkCard.Size = new System.Drawing.Size(59, 23);
            this.chkCard.TabIndex = 8;
            this.chkCard.Text = "Card";
            this.chkCard.UseVisualStyleBackColor = true;
            // 
            // txtCard0
            // 
            this.txtCard0.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCard0.Location = new System.Drawing.Point(534, 221);
            this.txtCard0.Name = "txtCard0";
            this.txtCard0.Size = new System.Drawing.Size(106, 26);
            this.txtCard0.TabIndex = 10;
            this.txtCard0.Text = "0";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(397, 224);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(119, 19);
            this.label4.TabIndex = 9;
            this.label4.Text = "Card Number (0):";
            // 
            // txtCard1
            // 
            this.txtCard1.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCard1.Location = new System.Drawing.Point(534, 249);
            this.txtCard1.Name = "txtCard1";
            this.txtCard1.Size = new System.Drawing.Size(106, 26);
            this.txtCard1.TabIndex = 12;
            this.txtCard1.Text = "0";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label5.Location = new System.Drawing.Point(397, 252);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(112, 19);
            this.label5.TabIndex = 11;
            this.label5.Text = "Card Number(1)";
            // 
            // txtUserName
            // 
            this.txtUserName.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtUserName.Location = new System.Drawing.Point(397, 306);
            this.txtUserName.Name = "txtUserName";
            this.txtUserName.Size = new System.Drawing.Size(239, 26);
            this.txtUserName.TabIndex = 14;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label6.Location = new System.Drawing.Point(397, 285);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(82, 19);
            this.label6.TabIndex = 13;
            this.label6.Text = "User Name:";
            // 
            // chkFinger1
            // 
            this.chkFinger1.AutoSize = true;
            this.chkFinger1.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkFinger1.Location = new System.Drawing.Point(401, 353);
            this.chkFinger1.Name = "chkFinger1";
            this.chkFinger1.Size = new System.Drawing.Size(78, 23);
            this.chkFinger1.TabIndex = 18;
            this.chkFinger1.Text = "Finger 1";
            this.chkFinger1.UseVisualStyleBackColor = true;
            // 
            // lstFinger1
            // 
            this.lstFinger1.Font = new System.Drawing.Font("Times New Roman", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstFinger1.FormattingEnabled = true;
            this.lstFinger1.ItemHeight = 15;
            this.lstFinger1.Location = new System.Drawing.Point(401, 376);
            this.lstFinger1.Name = "lstFinger1";
            this.lstFinger1.Size = new System.Drawing.Size(218, 64);
            this.lstFinger1.TabIndex = 19;
            // 
            // lstFinger2
            // 
            this.lstFinger2.Font = new System.Drawing.Font("Times New Roman", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstFinger2.FormattingEnabled = true;
            this.lstFinger2.ItemHeight = 15;
            this.lstFinger2.Location = new System.Drawing.Point(401, 470);
            this.lstFinger2.Name = "lstFinger2";
            this.lstFinger2.Size = new System.Drawing.Size(218, 64);
            this.lstFinger2.TabIndex = 21;
            // 
            // chkFinger2
            // 
            this.chkFinger2.AutoSize = true;
            this.chkFinger2.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkFinger2.Location = new System.Drawing.Point(401, 447);
            this.chkFinger2.Name = "chkFinger2";
            this.chkFinger2.Size = new System.Drawing.Size(78, 23);
            this.chkFinger2.TabIndex = 20;
            this.chkFinger2.Text = "Finger 2";
            this.chkFinger2.UseVisualStyleBackColor = true;
            // 
            // lstEnrollInfo
            // 
            this.lstEnrollInfo.Font = new System.Drawing.Font("Times New Roman", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstEnrollInfo.FormattingEnabled = true;
            this.lstEnrollInfo.ItemHeight = 15;
            this.lstEnrollInfo.Location = new System.Drawing.Point(401, 565);
            this.lstEnrollInfo.Name = "lstEnrollInfo";
            this.lstEnrollInfo.Size = new System.Drawing.Size(218, 79);
            this.lstEnrollInfo.TabIndex = 22;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label9.Location = new System.Drawing.Point(401, 543);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(75, 19);
            this.label9.TabIndex = 23;
            this.label9.Text = "Enroll Info:";
            // 
            // btnGetEnrollData
            // 
            this.btnGetEnrollData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGetEnrollData.Location = new System.Drawing.Point(671, 62);
            this.btnGetEnrollData.Name = "btnGetEnrollData";
            this.btnGetEnrollData.Size = new System.Drawing.Size(175, 35);
            this.btnGetEnrollData.TabIndex = 24;
            this.btnGetEnrollData.Text = "Get Enroll Data";
            this.btnGetEnrollData.UseVisualStyleBackColor = true;
            this.btnGetEnrollData.Click += new System.EventHandler(this.btnGetEnrollData_Click);
            // 
            // btnSetEnrollData
            // 
            this.btnSetEnrollData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSetEnrollData.Location = new System.Drawing.Point(671, 97);
            this.btnSetEnrollData.Name = "btnSetEnrollData";
            this.btnSetEnrollData.Size = new System.Drawing.Size(175, 35);
            this.btnSetEnrollData.TabIndex = 25;
            this.btnSetEnrollData.Text = "Set Enroll Data";
            this.btnSetEnrollData.UseVisualStyleBackColor = true;
            this.btnSetEnrollData.Click += new System.EventHandler(this.btnSetEnrollData_Click);
            // 
            // btnDeleteEnrollData
            // 
            this.btnDeleteEnrollData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDeleteEnrollData.Location = new System.Drawing.Point(671, 171);
            this.btnDeleteEnrollData.Name = "btnDeleteEnrollData";
            this.btnDeleteEnrollData.Size = new System.Drawing.Size(175, 35);
            this.btnDeleteEnrollData.TabIndex = 26;
            this.btnDeleteEnrollData.Text = "Delete Enroll Data";
            this.btnDeleteEnrollData.UseVisualStyleBackColor = true;
            this.btnDeleteEnrollData.Click += new System.EventHandler(this.btnDeleteEnrollData_Click);
            // 
            // btnGetUserName
            // 
            this.btnGetUserName.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGetUserName.Location = new System.Drawing.Point(671, 287);
            this.btnGetUserName.Name = "btnGetUserName";
            this.btnGetUserName.Size = new System.Drawing.Size(175, 35);
            this.btnGetUserName.TabIndex = 29;
            this.btnGetUserName.Text = "Get User Name";
            this.btnGetUserName.UseVisualStyleBackColor = true;
            this.btnGetUserName.Click += new System.EventHandler(this.btnGetUserName_Click);
            // 
            // btnSetAllEnrollData
            // 
            this.btnSetAllEnrollData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSetAllEnrollData.Location = new System.Drawing.Point(671, 246);
            this.btnSetAllEnrollData.Name = "btnSetAllEnrollData";
            this.btnSetAllEnrollData.Size = new System.Drawing.Size(175, 35);
            this.btnSetAllEnrollData.TabIndex = 28;
            this.btnSetAllEnrollData.Text = "Set All Enroll Data";
            this.btnSetAllEnrollData.UseVisualStyleBackColor = true;
            this.btnSetAllEnrollData.Click += new System.EventHandler(this.btnSetAllEnrollData_Click);
            // 
            // btnGetAllEnrollData
            // 
            this.btnGetAllEnrollData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGetAllEnrollData.Location = new System.Drawing.Point(671, 207);
            this.btnGetAllEnrollData.Name = "btnGetAllEnrollData";
            this.btnGetAllEnrollData.Size = new System.Drawing.Size(175, 35);
            this.btnGetAllEnrollData.TabIndex = 27;
            this.btnGetAllEnrollData.Text = "Get All Enroll Data";
            this.btnGetAllEnrollData.UseVisualStyleBackColor = true;
            this.btnGetAllEnrollData.Click += new System.EventHandler(this.btnGetAllEnrollData_Click);
            // 
            // btnSetUsername
            // 
            this.btnSetUsername.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSetUsername.Location = new System.Drawing.Point(671, 323);
            this.btnSetUsername.Name = "btnSetUsername";
            this.btnSetUsername.Size = new System.Drawing.Size(175, 35);
            this.btnSetUsername.TabIndex = 30;
            this.btnSetUsername.Text = "Set User Name";
            this.btnSetUsername.UseVisualStyleBackColor = true;
            this.btnSetUsername.Click += new System.EventHandler(this.btnSetUsername_Click);
            // 
            // btnClearAllData
            // 
            this.btnClearAllData.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClearAllData.Location = new System.Drawing.Point(675, 477);
            this.btnClearAllData.Name = "btnClearAllData";
            this.btnClearAllData.Size = new System.Drawing.Size(175, 35);
            this.btnClearAllData.TabIndex = 36;
            this.btnClearAllData.Text = "Clear All Data(E, GL, SL)";
            this.btnClearAllData.UseVisualStyleBackColor = true;
            this.btnClearAllData.Click += new System.EventHandler(this.btnClearAllData_Click);
            // 
            // btnEmptyEnroll
            // 
            this.btnEmptyEnroll.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEmptyEnroll.Location = new System.Drawing.Point(675, 441);
            this.btnEmptyEnroll.Name = "btnEmptyEnroll";
            this.btnEmptyEnroll.Size = new System.Drawing.Size(175, 35);
            this.btnEmptyEnroll.TabIndex = 35;
            this.btnEmptyEnroll.Text = "Empty Enroll Data";
            this.btnEmptyEnroll.UseVisualStyleBackColor = true;
            this.btnEmptyEnroll.Click += new System.EventHandler(this.btnEmptyEnroll_Click);
            // 
            // btnModifyPrifilege
            // 
            this.btnModifyPrifilege.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnModifyPrifilege.Location = new System.Drawing.Point(675, 405);
            this.btnModifyPrifilege.Name = "btnModifyPrifilege";
            this.btnModifyPrifilege.Size = new System.Drawing.Size(175, 35);
            this.btnModifyPrifilege.TabIndex = 34;
            this.btnModifyPrifilege.Text = "Modify Privilege";
            this.btnModifyPrifilege.UseVisualStyleBackColor = true;
            this.btnModifyPrifilege.Click += new System.EventHandler(this.btnModifyPrifilege_Click);
            // 
            // btnGetEnrollInfo
            // 
            this.btnGetEnrollInfo.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGetEnrollInfo.Location = new System.Drawing.Point(675, 364);
            this.btnGetEnrollInfo.Name = "btnGetEnrollInfo";
            this.btnGetEnrollInfo.Size = new System.Drawing.Size(175, 35);
            this.btnGetEnrollInfo.TabIndex = 33;
            this.btnGetEnrollInfo.Text = "Get Enroll Info";
            this.btnGetEnrollInfo.UseVisualStyleBackColor = true;
            this.btnGetEnrollInfo.Click += new System.EventHandler(this.btnGetEnrollInfo_Click);
            // 
            // btnExit
            // 
            this.btnExit.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnExit.Location = new System.Drawing.Point(3, 5);
            this.btnExit.Name = "btnExit";
            this.btnExit.Size = new System.Drawing.Size(155, 27);
            this.btnExit.TabIndex = 37;
            this.btnExit.Text = "Exit";
            this.btnExit.UseVisualStyleBackColor = true;
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // btnDeleteDB
            // 
            this.btnDeleteDB.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDeleteDB.Location = new System.Drawing.Point(671, 525);
            this.btnDeleteDB.Name = "btnDeleteDB";
            this.btnDeleteDB.Size = new System.Drawing.Size(171, 37);
            this.btnDeleteDB.TabIndex = 38;
            this.btnDeleteDB.Text = "Delete DB";
            this.btnDeleteDB.UseVisualStyleBackColor = true;
            this.btnDeleteDB.Visible = false;
            this.btnDeleteDB.Click += new System.EventHandler(this.btnDeleteDB_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnMoveToMyDB);
            this.panel1.Controls.Add(this.btnRefresh);
            this.panel1.Controls.Add(this.btnDeleteRecord);
            this.panel1.Controls.Add(this.btnExit);
            this.panel1.Location = new System.Drawing.Point(12, 12);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(376, 38);
            this.panel1.TabIndex = 40;
            // 
            // btnMoveToMyDB
            // 
            this.btnMoveToMyDB.Location = new System.Drawing.Point(3, 8);
            this.btnMoveToMyDB.Name = "btnMoveToMyDB";
            this.btnMoveToMyDB.Size = new System.Drawing.Size(75, 23);
            this.btnMoveToMyDB.TabIndex = 18;
            this.btnMoveToMyDB.Text = "Move To MyDB";
            this.btnMoveToMyDB.UseVisualStyleBackColor = true;
            this.btnMoveToMyDB.Visible = false;
            this.btnMoveToMyDB.Click += new System.EventHandler(this.btnMoveToMyDB_Click);
            // 
            // btnRefresh
            // 
            this.btnRefresh.Location = new System.Drawing.Point(298, 8);
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(75, 23);
            this.btnRefresh.TabIndex = 17;
            this.btnRefresh.Text = "Refresh";
            this.btnRefresh.UseVisualStyleBackColor = true;
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnDeleteRecord
            // 
            this.btnDeleteRecord.Location = new System.Drawing.Point(217, 8);
            this.btnDeleteRecord.Name = "btnDeleteRecord";
            this.btnDeleteRecord.Size = new System.Drawing.Size(75, 23);
            this.btnDeleteRecord.TabIndex = 16;
            this.btnDeleteRecord.Text = "Delete";
            this.btnDeleteRecord.UseVisualStyleBackColor = true;
            this.btnDeleteRecord.Click += new System.EventHandler(this.btnDeleteRecord_Click);
            // 
            // dgvEnrollUsers
            // 
            this.dgvEnrollUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvEnrollUsers.Location = new System.Drawing.Point(12, 56);
            this.dgvEnrollUsers.Name = "dgvEnrollUsers";
            this.dgvEnrollUsers.ReadOnly = true;
            this.dgvEnrollUsers.Size = new System.Drawing.Size(373, 588);
            this.dgvEnrollUsers.TabIndex = 41;
            this.dgvEnrollUsers.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvEnrollUsers_CellMouseClick);
            // 
            // btnClearText
            // 
            this.btnClearText.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClearText.Location = new System.Drawing.Point(671, 590);
            this.btnClearText.Name = "btnClearText";
            this.btnClearText.Size = new System.Drawing.Size(171, 37);
            this.btnClearText.TabIndex = 42;
            this.btnClearText.Text = "Clear Text";
            this.btnClearText.UseVisualStyleBackColor = true;
            this.btnClearText.Click += new System.EventHandler(this.btnClearText_Click);
            // 
            // btnChangeUserNo
            // 
            this.btnChangeUserNo.Font = new System.Drawing.Font("Times New Roman", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnChangeUserNo.Location = new System.Drawing.Point(672, 138);
            this.btnChangeUserNo.Name = "btnChangeUserNo";
            this.btnChangeUserNo.Size = new System.Drawing.Size(174, 33);
            this.btnChangeUserNo.TabIndex = 43;
            this.btnChangeUserNo.Text = "Change User No";
            this.btnChangeUserNo.UseVisualStyleBackColor = true;
            this.btnChangeUserNo.Click += new System.EventHandler(this.btnChangeUserNo_Click);
            // 
            // frmEnroll
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(863, 662);
            this.Controls.Add(this.btnChangeUserNo);
            this.Controls.Add(this.btnClearText);
            this.Controls.Add(this.dgvEnrollUsers);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.btnDeleteDB);
            this.Controls.Add(this.btnClearAllData);
            this.Controls.Add(this.btnEmptyEnroll);
            this.Controls.Add(this.btnModifyPrifilege);
            this.Controls.Add(this.btnGetEnrollInfo);
            this.Controls.Add(this.btnSetUsername);
            this.Controls.Add(this.btnGetUserName);
            this.Controls.Add(this.btnSetAllEnrollData);
            this.Controls.Add(this.btnGetAllEnrollData);
            this.Controls.Add(this.btnDeleteEnrollData);
            this.Controls.Add(this.btnSetEnrollData);
            this.Controls.Add(this.btnGetEnrollData);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.lstEnrollInfo);
            this.Controls.Add(this.lstFinger2);
            this.Controls.Add(this.chkFinger2);
            this.Controls.Add(this.lstFinger1);
            this.Controls.Add(this.chkFinger1);
            this.Controls.Add(this.txtUserName);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txtCard1);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtCard0);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.chkCard);
            this.Controls.Add(this.chkManager);
            this.Controls.Add(this.txtTempId);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.chkTempId);
            this.Controls.Add(this.txtEnrollNum);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblMessage);
            this.Name = "frmEnroll";
            this.Text = "Manage Enroll Data";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmEnroll_FormClosing);
            this.Load += new System.EventHandler(this.frmEnroll_Load);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvEnrollUsers)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Shows the SDK error text or a status line after each action.
        /// </summary>
        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Holds the user number that most device handlers parse. Grid clicks and renumbering also
        /// write to it.
        /// </summary>
        private System.Windows.Forms.TextBox txtEnrollNum;
        private System.Windows.Forms.CheckBox chkTempId;
        private System.Windows.Forms.TextBox txtTempId;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox chkManager;
        private System.Windows.Forms.CheckBox chkCard;
        private System.Windows.Forms.TextBox txtCard0;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtCard1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtUserName;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.CheckBox chkFinger1;
        /// <summary>
        /// Each item holds one fingerprint byte as decimal text.
        /// </summary>
        private System.Windows.Forms.ListBox lstFinger1;
        private System.Windows.Forms.ListBox lstFinger2;
        private System.Windows.Forms.CheckBox chkFinger2;
        /// <summary>
        /// Filled by the enrolment info listing, with a header and then one row per user.
        /// </summary>
        private System.Windows.Forms.ListBox lstEnrollInfo;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Button btnGetEnrollData;
        private System.Windows.Forms.Button btnSetEnrollData;
        private System.Windows.Forms.Button btnDeleteEnrollData;
        private System.Windows.Forms.Button btnGetUserName;
        private System.Windows.Forms.Button btnSetAllEnrollData;
        private System.Windows.Forms.Button btnGetAllEnrollData;
        private System.Windows.Forms.Button btnSetUsername;
        private System.Windows.Forms.Button btnClearAllData;
        private System.Windows.Forms.Button btnEmptyEnroll;
        private System.Windows.Forms.Button btnModifyPrifilege;
        private System.Windows.Forms.Button btnGetEnrollInfo;
        private System.Windows.Forms.Button btnExit;
        private System.Windows.Forms.Button btnDeleteDB;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnRefresh;
        private System.Windows.Forms.Button btnDeleteRecord;
        /// <summary>
        /// A read-only grid bound by DisplayDataUser. Its CellMouseClick loads a user into the
        /// controls.
        /// </summary>
        private System.Windows.Forms.DataGridView dgvEnrollUsers;
        private System.Windows.Forms.Button btnMoveToMyDB;
        private System.Windows.Forms.Button btnClearText;
        private System.Windows.Forms.Button btnChangeUserNo;
    }
}
