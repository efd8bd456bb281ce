/*
 * Carries one face template record as mutable properties whose names match the columns OptFace
 * reads and inserts, and sets defaults so a new instance can be inserted once its identifying
 * fields are filled.
 */
using System;

namespace SelsaVio.DBProcess
{
    public class Face
    {
        private int _id;
        private string _pin;
        private string _fid;
        private int _size;
        private string _valid;
        private string _tmpstr;
        private string _version;
        private int _reserved;
        public Face()
        {
            // ID and PIN stay at 0 and null, and FID is text rather than a number; Size starts at
            // 0 beside an empty TmpStr, and nothing here keeps Size in step with TmpStr's length.
            Valid = "1";
            Version = "Face7";
            FID = "0";
            Reserved = 0;
            Size = 0;
            TmpStr = "";
        }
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
        public string FID
        {
            get { return _fid; }
            set { _fid = value; }
        }
        public int Size
        {
            get { return _size; }
            set { _size = value; }
        }
        public string Valid
        {
            get { return _valid; }
            set { _valid = value; }
        }
        public string TmpStr
        {
            get { return _tmpstr; }
            set { _tmpstr = value; }
        }
        public string Version
        {
            get { return _version; }
            set { _version = value; }
        }
        public int Reserved
        {
            get { return _reserved; }
            set { _reserved = value; }
        }
    }

}
