/*
 * Holds one device's configuration and counters as plain mutable properties, and gives each new
 * instance a full set of defaults in its constructor so it can be used before any stored values
 * are copied in. Each property reads and writes its own backing field with no validation or
 * conversion, so any value is accepted, including null or an empty string. ToString returns the
 * serial number, so anything that shows a Device as text shows DevSN, and gets null until that
 * property is set.
 */
using System;

namespace SelsaVio.DBProcess
{
    public class Device
    {
        private int _id;
        private string _devsn;
        private string _Oldsn;
        private string _devname;
        private string _attlogstamp;
        private string _operlogstamp;
        private string _attphotostamp;
        private string _errordelay;
        private string _delay;
        private string _transflag;
        private string _realtime;
        private string _transinterval;
        private string _transtimes;
        private string _encrypt;
        private DateTime _lastrequesttime;
        private string _devip;
        private string _devmac;
        private string _devfpversion;
        private string _devfirmwareversion;
        private int _usercount;
        private int _attcount;
        private int _fpcount;
        private string _timezone;
        private int _timeout;
        private int _synctime;
        private string _vendorName;
        public Device()
        {
            // Only the old serial is set to an empty string here; ID, DevSN and AttCount are never
            // assigned and keep their type defaults of 0, null and 0, so code that reads DevSN on
            // a fresh instance must allow for null.
            _Oldsn = "";

            // Delay, ErrorDelay, TransInterval, Encrypt and Realtime hold numbers as text, while
            // Timeout, SyncTime, UserCount and FpCount are int, so callers must parse the string
            // settings before doing arithmetic on them.
            DevName = "Iclock600";
            Delay = "60";
            DevFirmwareVersion = "";
            DevFPVersion = "FPVer10";
            DevIP = "192.168.1.201";
            DevMac = "0C:00:00:00:B1:02";
            Encrypt = "0";
            FpCount = 3000;
            Realtime = "1";
            SyncTime = 0; 
            ErrorDelay = "120";
            Timeout = 120;
            TransInterval = "30";
            TransTimes = "";
            UserCount = 10000;
            VendorName = "OBMEVAN";
            // TransFlag is one tab-separated string, and the leading empty string adds nothing;
            // splitting on tabs gives eight entries, the first being the two space-separated words
            // TransData AttLog and the last FACE.
            TransFlag = "" + 
"TransData AttLog\t" +
"OpLog\t" +
"AttPhoto\t" +
"EnrollUser\t" +
"ChgUser\t" +
"EnrollFP\t" +
"ChgFP\t" +
"FACE";

            // The three stamp properties start as the text "0" rather than null, so code that
            // parses or compares them has a value to work with on a fresh instance.
            ATTLOGStamp = "0";
            ATTPHOTOStamp = "0";
            OPERLOGStamp = "0";
            // TimeZone is held as hours and minutes in text, not as a TimeSpan or a number.
            TimeZone = "08:00";
            // Convert.ToDateTime parses this literal under the current culture's date rules each
            // time a Device is constructed.
            LastRequestTime = Convert.ToDateTime("1900-1-1 0:00:00");
        }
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
        /// <summary>
        /// Backed by _Oldsn, which the constructor sets to an empty string, so unlike DevSN it is
        /// null only if a caller assigns null.
        /// </summary>
        public string OLdSN
        {
            get { return _Oldsn; }
            set { _Oldsn = value; }
        }
        public string DevName
        {
            get { return _devname; }
            set { _devname = value; }
        }
        public string ATTLOGStamp
        {
            get { return _attlogstamp; }
            set { _attlogstamp = value; }
        }
        public string OPERLOGStamp
        {
            get { return _operlogstamp; }
            set { _operlogstamp = value; }
        }
        public string ATTPHOTOStamp
        {
            get { return _attphotostamp; }
            set { _attphotostamp = value; }
        }
        public string ErrorDelay
        {
            get { return _errordelay; }
            set { _errordelay = value; }
        }
        public string Delay
        {
            get { return _delay; }
            set { _delay = value; }
        }
        public string TransFlag
        {
            get { return _transflag; }
            set { _transflag = value; }
        }
        public string Realtime
        {
            get { return _realtime; }
            set { _realtime = value; }
        }
        public string TransInterval
        {
            get { return _transinterval; }
            set { _transinterval = value; }
        }
        public string TransTimes
        {
            get { return _transtimes; }
            set { _transtimes = value; }
        }
        public string Encrypt
        {
            get { return _encrypt; }
            set { _encrypt = value; }
        }
        public DateTime LastRequestTime
        {
            get { return _lastrequesttime; }
            set { _lastrequesttime = value; }
        }
        public string DevIP
        {
            get { return _devip; }
            set { _devip = value; }
        }
        public string DevMac
        {
            get { return _devmac; }
            set { _devmac = value; }
        }
        public string DevFPVersion
        {
            get { return _devfpversion; }
            set { _devfpversion = value; }
        }
        public string DevFirmwareVersion
        {
            get { return _devfirmwareversion; }
            set { _devfirmwareversion = value; }
        }
        public int UserCount
        {
            get { return _usercount; }
            set { _usercount = value; }
        }
        public int AttCount
        {
            get { return _attcount; }
            set { _attcount = value; }
        }
        public int FpCount
        {
            get { return _fpcount; }
            set { _fpcount = value; }
        }
        public string TimeZone
        {
            get { return _timezone; }
            set { _timezone = value; }
        }
        public int Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }
        public int SyncTime
        {
            get { return _synctime; }
            set { _synctime = value; }
        }

        public string VendorName
        {
            get { return _vendorName; }
            set { _vendorName = value; }
        }

        public override string ToString()
        {
            return _devsn;
        }
    }
}
