using SDKHelper;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// One user of the enrolment screen: the terminal's record and the form's fields as they are
    /// stored in KJ_tblEnroll.
    /// </summary>
    struct EnrollUsers
    {
        public int EnrollNumber;
        public string EnrollNum;
        public EnrollData enrollData;
        public byte[] enrollDataBinary;
        public bool chkTempId;
        public string txtTempId;
        public bool chkManager;
        public bool chkCard;
        public string txtCard0;
        public string txtCard1;
        public string txtUserName;
        public bool chkFinger1;
        public bool chkFinger2;
        public string lstFinger1;
        public string lstFinger2;
    }
}
