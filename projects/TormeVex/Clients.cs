using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Clients
    {
        /// <summary>The client's extra fields 1 to 25 (index 0 to 24).</summary>
        public string[] ExtraFields { get; set; } = new string[25];

        /// <summary>
        /// Appends the search's conditions to the WHERE text: each field compared with its text
        /// (LIKE when the text has a wildcard), joined with AND; bracketed opens a bracket before
        /// the first and closes it after the last, and is cleared once opened. With searchShipAddresses
        /// a field also matches the ship addresses of the same name.
        /// </summary>
        public static void GetWhereCondition(ref string where, NameValue.SqlSearchList searchFields, ref bool bracketed, bool searchShipAddresses, DataProviderType provider)
        {
            List<string> conditions = new List<string>();
            foreach (NameValue.SqlSearch search in searchFields)
            {
                string text = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(search.Search);
                string op = SQLHelper.NeedsLikeClause(text) ? " LIKE '" : " = '";
                string condition = "Clients." + search.FieldName + op + text + "'";
                if (searchShipAddresses)
                    condition = "(" + condition + " OR ClientsShipAddresses." + search.FieldName + op + text + "')";
                conditions.Add(condition);
            }
            if (conditions.Count == 0)
                return;
            string joined = string.Join(" AND ", conditions);
            if (bracketed)
            {
                joined = "(" + joined + ") ";
                bracketed = false;
            }
            where += (where.Trim().Length > 0 && !where.TrimEnd().EndsWith("WHERE", StringComparison.OrdinalIgnoreCase) ? " AND " : " ") + joined + " ";
        }

        public Guid ClientID { get; set; }
        public bool TaxExempt { get; set; }
        public Guid DefaultSalesRep { get; set; }
        public string ClientName { get; set; }
        public string BillName { get; set; }
        public string BillAddress1 { get; set; }
        public string BillAddress2 { get; set; }
        public string BillAddress3 { get; set; }
        public string BillCity { get; set; }
        public string BillCounty { get; set; }
        public string BillCountry { get; set; }
        public string BillState { get; set; }
        public string BillZip { get; set; }
        public string BillPhone { get; set; }
        public string BillMobilePhone { get; set; }
        public string BillFax { get; set; }
        public string Tax1 { get; set; }
        public string Tax2 { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public string IntegrationID3 { get; set; }
        public string ExtraData { get; set; }
        public string Comment { get; set; }
        public string ClientTerms { get; set; }
        public bool CreditHold { get; set; }
        public double CreditLimit { get; set; }
        public bool HasCreditLimit { get; set; }
        public int ProductionPriority { get; set; }
        public string Email { get; set; }
        public double QuoteClientMarkupSetupCharge { get; set; }
        public CurrencyCodeTypes CurrencyCode { get; set; }
        public int Status { get; set; }

    }
}
