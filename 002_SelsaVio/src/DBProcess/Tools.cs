using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SelsaVio.DBProcess
{
    class Tools
    {
        /// <summary>
        /// Reads a tab-separated key=value list. Example: content "A=1\tB=2", key "B" gives "2".
        /// </summary>
        public static string FindValue(string content, string key)
        {
            string result = string.Empty;
            int start = content.IndexOf(key);
            if(start < 0)
                return string.Empty;

            int endTabIndex = content.IndexOf("\t", start);
            // If the key appears without a following tab and at index 0, neither branch runs and
            // the result is empty.
            if (start >= 0 && endTabIndex > 0)
            {
                // Split('=')[1] keeps only the text up to a second '=' and throws when the field
                // has no '='.
                result = content.Substring(start, content.IndexOf('\t', start) - start).Split('=')[1];
            }
            else if(start > 0 && endTabIndex <0)
            {
                result = content.Substring(start);
                // Skips the key plus one character, assumed to be '='.
                result = result.Substring(key.Length+1);
            }

            return result;
        }

        /// <summary>
        /// Quotes each key for an SQL IN list, e.g. a, b becomes 'a','b'; an empty list gives an
        /// empty string. Quotes inside a key are not escaped.
        /// </summary>
        public static string UnionString(List<string> keys)
        {
            StringBuilder strKeys = new StringBuilder();
            foreach (string key in keys)
            {
                strKeys.Append(string.Format("'{0}',", key));
            }
            string result = strKeys.ToString();

            if(!string.IsNullOrEmpty(result))
            {
                // Drops the trailing comma left by the loop.
                result = result.Substring(0, result.Length - 1);
            }
            return result;
        }
    }

   
}
