// Stand-in for the practice's MUMPS server: the credit-card requests "|GET|CC|<operation>|<key>|<fields>" (fields
// tab-separated) that 001 sends in comm mode. They work on the data the Cache stand-in (stubs/CacheClient) keeps for
// one server/port/namespace, through its MedicsElite procedures and tables, so what is done here shows through SQL
// and the other way round. A D_ operation answers one string: a number >= 1 (the new id or the rows changed), or
// "|ERROR|<text>"; a DT_ operation answers rows of tab-separated fields, the first naming the columns.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using InterSystems.Data.CacheClient;

namespace MumpsStandIn
{
    public static class CreditCard
    {
        // The Cache server, port and namespace whose data this server keeps: cache=<server>:<port>:<namespace>.
        public static string[] Cache = { "127.0.0.1", "1972", "USER" };

        const string Gateway = "MedicsElite.PaymentGateway", Selection = "MedicsElite.PaymentGatewaySelection";
        static readonly string[] MerchantFields = { "MERCHANTID", "REGKEY", "MERCHANTNAME", "MERCHANTADDRESS1",
            "MERCHANTADDRESS2", "MERCHANTCITY", "MERCHANTSTATE", "MERCHANTZIP", "MERCHANTPHONE", "MERCHANTCODE" };
        const string Sales = "SELECT internalId AS ID, entity AS Entity, account AS Acct, paymentDate AS DateOfPost," +
            " paymentAmount AS Amount, effectiveAmount AS EffAmt, transId AS AuthTransNo, cardNo AS CardNo," +
            " cardType AS CardType FROM MedicsElite.CreditCardTransactionQueue WHERE transType = 'S' AND ";

        // text: CC|operation|key|fields
        public static List<byte[]> Answer(string text)
        {
            string[] parts = text.Split(new[] { '|' }, 4);
            if (parts.Length < 4) throw new RequestException("No credit card operation");
            string key = parts[2];
            string[] f = parts[3].Split('\t');
            using (var connection = new CacheConnection(Cache[0], Cache[1], Cache[2], "", ""))
            {
                connection.Open();
                try
                {
                    return Run(connection, parts[1], key, f);
                }
                catch (CacheException ex)
                {
                    if (parts[1].StartsWith("DT_")) throw new RequestException(ex.Message);
                    return Value("|ERROR|" + ex.Message);
                }
            }
        }

        static List<byte[]> Run(CacheConnection connection, string operation, string key, string[] f)
        {
            const CacheDbType Int = CacheDbType.Int, Text = CacheDbType.VarChar, Date = CacheDbType.Date, Money = CacheDbType.Currency;
            switch (operation)
            {
                case "D_ISACCOUNTEXIST":
                    return Count(Procedure(connection, "MedicsElite.Utility_IsAccountExists", "Account", Text, key), "No account " + key);
                case "D_CCADDRECORD":
                    return Output(Procedure(connection, "MedicsElite.CreditCardTransaction_AddRecord", "entity", Int, f[0],
                        "account", Int, f[1], "payDate", Date, f[2], "payAmt", Money, f[3], "authCode", Text, f[4],
                        "transId", Text, f[5], "cardNo", Text, f[6], "cardType", Text, f[7], "saleTime", Text, f[8],
                        "name", Text, f[9], "merCode", Text, f[10], "patient", Int, f[11], "Id", Int, null), "Id");
                case "D_CCPROCESSRECORD":
                    return Count(Procedure(connection, "MedicsElite.CreditCardTransaction_ProcessRecord", "Id", Int, f[0]),
                        "Transaction " + f[0] + " cannot be posted");
                case "D_CCVOID":
                    return Count(Procedure(connection, "MedicsElite.CreditCardTransaction_VoidRecord", "Id", Int, f[0],
                        "voidTime", Text, f[1]), "No sale " + f[0] + " to void");
                case "D_CCREFUND":
                    return Count(Procedure(connection, "MedicsElite.CreditCardTransaction_RefundRecord", "id", Int, f[0],
                        "refundDate", Date, f[1], "refundAmount", Money, f[2], "refundTransId", Text, f[3],
                        "refundTime", Text, f[4]), "Sale " + f[0] + " cannot be refunded by " + f[2]);
                case "DT_CCTRANSQUEUE":
                    return Table(Procedure(connection, "MedicsElite.CreditCardTransactionQueue_ByDate", "startDate", Date, f[0], "endDate", Date, f[1]));
                case "DT_CCTRANSLIST":
                    return Table(Procedure(connection, "MedicsElite.CreditCardTransactionQueue_GetCreditTransByDate", "startDate", Date, f[0], "endDate", Date, f[1]));
                case "DT_CCVOIDABLETRANS":      // date, merchant codes, entity
                    return Table(SaleList(connection, "paymentDate = ?", "", f[1], f[2], f[0]));
                case "DT_CCREFUNDABLETRANS":    // from, to, merchant codes, entity (as the SQL list: to <= date < from)
                    return Table(SaleList(connection, "paymentDate < ? AND paymentDate >= ? AND CAST(effectiveAmount AS NUMERIC) > 0",
                        " ORDER BY paymentDate DESC", f[2], f[3], f[0], f[1]));
                case "D_CCPROCESSINSERT":
                    return Count(Sql(connection, "INSERT INTO " + Gateway + "(" + string.Join(",", MerchantFields) + ") VALUES(" +
                        string.Join(",", MerchantFields.Select(c => "?")) + ")", f.Take(10).ToArray()), "Merchant not added");
                case "D_CCPROCESSUPDATE":
                    return Count(Sql(connection, "UPDATE " + Gateway + " SET " + string.Join("=?,", MerchantFields) + "=? WHERE ID = ?",
                        f.Take(11).ToArray()), "No merchant " + f.Last());
                case "D_CCPROCESSDELETE":
                    return Count(Sql(connection, "DELETE FROM " + Gateway + " WHERE ID = ?", f[0]), "No merchant " + f[0]);
                case "DT_CCPROCESSSETTING":
                    return Table(Sql(connection, "SELECT * FROM " + Gateway));
                case "DT_CCGATEWAYSELECTION":
                    return Table(Sql(connection, "SELECT * FROM " + Selection));
                case "D_CCGWSELINSERT":         // code, user, system, entity, internal id
                    return Output(Procedure(connection, "MedicsElite.PaymentGatewaySelection_UpdateRecord", "MerchantCode", Text, f[0],
                        "UserName", Text, f[1], "SystemId", Text, f[2], "Entity", Int, f[3], "InternalId", Int, f[4]), "InternalId");
                case "D_CCGWSELDELETE":
                    return Count(Sql(connection, "DELETE FROM " + Selection + " WHERE ID = ?", f[0]), "No selection " + f[0]);
                default:
                    throw new RequestException("Unknown credit card operation " + operation);
            }
        }

        // A procedure with its parameters as name, type, value.
        static CacheCommand Procedure(CacheConnection connection, string name, params object[] parameters)
        {
            CacheCommand command = connection.CreateCommand();
            command.CommandText = name;
            command.CommandType = CommandType.StoredProcedure;
            for (int i = 0; i < parameters.Length; i += 3)
            {
                command.Parameters.Add((string)parameters[i], (CacheDbType)parameters[i + 1]).Value = parameters[i + 2];
            }
            return command;
        }

        // SQL with each ? bound to the next value, as text.
        static CacheCommand Sql(CacheConnection connection, string text, params string[] values)
        {
            CacheCommand command = connection.CreateCommand();
            command.CommandText = text;
            foreach (string value in values)
                command.Parameters.Add("", CacheDbType.VarChar).Value = value;
            return command;
        }

        // The sales (not voided) matching the condition, of the comma-separated merchant codes and entity when given.
        static CacheCommand SaleList(CacheConnection connection, string condition, string order, string codes, string entity, params string[] values)
        {
            var all = new List<string>(values);
            if (codes != "")
            {
                string[] list = codes.Split(',');
                condition += " AND merchantCode IN (" + string.Join(",", list.Select(c => "?")) + ")";
                all.AddRange(list);
            }
            if (int.TryParse(entity, out int number) && number > 0)
            {
                condition += " AND entity = CAST(? AS INTEGER)";
                all.Add(entity);
            }
            return Sql(connection, Sales + condition + order, all.ToArray());
        }

        static List<byte[]> Value(string text) => new List<byte[]> { Requests.Ok(text) };

        static List<byte[]> Count(CacheCommand command, string error)
        {
            int rows = command.ExecuteNonQuery();
            return Value(rows > 0 ? rows.ToString() : "|ERROR|" + error);
        }

        // The named parameter as the procedure's last SELECT leaves it.
        static List<byte[]> Output(CacheCommand command, string name)
        {
            command.Parameters[name].Direction = ParameterDirection.InputOutput;
            command.ExecuteNonQuery();
            return Value(Convert.ToString(command.Parameters[name].Value, CultureInfo.InvariantCulture));
        }

        static List<byte[]> Table(CacheCommand command)
        {
            var table = new DataTable();
            new CacheDataAdapter(command).Fill(table);
            var rows = new List<byte[]> { Requests.Ok(string.Join("\t", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName))) };
            foreach (DataRow row in table.Rows)
                rows.Add(Requests.Ok(string.Join("\t", row.ItemArray.Select(Field))));
            return rows;
        }

        static string Field(object value) =>
            value is DateTime date ? date.ToString("yyyy-MM-dd") : Convert.ToString(value, CultureInfo.InvariantCulture);
    }
}
