/*
 * Carries one punch as plain read-write properties over private fields, with no checks or
 * conversions, so each value reads back exactly as it was set.
 */
using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One punch from a terminal, as written and read by OptAttLog.
    /// </summary>
    public class AttLog
    {
        /// <summary>
        /// Until its property is set, each string field holds null and ID holds 0.
        /// </summary>
        private int _id;
        private string _pin;
        /// <summary>
        /// AttTime is a value type, so a punch that was never given a time holds DateTime.MinValue
        /// rather than null, and a reader cannot tell "unset" from that date.
        /// </summary>
        private DateTime _atttime;
        private string _status;
        private string _verify;
        private string _workcode;
        private string _reserved1;
        private string _reserved2;
        private string _deviceid;
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }
        public string PIN
        {
            get { return _pin; }
            set { _pin = value; }
        }
        public DateTime AttTime
        {
            get { return _atttime; }
            set { _atttime = value; }
        }
        public string Status
        {
            get { return _status; }
            set { _status = value; }
        }
        public string Verify
        {
            get { return _verify; }
            set { _verify = value; }
        }
        public string WorkCode
        {
            get { return _workcode; }
            set { _workcode = value; }
        }
        public string Reserved1
        {
            get { return _reserved1; }
            set { _reserved1 = value; }
        }
        public string Reserved2
        {
            get { return _reserved2; }
            set { _reserved2 = value; }
        }
        public string DeviceID
        {
            get { return _deviceid; }
            set { _deviceid = value; }
        }
    }
}
