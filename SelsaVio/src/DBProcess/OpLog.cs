/*
 * Holds one operation log row as eight read-write properties over private fields, with nothing
 * checked or converted on get or set.
 */
using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One operation log row of the local database, as read by OptOpLog.
    /// </summary>
    public class OpLog
    {
        private string _operator;
        /// <summary>
        /// OpTime is a value type, so an unset row holds DateTime.MinValue. OptOpLog fills it with
        /// Convert.ToDateTime, which throws on a database null instead.
        /// </summary>
        private DateTime _optime;
        private string _optype;
        /// <summary>
        /// Obj1 to Obj4 are filled through Convert.ToString, so a database null arrives here as an
        /// empty string, not null.
        /// </summary>
        private string _obj1;
        private string _obj2;
        private string _obj3;
        private string _obj4;
        private string _deviceid;
        public string Operator
        {
            get { return _operator; }
            set { _operator = value; }
        }
        public DateTime OpTime
        {
            get { return _optime; }
            set { _optime = value; }
        }
        public string OpType
        {
            get { return _optype; }
            set { _optype = value; }
        }
        public string Obj1
        {
            get { return _obj1; }
            set { _obj1 = value; }
        }
        public string Obj2
        {
            get { return _obj2; }
            set { _obj2 = value; }
        }
        public string Obj3
        {
            get { return _obj3; }
            set { _obj3 = value; }
        }
        public string Obj4
        {
            get { return _obj4; }
            set { _obj4 = value; }
        }
        public string DeviceID
        {
            get { return _deviceid; }
            set { _deviceid = value; }
        }
    }
}
