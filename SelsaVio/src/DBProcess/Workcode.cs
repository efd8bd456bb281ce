using System;

namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One work code row of the local database, as written and read by OptWorkcode.
    /// </summary>
    public class Workcode
    {
        private int _id;
        private string _workcode;
        private string _workname;
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }
        public string WorkCode
        {
            get { return _workcode; }
            set { _workcode = value; }
        }
        public string WorkName
        {
            get { return _workname; }
            set { _workname = value; }
        }
    }
}
