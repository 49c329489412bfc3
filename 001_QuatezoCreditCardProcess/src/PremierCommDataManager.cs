using System;
using System.Collections.Generic;
using System.Data;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Sends the credit card operations to the practice server through a PremierCommServer. A request is
    /// "|GET|CC|operation|key|parameters" (key "*" when empty, parameters tab-separated); a D_ operation
    /// answers one string, a DT_ operation rows of tab-separated fields, the first row naming the columns.
    /// </summary>
    public static class PremierCommDataManager
    {
        public enum OperationType
        {
            D_ISACCOUNTEXIST,
            D_CCADDRECORD,
            D_CCPROCESSRECORD,
            D_CCVOID,
            D_CCREFUND,
            DT_CCTRANSQUEUE,
            DT_CCTRANSLIST,
            DT_CCVOIDABLETRANS,
            DT_CCREFUNDABLETRANS,
            D_CCPROCESSINSERT,
            D_CCPROCESSUPDATE,
            D_CCPROCESSDELETE,
            DT_CCPROCESSSETTING,
            DT_CCGATEWAYSELECTION,
            D_CCGWSELINSERT,
            D_CCGWSELDELETE
        }

        public static string CommGetDataAsString(OperationType operation, PremierCommServer server, string key, string parameters)
        {
            return server.GetDataString(Request(operation, key, parameters));
        }

        public static DataTable CommGetDataAsDataTable(OperationType operation, PremierCommServer server, string key, string parameters)
        {
            List<string> rows = server.GetDataArray(Request(operation, key, parameters));
            DataTable table = new DataTable(operation.ToString());
            if (rows.Count > 0)
            {
                foreach (string column in rows[0].Split('\t'))
                {
                    table.Columns.Add(column);
                }
                for (int i = 1; i < rows.Count; i++)
                {
                    table.Rows.Add(rows[i].Split('\t'));
                }
            }
            return table;
        }

        public static int CharOccurs(string text, char c)
        {
            int count = 0;
            foreach (char t in text ?? string.Empty)
            {
                if (t == c)
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// The number in the text, or 0 when it is not one.
        /// </summary>
        public static int TryParseToInt(string text)
        {
            int value;
            return int.TryParse(text, out value) ? value : 0;
        }

        private static string Request(OperationType operation, string key, string parameters)
        {
            return "|GET|CC|" + operation + "|" + (String.IsNullOrEmpty(key) ? "*" : key) + "|" + parameters;
        }
    }
}
