/*
 * Shows the push server's main window: an OpLog tab and an SMS tab, each loading its texts from
 * Program.LanguageFile, which Start must set first. A bottom button hides this window and opens a
 * new enrolment screen.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SelsaVio;
using SelsaVio.NewControl;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The main window: the OpLog and SMS tabs of the push server, loaded with the language file,
    /// and the way to the enrolment screen, which shows this window again when it closes.
    /// </summary>
    public class frmMain : Form
    {
        internal PushTabControl tabs;
        internal OpLogMngTab opLogTab;
        internal SMSMngTab smsTab;
        internal Button btnEnroll;

        public frmMain()
        {
            InitializeComponent();
            opLogTab.LoadLng(Program.LanguageFile);
            smsTab.LoadLng(Program.LanguageFile);
        }

        private void btnEnroll_Click(object sender, EventArgs e)
        {
            Hide();
            new frmEnroll().Show();
        }

        private void InitializeComponent()
        {
            this.btnEnroll = new Button();
            this.tabs = new PushTabControl();
            this.opLogTab = new OpLogMngTab();
            this.smsTab = new SMSMngTab();
            TabPage opLogPage = new TabPage("OpLog");
            TabPage smsPage = new TabPage("SMS");
            this.SuspendLayout();
            this.opLogTab.Dock = DockStyle.Fill;
            this.smsTab.Dock = DockStyle.Fill;
            opLogPage.Controls.Add(this.opLogTab);
            smsPage.Controls.Add(this.smsTab);
            this.tabs.TabPages.Add(opLogPage);
            this.tabs.TabPages.Add(smsPage);
            this.tabs.Dock = DockStyle.Fill;
            this.btnEnroll.Dock = DockStyle.Bottom;
            this.btnEnroll.Height = 32;
            this.btnEnroll.Text = "Manage Enroll Data";
            this.btnEnroll.Click += new EventHandler(this.btnEnroll_Click);
            this.Controls.Add(this.tabs);
            this.Controls.Add(this.btnEnroll);
            this.ClientSize = new Size(1000, 590);
            this.Name = "frmMain";
            this.Text = "Push Server";
            this.ResumeLayout(false);
        }
    }
}
