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
    }
}
