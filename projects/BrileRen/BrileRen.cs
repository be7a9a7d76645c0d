/*
 * Exports the current quote to an XML file the user picks, then tags it with a Manufacturer
 * element. The quote is packaged by ElnoDex at the chosen path; that file is reloaded, edited and
 * saved over itself. Quote and AppObject must be set before RunIntegration is called.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Forms;

using WeltaRia;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;

using AlveVio.InvoiceCreator;

namespace BrileRen
{
    #region Class BrileRen

    public class BrileRen:IOrderIntegration
    {

        public clsQuotation Quote { get; set; }

        public clsApplicationObject AppObject { get; set; }

        public bool RunIntegration(object parameters, out string errorMessage)
        {
            bool success = true;
            try
            {
                ElnoDex invoiceCreator = new ElnoDex();

                SaveFileDialog sfdExport = new SaveFileDialog();
                sfdExport.Filter = "Extensible Markup Language file(*.xml)|*.xml";
                sfdExport.FileName = string.Format("AlveVio_{0}.xml", Quote.QuoteNumber);
                // Cancelling returns false with "Export Cancelled", and nothing is packaged.
                if (sfdExport.ShowDialog() == DialogResult.OK)
                {
                    string fullPath = sfdExport.FileName;                    

                    invoiceCreator.PackageQuote(fullPath, Quote, AppObject.User, AppObject.DataAccess, AppObject.AppConfig);

                    // Mark the order as coming from AlveVio
                    XmlDocument xmlDoc = new XmlDocument();

                    xmlDoc.Load(fullPath);

                    // This matches only a document element named Order; with any other root no
                    // Manufacturer is added, but the file is still re-saved.
                    XmlNode root = xmlDoc.SelectSingleNode("Order");
                    XmlNode cultureNode = root != null ? root.SelectSingleNode("CultureInfo") : null;

                    if (root != null)
                    {
                        XmlNode manufacturer = xmlDoc.CreateNode(XmlNodeType.Element, "Manufacturer", null);
                        manufacturer.InnerText = "AlveVio";

                        // If CultureInfo is absent, cultureNode is null and InsertBefore appends
                        // Manufacturer as the last child.
                        root.InsertBefore(manufacturer, cultureNode);
                    }

                    xmlDoc.Save(fullPath);
                    
                    errorMessage = string.Empty;
                }
                else
                {
                    success = false;
                    errorMessage = "Export Cancelled";
                }

            }
            catch (Exception ex)
            {
                // Any exception from the dialog, packaging, load or save ends here, giving false
                // and the exception text.
                errorMessage = ex.Message;
                success = false;
            }
            return success;
        }
    }
    #endregion
}
