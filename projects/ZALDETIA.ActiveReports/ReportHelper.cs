using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.ActiveReports
{
    public static class ReportHelper
    {
        /// <summary>
        /// The report of XMLDefinition over the data file at Path, with its subreports from
        /// AllActiveReports when LoadSubReports, run for at most TimeoutSeconds (see RunReport).
        /// </summary>
        public static ActiveReportWrapper GenerateReport(string Path, bool LoadSubReports, string XMLDefinition, string RecordSetPattern, ActiveReportList AllActiveReports,
            bool InBackground, ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, int? TimeoutSeconds)
        {
            ActiveReportWrapper oReport = new ActiveReportWrapper(LayoutType, ScriptReferences, XMLDefinition, RecordSetPattern, Path);
            if (LoadSubReports && AllActiveReports != null)
            {
                oReport.LoadSubReports(AllActiveReports);
            }
            oReport.RunReport(TimeoutSeconds, InBackground);
            return oReport;
        }

        /// <summary>Disposes the report, if any, and clears the reference.</summary>
        public static void DisposeReport(ref ActiveReportWrapper Report)
        {
            if (Report != null)
            {
                Report.Dispose();
                Report = null;
            }
        }

        public static void DisplayTimeoutMessageBox(string Message)
        {
            ZALDETIABox.Show(Message, "Report");
        }
    }
}
