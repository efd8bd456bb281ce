/*
 * Holds one user row as nine read-write properties over private fields, with no checks or
 * conversions. ID is its only number; every other value, Pri and Grp included, is kept as text.
 */
using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One user row, as written and read by OptUserInfo.
    /// </summary>
    public class UserInfo
    {
        /// <summary>
        /// Until set, ID holds 0 and each string holds null, so an unset value reads back as null,
        /// not as an empty string.
        /// </summary>
        private int _id;
        private string _devsn;
        private string _pin;
        private string _username;
        private string _passwd;
        private string _idcard;
        private string _grp;
        private string _tz;
        private string _pri;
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
        public string PIN
        {
            get { return _pin; }
            set { _pin = value; }
        }
        public string UserName
        {
            get { return _username; }
            set { _username = value; }
        }
        public string Passwd
        {
            get { return _passwd; }
            set { _passwd = value; }
        }
        public string IDCard
        {
            get { return _idcard; }
            set { _idcard = value; }
        }
        public string Grp
        {
            get { return _grp; }
            set { _grp = value; }
        }
        public string TZ
        {
            get { return _tz; }
            set { _tz = value; }
        }
        public string Pri
        {
            get { return _pri; }
            set { _pri = value; }
        }
    }
}
