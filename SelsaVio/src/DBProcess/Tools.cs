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
            // The key is found only as a whole field name: at the start or after a tab, followed by
            // '='. The position in "\t" + content is the field's position in content.
            int start = ("\t" + content).IndexOf("\t" + key + "=");
            if(start < 0)
                return string.Empty;

            int endTabIndex = content.IndexOf("\t", start);
            if (start >= 0 && endTabIndex > 0)
            {
                // The value is all that follows the key's '=', up to the tab, '=' signs included.
                result = content.Substring(start, endTabIndex - start).Substring(key.Length + 1);
            }
            else if(start >= 0 && endTabIndex <0)
            {
                result = content.Substring(start);
                // Skips the key and its '='.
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
