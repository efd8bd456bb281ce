using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One command queued for a terminal in the local database, as written by OptDeviceCmds.
    /// </summary>
    public class DeviceCmds
    {
        private string _devsn;
        private string _content;
        private DateTime _committime;
        public string DevSN
        {
            get { return _devsn; }
            set { _devsn = value; }
        }
        public string Content
        {
            get { return _content; }
            set { _content = value; }
        }
        public DateTime CommitTime
        {
            get { return _committime; }
            set { _committime = value; }
        }
    }
}
