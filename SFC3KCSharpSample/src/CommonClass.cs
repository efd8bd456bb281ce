using System.Windows.Forms;
using SDKHelper;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// The enrolment screen's CommonClass: the DB layer's one (the same T11 and gConnRec) with the
    /// helpers the screen adds.
    /// </summary>
    class CommonClass : SelsaVio.CommonClass
    {
        /// <summary>
        /// A bit value for SQL: "1" or "0".
        /// </summary>
        public static string booleanTOSQLstring(bool value)
        {
            return value ? "1" : "0";
        }

        /// <summary>
        /// Asks text with Yes and No; true for Yes.
        /// </summary>
        public static bool SureDialog(string text, string caption)
        {
            return MessageBox.Show(text, caption, MessageBoxButtons.YesNo) == DialogResult.Yes;
        }

        /// <summary>
        /// One line in the program's log for each enrolment record saved.
        /// </summary>
        public static void AddEnrollLog(int enrollNumber, EnrollData enrollData)
        {
            T11.AddToLog(string.Format("Enroll {0:D8}: T {1} CD {2} FP1 {3} FP2 {4} P {5}", enrollNumber, enrollData.dwValidTempId,
                enrollData.dwValidCard, enrollData.dwValidFp1, enrollData.dwValidFp2, enrollData.dwManager), 0);
        }
    }
}
