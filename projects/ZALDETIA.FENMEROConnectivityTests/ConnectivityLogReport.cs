/*
 * Builds a printable report of connectivity test outcomes with the ReportPrinting builder.
 * MakeDocument first calls CreateDataTables, which splits the tests into a success table and a
 * failure table. It then sets the page margins and shared text styles and lays out one table of
 * all successes. After that, for each failure, it adds a one-row table followed by a table of
 * suggested resolutions looked up by that failure's error code. Test results are copied into rows
 * when MakeDocument runs, so they should be final by then.
 */
using System;
using System.Collections.Generic;
using System.Data;
using ReportPrinting;
using System.Drawing;


namespace ZALDETIA.FENMEROConnectivityTests
{
    internal class ConnectivityLogReport : IReportMaker
    {
        /// <summary>
        /// The test objects handed in by the caller; they are only read here, never changed.
        /// </summary>
        private List<IConnectivityTest> m_olstConnectivityTests;
        private DataTable m_dtSuccess = new DataTable();
        /// <summary>
        /// Besides Test and Result, each row holds the ErrorCode used to look up resolutions and a
        /// RowIndex used to give each failure its own table.
        /// </summary>
        private DataTable m_dtFailure = new DataTable();

        public ConnectivityLogReport(List<IConnectivityTest> connectivityTests)
        {
            m_olstConnectivityTests = connectivityTests;
        }

        void IReportMaker.MakeDocument(ReportDocument reportDocument)
        {
            // The tables must be filled before the Rows.Count checks below decide which sections
            // appear.
            this.CreateDataTables();

            TextStyle.ResetStyles();

            reportDocument.DefaultPageSettings.Margins.Top = 50;
            reportDocument.DefaultPageSettings.Margins.Bottom = 50;
            reportDocument.DefaultPageSettings.Margins.Left = 75;
            reportDocument.DefaultPageSettings.Margins.Right = 75;

            // These assignments change the static TextStyle objects, so they follow the reset call
            // and affect everything this builder adds afterwards.
            TextStyle.Heading1.SizeDelta = 5;
            TextStyle.Heading1.Brush = Brushes.DarkGreen;
            TextStyle.Heading2.SizeDelta = 5;
            TextStyle.Heading2.Brush = Brushes.DarkRed;
            TextStyle.TableHeader.Brush = Brushes.White;
            TextStyle.TableHeader.BackgroundBrush = Brushes.DarkBlue;
            TextStyle.TableRow.BackgroundBrush = Brushes.AntiqueWhite;
            TextStyle.Normal.Size = 12;
            TextStyle.Normal.MarginBottom = 0.2F;
            TextStyle.Normal.MarginTop = 0.1F;

            ReportBuilder reportBuilder = new ReportBuilder(reportDocument);

            reportBuilder.AddPageHeader("Connectivity Tests", string.Empty, "Page %p");


            reportBuilder.StartLinearLayout(Direction.Vertical);
            // When no test succeeded, the whole success section, heading included, is left out.
            if (m_dtSuccess.Rows.Count > 0)
            {
                reportBuilder.AddText("SUCCESSFUL TESTS", ReportPrinting.TextStyle.Heading1);
                reportBuilder.AddTable(m_dtSuccess.DefaultView, true, 100);
                // The AddColumn calls sit right after AddTable so they describe the table just
                // added, using the DataTable column names as sources.
                reportBuilder.AddColumn("Test", "Test", 2, false, true);
                reportBuilder.AddColumn("Result", "Result", 5F, false, true);
            }
            // These three blank lines separate the sections and are added even when one of the
            // sections is empty.
            reportBuilder.AddText("");
            reportBuilder.AddText("");
            reportBuilder.AddText("");
            if (m_dtFailure.Rows.Count > 0)
            {
                reportBuilder.AddText("UNSUCCESSFUL TESTS", ReportPrinting.TextStyle.Heading2);
                for (int i = 0; i < m_dtFailure.Rows.Count; i++)
                {
                    // The RowIndex filter picks exactly one failure row, because RowIndex runs 0,
                    // 1, 2… in insertion order and matches i; with three failures, i = 1 shows the
                    // second one.
                    DataView dv = new DataView(m_dtFailure, "RowIndex=" + i.ToString(), string.Empty, DataViewRowState.CurrentRows);
                    reportBuilder.AddTable(dv, true, 100);
                    reportBuilder.AddColumn("Test", "Test", 2, false, true);
                    reportBuilder.AddColumn("Result", "Result", 4.5F, false, true);
                    reportBuilder.AddColumn("ErrorCode", "Error #", .5f, false, true);

                    // Column 2 is ErrorCode, given the order Test, Result, ErrorCode, RowIndex;
                    // the stored value is a boxed Int32, so the cast unboxes it.
                    var resolutions = FENMEROConnectivityResolutions.GetResolutions((Int32)(m_dtFailure.Rows[i][2]));

                    // An empty list only comes back when the spreadsheet exists but has no sheet
                    // for this code or only blank cells in it; a missing file or a read error
                    // already yields a message entry.
                    if (resolutions.Count == 0)
                    {
                        resolutions.Add("No resolutions exist for this error."); // Never expecting this to happen
                    }

                    // A new one-column table is made for each failure, with one row per resolution
                    // line.
                    DataTable dtResolutions = new DataTable();
                    dtResolutions.Columns.Add("Suggestions", typeof(string));

                    foreach (string res in resolutions)
                    {
                        dtResolutions.Rows.Add(new object[] { res });
                    }

                    DataView dvRes = new DataView(dtResolutions);
                    reportBuilder.AddTable(dvRes, true, 75);
                    reportBuilder.AddColumn("Suggestions", "Suggestions", 100, false, false);

                    reportBuilder.AddText("");
                    reportBuilder.AddText("");
                }
            }
            reportBuilder.FinishLinearLayout();
        }

        private void CreateDataTables()
        {
            m_dtSuccess.Columns.Add("Test", typeof(string));
            m_dtSuccess.Columns.Add("Result", typeof(string));
            m_dtFailure.Columns.Add("Test", typeof(string));
            m_dtFailure.Columns.Add("Result", typeof(string));
            m_dtFailure.Columns.Add("ErrorCode", typeof(Int32));
            m_dtFailure.Columns.Add("RowIndex", typeof(Int32));

            // iRow counts only failures, so RowIndex stays dense from 0: tests that pass, fail,
            // pass, fail give the two failures RowIndex 0 and 1.
            Int32 iRow = 0;
            for (int i = 0; i < m_olstConnectivityTests.Count; i++)
            {
                IConnectivityTest currentTest = m_olstConnectivityTests[i];
                if (currentTest.Success)
                {
                    m_dtSuccess.Rows.Add(new object[] { currentTest.Title, currentTest.ResultMessage });
                }
                else
                {
                    m_dtFailure.Rows.Add(new object[] { currentTest.Title, currentTest.ResultMessage, currentTest.ErrorCode, iRow++ });
                }
            }
        }
    }
}
