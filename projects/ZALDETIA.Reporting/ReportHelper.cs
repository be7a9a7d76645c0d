using System.Collections.Generic;
using TormeVex;
using ZALDETIA.ActiveReports;

namespace ZALDETIA.Reporting
{
    /// <summary>The files a report is exported to (TalsaVel's PDF export names PDF).</summary>
    public enum ReportExportTypes
    {
        PDF
    }

    public static class ReportHelper
    {
        /// <summary>
        /// The report of XMLDefinition over the data file at Path, with its subreports from
        /// AllActiveReports when LoadSubReports, run for at most TimeoutMilliseconds (see RunReport).
        /// </summary>
        public static ActiveReportWrapper GenerateReport(string Path, bool LoadSubReports, string XMLDefinition, string RecordSetPattern, ActiveReportList AllActiveReports,
            bool InBackground, ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, int? TimeoutMilliseconds)
        {
            ActiveReportWrapper oReport = new ActiveReportWrapper(LayoutType, ScriptReferences, XMLDefinition, RecordSetPattern, Path);
            if (LoadSubReports && AllActiveReports != null)
            {
                oReport.LoadSubReports(AllActiveReports);
            }
            oReport.RunReport(TimeoutMilliseconds, InBackground);
            return oReport;
        }

        /// <summary>
        /// Runs the report as GenerateReport does, on a worker (a failure or the timeout is thrown),
        /// and writes its pages to ExportFileName in the export type.
        /// </summary>
        public static void RunAndExportReport(ReportExportTypes ExportType, string Path, bool LoadSubReports, string XMLDefinition, string RecordSetPattern, ActiveReportList AllActiveReports,
            string ExportFileName, ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, int? TimeoutMilliseconds)
        {
            ActiveReportWrapper oReport = GenerateReport(Path, LoadSubReports, XMLDefinition, RecordSetPattern, AllActiveReports, true, LayoutType, ScriptReferences, TimeoutMilliseconds);
            try
            {
                if (ExportType == ReportExportTypes.PDF)
                    oReport.GetDocument().ExportPDFToFile(ExportFileName);
            }
            finally
            {
                DisposeReport(ref oReport);
            }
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
