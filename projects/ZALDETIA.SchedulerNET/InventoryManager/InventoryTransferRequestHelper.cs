/*
 * Turns a DataTable of transfer requests into an XML string: one TransferRequest element per row,
 * with one child element per column, all nested under InventoryTransferRequestReport and
 * TransferRequests. A null table or a table with no rows gives null instead of an empty report.
 */
using System;
using System.Text;
using System.Data;
using System.Xml;
using TormeVex;

namespace ZALDETIA.InventoryManager
{
    public static class InventoryTransferRequestHelper
    {
        public static string GenerateReportXml(DataTable dtRequests)
        {
            if(dtRequests!=null && dtRequests.Rows!=null && dtRequests.Rows.Count>0)
            {
                StringBuilder sXML = new StringBuilder();
                XmlWriter oXmlWriter = XmlWriter.Create(sXML, XmlSettingHelper.GetSettings());

                oXmlWriter.WriteStartElement("InventoryTransferRequestReport");
                oXmlWriter.WriteStartElement("TransferRequests");

                foreach (DataRow oRow in dtRequests.Rows)
                {
                    oXmlWriter.WriteStartElement("TransferRequest");
                    foreach (DataColumn oCol in dtRequests.Columns)
                    {
                        oXmlWriter.WriteStartElement(oCol.ColumnName);
                        // A DBNull value still produces an element, just an empty one, so every
                        // row has the same set of child elements.
                        if(oRow[oCol.ColumnName]!=DBNull.Value)
                        {
                            // Values are written as their ToString text, so dates and numbers
                            // follow the current culture.
                            oXmlWriter.WriteString(oRow[oCol.ColumnName].ToString());
                        }
                        oXmlWriter.WriteEndElement();
                    }
                    oXmlWriter.WriteEndElement();
                }

                oXmlWriter.WriteEndElement();
                oXmlWriter.WriteEndElement();
                // The writer is flushed and closed before the StringBuilder is read, so all
                // buffered output is included.
                oXmlWriter.Flush();
                oXmlWriter.Close();

                return sXML.ToString();

            }

            return null;
        }

       
    }
}
