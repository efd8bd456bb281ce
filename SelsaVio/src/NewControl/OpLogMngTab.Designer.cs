namespace SelsaVio.NewControl
{
    partial class OpLogMngTab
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

        private void InitializeComponent()
        {
            this.lvOplog = new System.Windows.Forms.ListView();
            this.colIndex = new System.Windows.Forms.ColumnHeader();
            this.colOperator = new System.Windows.Forms.ColumnHeader();
            this.colOptype = new System.Windows.Forms.ColumnHeader();
            this.colOptime = new System.Windows.Forms.ColumnHeader();
            this.colObj1 = new System.Windows.Forms.ColumnHeader();
            this.colObj2 = new System.Windows.Forms.ColumnHeader();
            this.colObj3 = new System.Windows.Forms.ColumnHeader();
            this.colObj4 = new System.Windows.Forms.ColumnHeader();
            this.colOpSN = new System.Windows.Forms.ColumnHeader();
            this.btnClearOpLog = new System.Windows.Forms.Button();
            this.btnGetAllOplog = new System.Windows.Forms.Button();
            this.btnGetPeriodLog = new System.Windows.Forms.Button();
            this.txtEndtimeOplog = new System.Windows.Forms.TextBox();
            this.txtStarttimeOplog = new System.Windows.Forms.TextBox();
            this.labStarttimeOplog = new System.Windows.Forms.Label();
            this.labEndtimeOplog = new System.Windows.Forms.Label();
            this.labMsg = new System.Windows.Forms.Label();
            this.labOpSN = new System.Windows.Forms.Label();
            this.cboOpSN = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lvOplog
            // 
            this.lvOplog.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colIndex,
            this.colOperator,
            this.colOptype,
            this.colOptime,
            this.colObj1,
            this.colObj2,
            this.colObj3,
            this.colObj4,
            this.colOpSN});
            this.lvOplog.FullRowSelect = true;
            this.lvOplog.Location = new System.Drawing.Point(3, 3);
            this.lvOplog.Name = "lvOplog";
            this.lvOplog.Size = new System.Drawing.Size(607, 344);
            this.lvOplog.TabIndex = 1;
            this.lvOplog.UseCompatibleStateImageBehavior = false;
            this.lvOplog.View = System.Windows.Forms.View.Details;
            // 
            // colIndex
            // 
            this.colIndex.Text = "Index";
            this.colIndex.Width = 45;
            // 
            // colOperator
            // 
            this.colOperator.Text = "Admin";
            // 
            // colOptype
            // 
            this.colOptype.Text = "Optype";
            this.colOptype.Width = 55;
            // 
            // colOptime
            // 
            this.colOptime.Text = "Time";
            this.colOptime.Width = 130;
            // 
            // colObj1
            // 
            this.colObj1.Text = "Param1";
            this.colObj1.Width = 50;
            // 
            // colObj2
            // 
            this.colObj2.Text = "Param2";
            this.colObj2.Width = 50;
            // 
            // colObj3
            // 
            this.colObj3.Text = "Param3";
            this.colObj3.Width = 50;
            // 
            // colObj4
            // 
            this.colObj4.Text = "Param4";
            this.colObj4.Width = 50;
            // 
            // colOpSN
            // 
            this.colOpSN.Text = "SN";
            this.colOpSN.Width = 90;
            // 
            // btnClearOpLog
            // 
            this.btnClearOpLog.Location = new System.Drawing.Point(627, 300);
            this.btnClearOpLog.Name = "btnClearOpLog";
            this.btnClearOpLog.Size = new System.Drawing.Size(158, 23);
            this.btnClearOpLog.TabIndex = 4;
            this.btnClearOpLog.Text = "Clear List Data";
            this.btnClearOpLog.UseVisualStyleBackColor = true;
            this.btnClearOpLog.Click += new System.EventHandler(this.btnClearOpLog_Click);
            // 
            // btnGetAllOplog
            // 
            this.btnGetAllOplog.Location = new System.Drawing.Point(627, 270);
            this.btnGetAllOplog.Name = "btnGetAllOplog";
            this.btnGetAllOplog.Size = new System.Drawing.Size(157, 23);
            this.btnGetAllOplog.TabIndex = 5;
            this.btnGetAllOplog.Text = "Get All Oplog";
            this.btnGetAllOplog.UseVisualStyleBackColor = true;
            this.btnGetAllOplog.Click += new System.EventHandler(this.btnGetAllOplog_Click);
            // 
            // btnGetPeriodLog
            // 
            this.btnGetPeriodLog.Location = new System.Drawing.Point(627, 135);
            this.btnGetPeriodLog.Name = "btnGetPeriodLog";
            this.btnGetPeriodLog.Size = new System.Drawing.Size(157, 23);
            this.btnGetPeriodLog.TabIndex = 6;
            this.btnGetPeriodLog.Text = "Get Period Oplog";
            this.btnGetPeriodLog.UseVisualStyleBackColor = true;
            this.btnGetPeriodLog.Click += new System.EventHandler(this.btnGetPeriodLog_Click);
            // 
            // txtEndtimeOplog
            // 
            this.txtEndtimeOplog.Location = new System.Drawing.Point(676, 105);
            this.txtEndtimeOplog.Name = "txtEndtimeOplog";
            this.txtEndtimeOplog.Size = new System.Drawing.Size(121, 21);
            this.txtEndtimeOplog.TabIndex = 39;
            this.txtEndtimeOplog.Text = "2015-01-30 23:23:59";
            // 
            // txtStarttimeOplog
            // 
            this.txtStarttimeOplog.Location = new System.Drawing.Point(676, 75);
            this.txtStarttimeOplog.Name = "txtStarttimeOplog";
            this.txtStarttimeOplog.Size = new System.Drawing.Size(121, 21);
            this.txtStarttimeOplog.TabIndex = 38;
            this.txtStarttimeOplog.Text = "2015-01-30 00:00:00";
            // 
            // labStarttimeOplog
            // 
            this.labStarttimeOplog.AutoSize = true;
            this.labStarttimeOplog.Location = new System.Drawing.Point(614, 78);
            this.labStarttimeOplog.Name = "labStarttimeOplog";
            this.labStarttimeOplog.Size = new System.Drawing.Size(59, 12);
            this.labStarttimeOplog.TabIndex = 36;
            this.labStarttimeOplog.Text = "StartTime";
            // 
            // labEndtimeOplog
            // 
            this.labEndtimeOplog.AutoSize = true;
            this.labEndtimeOplog.Location = new System.Drawing.Point(614, 108);
            this.labEndtimeOplog.Name = "labEndtimeOplog";
            this.labEndtimeOplog.Size = new System.Drawing.Size(47, 12);
            this.labEndtimeOplog.TabIndex = 37;
            this.labEndtimeOplog.Text = "EndTime";
            // 
            // labMsg
            // 
            this.labMsg.AutoSize = true;
            this.labMsg.ForeColor = System.Drawing.Color.Red;
            this.labMsg.Location = new System.Drawing.Point(625, 18);
            this.labMsg.Name = "labMsg";
            this.labMsg.Size = new System.Drawing.Size(23, 12);
            this.labMsg.TabIndex = 40;
            this.labMsg.Text = "msg";
            this.labMsg.Visible = false;
            // 
            // labOpSN
            // 
            this.labOpSN.AutoSize = true;
            this.labOpSN.Location = new System.Drawing.Point(614, 48);
            this.labOpSN.Name = "labOpSN";
            this.labOpSN.Size = new System.Drawing.Size(17, 12);
            this.labOpSN.TabIndex = 41;
            this.labOpSN.Text = "SN";
            // 
            // cboOpSN
            // 
            this.cboOpSN.FormattingEnabled = true;
            this.cboOpSN.Location = new System.Drawing.Point(676, 45);
            this.cboOpSN.Name = "cboOpSN";
            this.cboOpSN.Size = new System.Drawing.Size(121, 20);
            this.cboOpSN.TabIndex = 42;
            this.cboOpSN.DropDown += new System.EventHandler(this.GetAllDevSNToCmbo);
            // 
            // OpLogMngTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cboOpSN);
            this.Controls.Add(this.labOpSN);
            this.Controls.Add(this.labMsg);
            this.Controls.Add(this.txtEndtimeOplog);
            this.Controls.Add(this.txtStarttimeOplog);
            this.Controls.Add(this.labStarttimeOplog);
            this.Controls.Add(this.labEndtimeOplog);
            this.Controls.Add(this.btnGetPeriodLog);
            this.Controls.Add(this.btnGetAllOplog);
            this.Controls.Add(this.btnClearOpLog);
            this.Controls.Add(this.lvOplog);
            this.Name = "OpLogMngTab";
            this.Size = new System.Drawing.Size(800, 350);
            this.Load += new System.EventHandler(this.OplogManageTab_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.ListView lvOplog;
        private System.Windows.Forms.ColumnHeader colIndex;
        private System.Windows.Forms.ColumnHeader colOperator;
        private System.Windows.Forms.ColumnHeader colOptype;
        private System.Windows.Forms.ColumnHeader colOptime;
        private System.Windows.Forms.ColumnHeader colObj1;
        private System.Windows.Forms.ColumnHeader colObj2;
        private System.Windows.Forms.ColumnHeader colObj3;
        private System.Windows.Forms.ColumnHeader colObj4;
        private System.Windows.Forms.Button btnClearOpLog;
        private System.Windows.Forms.Button btnGetAllOplog;
        private System.Windows.Forms.Button btnGetPeriodLog;
        private System.Windows.Forms.TextBox txtEndtimeOplog;
        private System.Windows.Forms.TextBox txtStarttimeOplog;
        private System.Windows.Forms.Label labStarttimeOplog;
        private System.Windows.Forms.Label labEndtimeOplog;
        private System.Windows.Forms.Label labMsg;
        private System.Windows.Forms.Label labOpSN;
        private System.Windows.Forms.ComboBox cboOpSN;
        private System.Windows.Forms.ColumnHeader colOpSN;
    }
}
