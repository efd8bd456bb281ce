// Stand-in for the fingerprint terminal and its vendor SDK (a device, which can't be had here): a
// plain terminal kept in memory with one set of enrolment records, user names and privileges, and
// whether the PC holds it, with only what frmEnroll and Program call. Records travel through the
// callers' pinned buffers in one fixed layout of ENROLL_DATA_SIZE bytes. A number never set reads
// back as an all-clear record; a failed call returns false and leaves an error code (GetLastError).
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace SDKHelper
{
    public static class Constants
    {
        /// <summary>
        /// Bytes in one fingerprint template.
        /// </summary>
        public const int FP_SIZE_COM = 64;
        /// <summary>
        /// Eight 32-bit numbers, then the two templates.
        /// </summary>
        public const int ENROLL_DATA_SIZE = 8 * 4 + 2 * FP_SIZE_COM;

        public const int ERR_NONE = 0;
        public const int ERR_INVALID_NUMBER = 1;
        public const int ERR_NOT_ENROLLED = 2;
    }

    /// <summary>
    /// One user's enrolment record on the terminal.
    /// </summary>
    public class EnrollData
    {
        public int dwValidTempId;
        public int dwTempIdNumber;
        public int dwManager;
        public int dwValidCard;
        public int[] dwCardData = new int[2];
        public int dwValidFp1;
        public int dwValidFp2;
        public byte[] byFpData1 = new byte[Constants.FP_SIZE_COM];
        public byte[] byFpData2 = new byte[Constants.FP_SIZE_COM];

        public static EnrollData GetFromBinary(byte[] data)
        {
            EnrollData d = new EnrollData();
            using (BinaryReader r = new BinaryReader(new MemoryStream(data)))
            {
                d.dwValidTempId = r.ReadInt32();
                d.dwTempIdNumber = r.ReadInt32();
                d.dwManager = r.ReadInt32();
                d.dwValidCard = r.ReadInt32();
                d.dwCardData[0] = r.ReadInt32();
                d.dwCardData[1] = r.ReadInt32();
                d.dwValidFp1 = r.ReadInt32();
                d.dwValidFp2 = r.ReadInt32();
                d.byFpData1 = r.ReadBytes(Constants.FP_SIZE_COM);
                d.byFpData2 = r.ReadBytes(Constants.FP_SIZE_COM);
            }
            return d;
        }

        public byte[] Serialize()
        {
            MemoryStream m = new MemoryStream(Constants.ENROLL_DATA_SIZE);
            using (BinaryWriter w = new BinaryWriter(m))
            {
                foreach (int n in new[] { dwValidTempId, dwTempIdNumber, dwManager, dwValidCard, dwCardData[0], dwCardData[1], dwValidFp1, dwValidFp2 })
                    w.Write(n);
                w.Write(byFpData1, 0, Constants.FP_SIZE_COM);
                w.Write(byFpData2, 0, Constants.FP_SIZE_COM);
            }
            return m.ToArray();
        }
    }

    /// <summary>
    /// The terminal. Enrol numbers run from 1 up.
    /// </summary>
    public class SFC3KPC_DLL
    {
        private readonly SortedDictionary<int, byte[]> records = new SortedDictionary<int, byte[]>();
        private readonly Dictionary<int, string> names = new Dictionary<int, string>();
        private Queue<int> reading = new Queue<int>();
        private int lastError;

        public int GetLastError()
        {
            return lastError;
        }

        private bool Result(int error)
        {
            lastError = error;
            return error == Constants.ERR_NONE;
        }

        private bool Check(int enrollNumber)
        {
            return Result(enrollNumber > 0 ? Constants.ERR_NONE : Constants.ERR_INVALID_NUMBER);
        }

        private byte[] Record(int enrollNumber)
        {
            byte[] data;
            return records.TryGetValue(enrollNumber, out data) ? data : new byte[Constants.ENROLL_DATA_SIZE];
        }

        /// <summary>
        /// False while the PC holds the terminal (EnableDevice(false)), so it takes no input of its own.
        /// </summary>
        public bool Enabled { get; private set; } = true;

        public bool EnableDevice(int machineNumber, bool enable)
        {
            Enabled = enable;
            return Result(Constants.ERR_NONE);
        }

        public bool GetEnrollData(int machineNumber, int enrollNumber, IntPtr enrollData)
        {
            if (!Check(enrollNumber)) return false;
            Marshal.Copy(Record(enrollNumber), 0, enrollData, Constants.ENROLL_DATA_SIZE);
            return true;
        }

        /// <summary>
        /// A record with no temp ID, card or fingerprint removes the user.
        /// </summary>
        public bool SetEnrollData(int machineNumber, int enrollNumber, IntPtr enrollData)
        {
            if (!Check(enrollNumber)) return false;
            byte[] data = new byte[Constants.ENROLL_DATA_SIZE];
            Marshal.Copy(enrollData, data, 0, Constants.ENROLL_DATA_SIZE);
            EnrollData d = EnrollData.GetFromBinary(data);
            if (d.dwValidTempId == 0 && d.dwValidCard == 0 && d.dwValidFp1 == 0 && d.dwValidFp2 == 0)
                records.Remove(enrollNumber);
            else
                records[enrollNumber] = data;
            return true;
        }

        public bool DeleteEnrollData(int machineNumber, int enrollNumber)
        {
            if (!Check(enrollNumber)) return false;
            names.Remove(enrollNumber);
            return Result(records.Remove(enrollNumber) ? Constants.ERR_NONE : Constants.ERR_NOT_ENROLLED);
        }

        public bool GetUserName(int machineNumber, int enrollNumber, ref string name)
        {
            if (!Check(enrollNumber)) return false;
            return Result(names.TryGetValue(enrollNumber, out name) ? Constants.ERR_NONE : Constants.ERR_NOT_ENROLLED);
        }

        public bool SetUserName(int machineNumber, int enrollNumber, ref string name)
        {
            if (!Check(enrollNumber)) return false;
            names[enrollNumber] = name;
            return true;
        }

        public bool ModifyPrivilege(int machineNumber, int enrollNumber, int privilege)
        {
            if (!Check(enrollNumber)) return false;
            if (!records.ContainsKey(enrollNumber)) return Result(Constants.ERR_NOT_ENROLLED);
            EnrollData d = EnrollData.GetFromBinary(records[enrollNumber]);
            d.dwManager = privilege;
            records[enrollNumber] = d.Serialize();
            return true;
        }

        /// <summary>
        /// Starts a pass over every enrolled user, in number order.
        /// </summary>
        public bool ReadAllUserID(int machineNumber)
        {
            reading = new Queue<int>(records.Keys);
            return Result(Constants.ERR_NONE);
        }

        /// <summary>
        /// The next user of the pass, or false when there is none left.
        /// </summary>
        public bool GetAllUserID(int machineNumber, ref int enrollNumber, IntPtr enrollData)
        {
            if (reading.Count == 0) return false;
            enrollNumber = reading.Dequeue();
            Marshal.Copy(Record(enrollNumber), 0, enrollData, Constants.ENROLL_DATA_SIZE);
            return Result(Constants.ERR_NONE);
        }

        public bool EmptyEnrollData(int machineNumber)
        {
            records.Clear();
            names.Clear();
            return Result(Constants.ERR_NONE);
        }

        /// <summary>
        /// Clears the enrolments and both logs; this terminal keeps no logs.
        /// </summary>
        public bool EmptyAllData(int machineNumber)
        {
            return EmptyEnrollData(machineNumber);
        }
    }
}
