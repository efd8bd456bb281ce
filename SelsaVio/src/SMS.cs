using System;

namespace SelsaVio
{
    /// <summary>
    /// One short message of the local database, as written and read by OptSMS; type 253 is public,
    /// 254 personal. It stands in namespace SelsaVio, where SMSMngTab names it.
    /// </summary>
    public class SMS
    {
        private int _id;
        private int _smsid;
        private int _type;
        private int _validtime;
        private DateTime _begintime;
        private string _userid;
        private string _content;
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }
        public int SMSId
        {
            get { return _smsid; }
            set { _smsid = value; }
        }
        public int Type
        {
            get { return _type; }
            set { _type = value; }
        }
        public int ValidTime
        {
            get { return _validtime; }
            set { _validtime = value; }
        }
        public DateTime BeginTime
        {
            get { return _begintime; }
            set { _begintime = value; }
        }
        public string UserID
        {
            get { return _userid; }
            set { _userid = value; }
        }
        public string Content
        {
            get { return _content; }
            set { _content = value; }
        }
    }
}
