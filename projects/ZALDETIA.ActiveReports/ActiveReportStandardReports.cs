using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.ActiveReports
{
    /// <summary>The reports the programs print from their own XML files, with built-in layouts.</summary>
    public static class ActiveReportStandardReports
    {
        /// <summary>
        /// The optimized saw cut list: one line per cut part (bar number, profile, bar length,
        /// order, cut length, bin, colour) under the batch name.
        /// </summary>
        public static ActiveReportWrapper GetSturtzSawOptimizedReport(string XMLFileName)
        {
            const string layout =
                "<Report>" +
                "<Section Type=\"PageHeader\"><Label Text=\"Optimized cut list\" /><TextBox DataField=\"//ReportInfo/BatchName\" /></Section>" +
                "<Section Type=\"Detail\">" +
                "<TextBox DataField=\"../../@id\" /><TextBox DataField=\"../../Profile\" /><TextBox DataField=\"../../MaterialLength\" />" +
                "<TextBox DataField=\"OrderNumber\" /><TextBox DataField=\"Length\" /><TextBox DataField=\"BinLocation\" /><TextBox DataField=\"Color\" />" +
                "</Section>" +
                "</Report>";
            return new ActiveReportWrapper(ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>(), layout, "//MaterialCut/CutParts/CutPart", XMLFileName);
        }

        /// <summary>
        /// The purchase order's special-order lines as the purchase order editor (CreatePurchaseOrderXML) writes them (PO/LINES/LINE) for
        /// its RTF export: the PO number over one line per work order (line, sales order, work order,
        /// quantity, customer, instructions).
        /// </summary>
        public static ActiveReportWrapper GetPurchaseReportGrouped(string xmlFile)
        {
            const string layout =
                "<Report>" +
                "<Section Type=\"PageHeader\"><Label Text=\"Purchase order\" /><TextBox DataField=\"//PO/PONUMBER\" /></Section>" +
                "<Section Type=\"Detail\">" +
                "<TextBox DataField=\"ID\" /><TextBox DataField=\"SALESORDERNUMBER\" /><TextBox DataField=\"WORKORDERNUMBER\" />" +
                "<TextBox DataField=\"QUANTITY\" /><TextBox DataField=\"CUSTOMER\" /><TextBox DataField=\"INSTRUCTIONS\" />" +
                "</Section>" +
                "</Report>";
            return new ActiveReportWrapper(ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>(), layout, "//PO/LINES/LINE", xmlFile);
        }
    }
}
