/*
 * Handles viewing and printing of scheduler reports. ViewReport and PrintReports first use
 * DataSourceCreator to build an XML data source in a temporary GUID-named file beside the
 * assembly, use it, and delete it. The WithoutCreatingData variants instead use a path set earlier
 * through DataSourcePath. Printing runs a parameterless thread method passed to ASITBox.Show, so
 * the report and printer settings reach it through the CurrentReport and PrinterSetting fields,
 * which are assigned before each thread is created. Reports flagged to generate only a data source
 * are saved to the configured folder instead of printed.
 */
using System;
using System.Collections;
using System.IO;
using System.Threading;
using System.Drawing.Printing;
using ZALDETIA.SchedulerNET;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.View;
using TormeVex;


namespace ZALDETIA.SchedulerNET
{
	public class ReportingLogic
	{
		private BaseDataAccess m_oDA;
		private WorkOrderList m_oWorkOrders;
		private SchedulerConfiguration m_oConfig;
		private ArrayList m_oAllReports;
		private string m_sDataSourcePath;

		/// <summary>
		/// Handoff fields read by the parameterless thread methods; each print loop assigns them
		/// just before creating a thread.
		/// </summary>
		private SchedulerActiveReport CurrentReport;
		private PrinterSettings PrinterSetting;
        private ZALDETIA.User.clsUser m_oUser;

		/// <summary>
		/// Write-only. The WithoutCreatingData methods read this path and expect an XML data source
		/// to exist there already.
		/// </summary>
		public string DataSourcePath
		{
			set
			{
				this.m_sDataSourcePath = value;
			}
		}

		public  ReportingLogic(BaseDataAccess oDA, WorkOrderList WorkOrders, SchedulerConfiguration oConfig, ArrayList oAllReports, ZALDETIA.User.clsUser user)
		{
			m_oDA = oDA;
			m_oWorkOrders = WorkOrders;
			m_oConfig = oConfig;
			m_oAllReports = oAllReports;
            m_oUser = user;
		}

		public void ViewReportWithoutCreatingData(IActiveReport rpt)
		{
			SchedulerActiveReport oReport = (SchedulerActiveReport)rpt;
			ReportViewer viewer = new ReportViewer();

			if (viewer.DisplayReport(this.m_sDataSourcePath, oReport.Name, oReport.Definition, oReport.RecordSetPattern, this.m_oAllReports, oReport.LayoutType, oReport.ScriptReferences))
			{
				viewer.ShowDialog();
			}
		}

		public void PrintReportsWithoutCreatingData(ArrayList Reports)
		{
			string defaultPrinterName = MyUtilities.GetDefaultPrinter();
            PrinterSettings tmpPrinterSetting;
			foreach(SchedulerActiveReport report in Reports)
			{
				this.CurrentReport = report;

				// A data-source-only report saves the existing XML at DataSourcePath into the
				// configured folder and skips every printer step.
				if (CurrentReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath) )
				{
					ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(CurrentReport, m_oConfig.ReportDataSourcePath, this.m_sDataSourcePath, this.m_oUser, this.m_oDA);
				}
				else
				{
                    DialogResult result = DialogResult.OK;
                    // The settings form appears when the report wants the default printer but none
                    // was found, or names a printer that GetValidPrinter rejects. The user's
                    // choices are copied back onto the report.
                    if ((this.CurrentReport.DefaultPrinter && (defaultPrinterName.Length == 0) ||
                        (this.CurrentReport.DefaultPrinter == false && (false == MyUtilities.GetValidPrinter(this.CurrentReport.PrinterName)))))
                    {
                        FormReportSettingsNotView frmReportSettings = new FormReportSettingsNotView(m_oConfig, this.CurrentReport);
                        result = frmReportSettings.ShowDialog();
                        CurrentReport.DefaultPrinter = frmReportSettings.IActiveReport.DefaultPrinter;
                        CurrentReport.PrinterName = frmReportSettings.IActiveReport.PrinterName;
                        CurrentReport.QuantityToPrint = frmReportSettings.IActiveReport.QuantityToPrint;
                        frmReportSettings.Dispose();
                        frmReportSettings.Close();
                        frmReportSettings = null;
                    }

                    // A report left on the default printer prints to the current default, whatever
                    // printer name it had stored.
                    if (this.CurrentReport.DefaultPrinter)
                    {
                        CurrentReport.PrinterName = defaultPrinterName;
                    }

                    // Cancelling the form skips only this report; the loop continues with the next
                    // one.
                    if (result == DialogResult.OK)
                    {
                        tmpPrinterSetting = new PrinterSettings();

                        tmpPrinterSetting.PrinterName = CurrentReport.PrinterName;
                        tmpPrinterSetting.Copies = (short)CurrentReport.QuantityToPrint;

                        this.PrinterSetting = tmpPrinterSetting;

                        ASITBox.Show(new Thread(new ThreadStart(PrintReportWithoutCreatingDataThread)),"Printing " + report.Name,"Example Company");
					
                    }
				}
			}
		}

		public void PrintReports(ArrayList Reports)
		{
			// One print dialog serves the whole batch, so every report printed here shares the
			// printer and copies chosen in it.
			PrintDialog dialog = new PrintDialog();
			dialog.AllowPrintToFile = false;
			dialog.AllowSelection = false;
			dialog.AllowSomePages = false;
			dialog.PrintToFile = false;
			
			dialog.Document = new PrintDocument();
			// Stays true only if every report is data-source-only. An empty list also leaves it
			// true, so no dialog is shown.
			bool allReportsGenerated = true;
			
			foreach(SchedulerActiveReport report in Reports)
			{
				if (report.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath) )
				{
					// Data-source-only reports are generated here and saved to the configured
					// path. They are skipped by the print loop below.
					string dataSourcePath = CreateXMLFromReport(report);
					ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(report, m_oConfig.ReportDataSourcePath, dataSourcePath, this.m_oUser, this.m_oDA);
					FileInfo finTempXML = new FileInfo(dataSourcePath);
					if (finTempXML.Exists)
					{
						finTempXML.Delete();
					}
				}
				else
				{
					allReportsGenerated = false;
				}
			}
			if (!allReportsGenerated)
			{
				if (Reports.Count>0)
				{
					// The dialog is preset from the first report's printer and quantity.
					// Convert.ToInt16 throws OverflowException for a quantity outside the short
					// range.
					dialog.Document.PrinterSettings.PrinterName = ((SchedulerActiveReport)Reports[0]).PrinterName;
					dialog.Document.PrinterSettings.Copies = System.Convert.ToInt16(((SchedulerActiveReport)Reports[0]).QuantityToPrint);
				}
				if (dialog.ShowDialog() == DialogResult.OK)
				{
					PrinterSetting = dialog.PrinterSettings;
					foreach(SchedulerActiveReport report in Reports)
					{
						CurrentReport = report;
						// This test is the exact negation of the first loop's test, so each report
						// is either saved there or printed here, never both.
						if (!report.GenerateDataSourceOnly || string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath) )
						{
							ASITBox.Show(new Thread(new ThreadStart(this.PrintReportThread)),"Printing " + report.Name, "Example Company");
						}
					}
				}
			}
		}

		public void ViewReport(IActiveReport rpt)
		{
			SchedulerActiveReport oReport = (SchedulerActiveReport)rpt;

			// The temporary file is deleted after the viewer returns, whether or not DisplayReport
			// succeeded.
			string dataSourcePath= CreateXMLFromReport(oReport);
			ReportViewer viewer = new ReportViewer();
			if (viewer.DisplayReport(dataSourcePath, oReport.Name, oReport.Definition, oReport.RecordSetPattern, this.m_oAllReports, oReport.LayoutType, oReport.ScriptReferences))
			{
				viewer.ShowDialog();
			}
			viewer.Dispose();
			FileInfo finTempXML = new FileInfo(dataSourcePath);
			if (finTempXML.Exists)
			{
				finTempXML.Delete();
			}
		}

		/// <summary>
		/// Builds the data source at a new GUID-named path in the assembly's folder, cut at the
		/// last backslash, so repeated reports get separate files. The caller owns the returned
		/// file and must delete it.
		/// </summary>
		private string CreateXMLFromReport(SchedulerActiveReport oReport)
		{
			string location = typeof(ReportingLogic).Assembly.Location;
			string path = location.Substring(0, location.LastIndexOf("\\")) + "\\" + System.Guid.NewGuid().ToString() + ".xml";
			DataDefinition oDefinition = new DataDefinition();
			DataSourceCreator oCreator = new DataSourceCreator(path, oDefinition, this.m_oWorkOrders, this.m_oDA, this.m_oConfig, oReport, this.m_oUser);

			oCreator.GenerateDataSource();
			return path;
		}

		private void PrintReportWithoutCreatingDataThread()
		{
			ReportingShared.PrintReport(this.m_sDataSourcePath, this.CurrentReport.Name, this.CurrentReport.Definition, this.CurrentReport.RecordSetPattern, this.m_oAllReports, this.PrinterSetting, false, this.CurrentReport.ReportPrinterSettings, this.CurrentReport.ReportPageSettings, this.CurrentReport.LayoutType, this.CurrentReport.ScriptReferences, null);
		}

		/// <summary>
		/// Builds its own temporary data source for CurrentReport, prints it with the shared
		/// PrinterSetting, and then deletes the file.
		/// </summary>
		private void PrintReportThread()
		{
			string location = typeof(ReportingLogic).Assembly.Location;
			string path = location.Substring(0, location.LastIndexOf("\\")) + "\\" + System.Guid.NewGuid().ToString() + ".xml";
			this.GetDataSource(path, this.CurrentReport);

			ReportingShared.PrintReport(path, this.CurrentReport.Name, this.CurrentReport.Definition, this.CurrentReport.RecordSetPattern, this.m_oAllReports, this.PrinterSetting, false, this.CurrentReport.ReportPrinterSettings, CurrentReport.ReportPageSettings, this.CurrentReport.LayoutType, this.CurrentReport.ScriptReferences,null);
			FileInfo finTempXML = new FileInfo(path);
			if (finTempXML.Exists)
			{
				if ((this.CurrentReport != null) && this.CurrentReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath) )
				{
					ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(this.CurrentReport, this.m_oConfig.ReportDataSourcePath, path, this.m_oUser, this.m_oDA);
				}
				finTempXML.Delete();
			}
		}

		private void GetDataSource(string Path, SchedulerActiveReport report)
		{
			DataDefinition oDefinition = new DataDefinition();
			DataSourceCreator oCreator = new DataSourceCreator(Path, oDefinition, this.m_oWorkOrders, this.m_oDA, this.m_oConfig, report, this.m_oUser);

			oCreator.GenerateDataSource();
		}
	}
}
