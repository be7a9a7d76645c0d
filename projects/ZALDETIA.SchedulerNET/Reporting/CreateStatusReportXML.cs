/*
 * Writes the status report as one XML document into a StringBuilder: a StatusReport root holding
 * the four search dates, then a Client element for each address passed, then an Order element for
 * each row of the result set's first table. Every date passes through Date, whether it is a
 * parameter or a DateTime cell, so all of them share one format and one empty marker. The writer
 * is disposed before the builder is returned.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Xml;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A client's name and address, as the status report prints it.</summary>
    public class ClientAddress
    {
        public Guid ClientID { get; set; }
        public string IntegrationID { get; set; } = string.Empty;
        public string ClientName { get; set; } = string.Empty;
        public string Address1 { get; set; } = string.Empty;
        public string Address2 { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string State { get; set; } = string.Empty;
        public string ZipCode { get; set; } = string.Empty;
        public string Phone { get; set; } = string.Empty;
    }

    /// <summary>
    /// The XML the status report prints: the search's date ranges, the chosen clients' addresses and
    /// one Order element per result row (the columns FormStatusReport lists, the description unzipped).
    /// A range whose dates are DateTime.MinValue was not searched on and is written empty.
    /// </summary>
    public class CreateStatusReportXML
    {
        /// <summary>
        /// Needs a non-null client list and a data set with at least one table; tables after the
        /// first are not read.
        /// </summary>
        public StringBuilder GetXML(DataSet Results, DateTime OrderDateStart, DateTime OrderDateEnd, DateTime CreationStart, DateTime CreationEnd, List<ClientAddress> Clients)
        {
            StringBuilder output = new StringBuilder();
            // Leaving the using block flushes and closes the writer, so the builder holds the
            // whole document, end tags included, only after that point.
            using (XmlWriter writer = XmlWriter.Create(output, XmlSettingHelper.GetSettings()))
            {
                writer.WriteStartElement("StatusReport");
                // Creation dates come before order dates in the output, whatever the parameter
                // order.
                writer.WriteElementString("CreationDateStart", Date(CreationStart));
                writer.WriteElementString("CreationDateEnd", Date(CreationEnd));
                writer.WriteElementString("OrderDateStart", Date(OrderDateStart));
                writer.WriteElementString("OrderDateEnd", Date(OrderDateEnd));
                foreach (ClientAddress client in Clients)
                {
                    writer.WriteStartElement("Client");
                    writer.WriteElementString("IntegrationID", client.IntegrationID);
                    writer.WriteElementString("ClientName", client.ClientName);
                    writer.WriteElementString("Address1", client.Address1);
                    writer.WriteElementString("Address2", client.Address2);
                    writer.WriteElementString("City", client.City);
                    writer.WriteElementString("State", client.State);
                    writer.WriteElementString("ZipCode", client.ZipCode);
                    writer.WriteElementString("Phone", client.Phone);
                    writer.WriteEndElement();
                }
                foreach (DataRow row in Results.Tables[0].Rows)
                {
                    writer.WriteStartElement("Order");
                    foreach (DataColumn column in row.Table.Columns)
                    {
                        // A DBNull cell in any other column becomes an empty element, since
                        // Convert.ToString gives an empty string for DBNull.
                        object value = row[column];
                        // The compressed description is written under the name Description, not
                        // DescriptionComp, and a null cell gives an empty element.
                        if (column.ColumnName == "DescriptionComp")
                            writer.WriteElementString("Description", value == DBNull.Value ? string.Empty : Zip.UnZipData((byte[])value));
                        else
                            writer.WriteElementString(column.ColumnName, value is DateTime ? Date((DateTime)value) : Convert.ToString(value));
                    }
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return output;
        }

        private static string Date(DateTime Value)
        {
            // MinValue becomes an empty string; any other date is formatted in the current
            // culture's short date pattern, without its time.
            return Value == DateTime.MinValue ? string.Empty : Value.ToShortDateString();
        }
    }
}
