using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One command queued for a terminal in the local database, as written by OptDeviceCmds.
    /// </summary>
    public class DeviceCmds
    {
        private int _id;
        private string _devsn;
        private string _content;
        private DateTime _committime;
        private DateTime _transtime;
        private DateTime _responsetime;
        private string _returnvalue;
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }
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
        public DateTime TransTime
        {
            get { return _transtime; }
            set { _transtime = value; }
        }
        public DateTime ResponseTime
        {
            get { return _responsetime; }
            set { _responsetime = value; }
        }
        public string ReturnValue
        {
            get { return _returnvalue; }
            set { _returnvalue = value; }
        }
    }
}
