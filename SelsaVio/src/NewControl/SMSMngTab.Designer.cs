namespace SelsaVio.NewControl
{
    partial class SMSMngTab
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SMSMngTab));
            this.labUserID = new System.Windows.Forms.Label();
            this.labStartTime = new System.Windows.Forms.Label();
            this.labValidTime = new System.Windows.Forms.Label();
            this.labSMSId = new System.Windows.Forms.Label();
            this.labSmsType = new System.Windows.Forms.Label();
            this.labSMSContent = new System.Windows.Forms.Label();
            this.cbSMSType = new System.Windows.Forms.ComboBox();
            this.txtUserID = new System.Windows.Forms.TextBox();
            this.txtStartTime = new System.Windows.Forms.TextBox();
            this.txtValidMin = new System.Windows.Forms.TextBox();
            this.txtSMSID = new System.Windows.Forms.TextBox();
            this.txtSMSContent = new System.Windows.Forms.TextBox();
            this.lstSMSInfo = new System.Windows.Forms.ListView();
            this.colSMSId = new System.Windows.Forms.ColumnHeader();
            this.colSMSType = new System.Windows.Forms.ColumnHeader();
            this.colValidTime = new System.Windows.Forms.ColumnHeader();
            this.colStartTime = new System.Windows.Forms.ColumnHeader();
            this.colContent = new System.Windows.Forms.ColumnHeader();
            this.colUserID = new System.Windows.Forms.ColumnHeader();
            this.cbSMSDevSn = new System.Windows.Forms.ComboBox();
            this.labDeviceSel = new System.Windows.Forms.Label();
            this.labSMSMsg = new System.Windows.Forms.Label();
            this.btnSMSMngUpload = new System.Windows.Forms.Button();
            this.iSMSMngImg = new System.Windows.Forms.ImageList(this.components);
            this.btnSMSMngRemove = new System.Windows.Forms.Button();
            this.btnSMSMngAdd = new System.Windows.Forms.Button();
            this.btnSMSMngNew = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labUserID
            // 
            this.labUserID.AutoSize = true;
            this.labUserID.Location = new System.Drawing.Point(499, 233);
            this.labUserID.Name = "labUserID";
            this.labUserID.Size = new System.Drawing.Size(53, 12);
            this.labUserID.TabIndex = 12;
            this.labUserID.Text = "User ID:";
            // 
            // labStartTime
            // 
            this.labStartTime.AutoSize = true;
            this.labStartTime.Location = new System.Drawing.Point(499, 123);
            this.labStartTime.Name = "labStartTime";
            this.labStartTime.Size = new System.Drawing.Size(71, 12);
            this.labStartTime.TabIndex = 11;
            this.labStartTime.Text = "Start Time:";
            // 
            // labValidTime
            // 
            this.labValidTime.AutoSize = true;
            this.labValidTime.Location = new System.Drawing.Point(499, 93);
            this.labValidTime.Name = "labValidTime";
            this.labValidTime.Size = new System.Drawing.Size(89, 12);
            this.labValidTime.TabIndex = 10;
            this.labValidTime.Text = "Valid Minutes:";
            // 
            // labSMSId
            // 
            this.labSMSId.AutoSize = true;
            this.labSMSId.Location = new System.Drawing.Point(499, 63);
            this.labSMSId.Name = "labSMSId";
            this.labSMSId.Size = new System.Drawing.Size(47, 12);
            this.labSMSId.TabIndex = 9;
            this.labSMSId.Text = "SMS ID:";
            // 
            // labSmsType
            // 
            this.labSmsType.AutoSize = true;
            this.labSmsType.Location = new System.Drawing.Point(499, 33);
            this.labSmsType.Name = "labSmsType";
            this.labSmsType.Size = new System.Drawing.Size(59, 12);
            this.labSmsType.TabIndex = 8;
            this.labSmsType.Text = "SMS Type:";
            // 
            // labSMSContent
            // 
            this.labSMSContent.AutoSize = true;
            this.labSMSContent.Location = new System.Drawing.Point(499, 154);
            this.labSMSContent.Name = "labSMSContent";
            this.labSMSContent.Size = new System.Drawing.Size(77, 12);
            this.labSMSContent.TabIndex = 7;
            this.labSMSContent.Text = "SMS Content:";
            // 
            // cbSMSType
            // 
            this.cbSMSType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSMSType.FormattingEnabled = true;
            this.cbSMSType.Items.AddRange(new object[] {
            "Public",
            "Personal",
            "Reserve"});
            this.cbSMSType.Location = new System.Drawing.Point(590, 28);
            this.cbSMSType.Name = "cbSMSType";
            this.cbSMSType.Size = new System.Drawing.Size(187, 20);
            this.cbSMSType.TabIndex = 5;
            this.cbSMSType.SelectedIndexChanged += new System.EventHandler(this.cbSMSType_SelectedIndexChanged);
            // 
            // txtUserID
            // 
            this.txtUserID.Location = new System.Drawing.Point(590, 229);
            this.txtUserID.Name = "txtUserID";
            this.txtUserID.Size = new System.Drawing.Size(187, 21);
            this.txtUserID.TabIndex = 4;
            this.txtUserID.Text = "1";
            // 
            // txtStartTime
            // 
            this.txtStartTime.Location = new System.Drawing.Point(590, 118);
            this.txtStartTime.Name = "txtStartTime";
            this.txtStartTime.Size = new System.Drawing.Size(187, 21);
            this.txtStartTime.TabIndex = 3;
            this.txtStartTime.Text = "2015-02-28 11:48:00";
            // 
            // txtValidMin
            // 
            this.txtValidMin.Location = new System.Drawing.Point(590, 88);
            this.txtValidMin.Name = "txtValidMin";
            this.txtValidMin.Size = new System.Drawing.Size(187, 21);
            this.txtValidMin.TabIndex = 2;
            this.txtValidMin.Text = "60";
            // 
            // txtSMSID
            // 
            this.txtSMSID.Location = new System.Drawing.Point(590, 58);
            this.txtSMSID.Name = "txtSMSID";
            this.txtSMSID.Size = new System.Drawing.Size(187, 21);
            this.txtSMSID.TabIndex = 1;
            this.txtSMSID.Text = "1";
            // 
            // txtSMSContent
            // 
            this.txtSMSContent.Location = new System.Drawing.Point(590, 149);
            this.txtSMSContent.Multiline = true;
            this.txtSMSContent.Name = "txtSMSContent";
            this.txtSMSContent.Size = new System.Drawing.Size(187, 70);
            this.txtSMSContent.TabIndex = 0;
            this.txtSMSContent.Text = "Welcome!";
            // 
            // lstSMSInfo
            // 
            this.lstSMSInfo.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colSMSId,
            this.colSMSType,
            this.colValidTime,
            this.colStartTime,
            this.colContent,
            this.colUserID});
            this.lstSMSInfo.FullRowSelect = true;
            this.lstSMSInfo.Location = new System.Drawing.Point(3, 3);
            this.lstSMSInfo.Name = "lstSMSInfo";
            this.lstSMSInfo.Size = new System.Drawing.Size(480, 340);
            this.lstSMSInfo.TabIndex = 14;
            this.lstSMSInfo.UseCompatibleStateImageBehavior = false;
            this.lstSMSInfo.View = System.Windows.Forms.View.Details;
            this.lstSMSInfo.SelectedIndexChanged += new System.EventHandler(this.lstSMSInfo_SelectedIndexChanged);
            // 
            // colSMSId
            // 
            this.colSMSId.Text = "ID";
            this.colSMSId.Width = 40;
            // 
            // colSMSType
            // 
            this.colSMSType.Text = "Type";
            this.colSMSType.Width = 40;
            // 
            // colValidTime
            // 
            this.colValidTime.Text = "Valid(M)";
            // 
            // colStartTime
            // 
            this.colStartTime.Text = "StartTime";
            this.colStartTime.Width = 130;
            // 
            // colContent
            // 
            this.colContent.Text = "Content";
            this.colContent.Width = 125;
            // 
            // colUserID
            // 
            this.colUserID.Text = "UserID";
            this.colUserID.Width = 55;
            // 
            // cbSMSDevSn
            // 
            this.cbSMSDevSn.FormattingEnabled = true;
            this.cbSMSDevSn.Location = new System.Drawing.Point(590, 259);
            this.cbSMSDevSn.Name = "cbSMSDevSn";
            this.cbSMSDevSn.Size = new System.Drawing.Size(187, 20);
            this.cbSMSDevSn.TabIndex = 25;
            this.cbSMSDevSn.DropDown += new System.EventHandler(this.cbSMSDevSn_DropDown);
            // 
            // labDeviceSel
            // 
            this.labDeviceSel.AutoSize = true;
            this.labDeviceSel.Location = new System.Drawing.Point(499, 263);
            this.labDeviceSel.Name = "labDeviceSel";
            this.labDeviceSel.Size = new System.Drawing.Size(41, 12);
            this.labDeviceSel.TabIndex = 24;
            this.labDeviceSel.Text = "Device";
            // 
            // labSMSMsg
            // 
            this.labSMSMsg.AutoSize = true;
            this.labSMSMsg.ForeColor = System.Drawing.Color.Red;
            this.labSMSMsg.Location = new System.Drawing.Point(498, 324);
            this.labSMSMsg.Name = "labSMSMsg";
            this.labSMSMsg.Size = new System.Drawing.Size(23, 12);
            this.labSMSMsg.TabIndex = 32;
            this.labSMSMsg.Text = "msg";
            // 
            // btnSMSMngUpload
            // 
            this.btnSMSMngUpload.BackColor = System.Drawing.Color.Transparent;
            this.btnSMSMngUpload.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.btnSMSMngUpload.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSMSMngUpload.ImageIndex = 3;
            this.btnSMSMngUpload.ImageList = this.iSMSMngImg;
            this.btnSMSMngUpload.Location = new System.Drawing.Point(645, 289);
            this.btnSMSMngUpload.Name = "btnSMSMngUpload";
            this.btnSMSMngUpload.Size = new System.Drawing.Size(70, 30);
            this.btnSMSMngUpload.TabIndex = 31;
            this.btnSMSMngUpload.Text = "upload";
            this.btnSMSMngUpload.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnSMSMngUpload.UseVisualStyleBackColor = true;
            this.btnSMSMngUpload.Click += new System.EventHandler(this.btnSMSMngUpload_Click);
            // 
            // iSMSMngImg
            // 
            this.iSMSMngImg.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iSMSMngImg.ImageStream")));
            this.iSMSMngImg.TransparentColor = System.Drawing.Color.Transparent;
            this.iSMSMngImg.Images.SetKeyName(0, "add.png");
            this.iSMSMngImg.Images.SetKeyName(1, "delete.png");
            this.iSMSMngImg.Images.SetKeyName(2, "save.png");
            this.iSMSMngImg.Images.SetKeyName(3, "Upload.png");
            // 
            // btnSMSMngRemove
            // 
            this.btnSMSMngRemove.BackColor = System.Drawing.Color.Transparent;
            this.btnSMSMngRemove.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.btnSMSMngRemove.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSMSMngRemove.ImageIndex = 1;
            this.btnSMSMngRemove.ImageList = this.iSMSMngImg;
            this.btnSMSMngRemove.Location = new System.Drawing.Point(723, 289);
            this.btnSMSMngRemove.Name = "btnSMSMngRemove";
            this.btnSMSMngRemove.Size = new System.Drawing.Size(70, 30);
            this.btnSMSMngRemove.TabIndex = 30;
            this.btnSMSMngRemove.Text = "Delete";
            this.btnSMSMngRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnSMSMngRemove.UseVisualStyleBackColor = true;
            this.btnSMSMngRemove.Click += new System.EventHandler(this.btnSMSMngRemove_Click);
            // 
            // btnSMSMngAdd
            // 
            this.btnSMSMngAdd.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.btnSMSMngAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSMSMngAdd.ImageIndex = 2;
            this.btnSMSMngAdd.ImageList = this.iSMSMngImg;
            this.btnSMSMngAdd.Location = new System.Drawing.Point(567, 289);
            this.btnSMSMngAdd.Name = "btnSMSMngAdd";
            this.btnSMSMngAdd.Size = new System.Drawing.Size(70, 30);
            this.btnSMSMngAdd.TabIndex = 29;
            this.btnSMSMngAdd.Text = "Save";
            this.btnSMSMngAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnSMSMngAdd.UseVisualStyleBackColor = true;
            this.btnSMSMngAdd.Click += new System.EventHandler(this.btnSMSMngAdd_Click);
            // 
            // btnSMSMngNew
            // 
            this.btnSMSMngNew.BackColor = System.Drawing.Color.Transparent;
            this.btnSMSMngNew.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.btnSMSMngNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSMSMngNew.ImageIndex = 0;
            this.btnSMSMngNew.ImageList = this.iSMSMngImg;
            this.btnSMSMngNew.Location = new System.Drawing.Point(490, 289);
            this.btnSMSMngNew.Name = "btnSMSMngNew";
            this.btnSMSMngNew.Size = new System.Drawing.Size(70, 30);
            this.btnSMSMngNew.TabIndex = 28;
            this.btnSMSMngNew.Text = "Add";
            this.btnSMSMngNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnSMSMngNew.UseVisualStyleBackColor = true;
            this.btnSMSMngNew.Click += new System.EventHandler(this.btnSMSMngNew_Click);
            // 
            // SMSMngTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.labSMSMsg);
            this.Controls.Add(this.btnSMSMngUpload);
            this.Controls.Add(this.btnSMSMngRemove);
            this.Controls.Add(this.btnSMSMngAdd);
            this.Controls.Add(this.btnSMSMngNew);
            this.Controls.Add(this.cbSMSDevSn);
            this.Controls.Add(this.labDeviceSel);
            this.Controls.Add(this.lstSMSInfo);
            this.Controls.Add(this.txtSMSContent);
            this.Controls.Add(this.labUserID);
            this.Controls.Add(this.txtUserID);
            this.Controls.Add(this.labSMSContent);
            this.Controls.Add(this.labStartTime);
            this.Controls.Add(this.labSmsType);
            this.Controls.Add(this.txtStartTime);
            this.Controls.Add(this.labValidTime);
            this.Controls.Add(this.cbSMSType);
            this.Controls.Add(this.labSMSId);
            this.Controls.Add(this.txtValidMin);
            this.Controls.Add(this.txtSMSID);
            this.Name = "SMSMngTab";
            this.Size = new System.Drawing.Size(800, 350);
            this.Load += new System.EventHandler(this.SMSMngTab_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label labUserID;
        private System.Windows.Forms.Label labStartTime;
        private System.Windows.Forms.Label labValidTime;
        private System.Windows.Forms.Label labSMSId;
        private System.Windows.Forms.Label labSmsType;
        private System.Windows.Forms.Label labSMSContent;
        private System.Windows.Forms.ComboBox cbSMSType;
        private System.Windows.Forms.TextBox txtUserID;
        private System.Windows.Forms.TextBox txtStartTime;
        private System.Windows.Forms.TextBox txtValidMin;
        private System.Windows.Forms.TextBox txtSMSID;
        private System.Windows.Forms.TextBox txtSMSContent;
        private System.Windows.Forms.ListView lstSMSInfo;
        private System.Windows.Forms.ColumnHeader colSMSId;
        private System.Windows.Forms.ColumnHeader colSMSType;
        private System.Windows.Forms.ColumnHeader colValidTime;
        private System.Windows.Forms.ColumnHeader colStartTime;
        private System.Windows.Forms.ColumnHeader colContent;
        private System.Windows.Forms.ColumnHeader colUserID;
        private System.Windows.Forms.ComboBox cbSMSDevSn;
        private System.Windows.Forms.Label labDeviceSel;
        private System.Windows.Forms.Label labSMSMsg;
        private System.Windows.Forms.Button btnSMSMngUpload;
        private System.Windows.Forms.Button btnSMSMngRemove;
        private System.Windows.Forms.Button btnSMSMngAdd;
        private System.Windows.Forms.Button btnSMSMngNew;
        private System.Windows.Forms.ImageList iSMSMngImg;
    }
}
