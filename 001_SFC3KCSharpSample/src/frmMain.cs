using System.Drawing;
using System.Windows.Forms;
using SelsaVio;
using SelsaVio.NewControl;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The main window: the OpLog and SMS tabs of the push server, loaded with the language file.
    /// </summary>
    public class frmMain : Form
    {
        internal PushTabControl tabs;
        internal OpLogMngTab opLogTab;
        internal SMSMngTab smsTab;

        public frmMain()
        {
            InitializeComponent();
            opLogTab.LoadLng(Program.LanguageFile);
            smsTab.LoadLng(Program.LanguageFile);
        }

        private void InitializeComponent()
        {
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
            this.Controls.Add(this.tabs);
            this.ClientSize = new Size(1000, 560);
            this.Name = "frmMain";
            this.Text = "Push Server";
            this.ResumeLayout(false);
        }
    }
}
