using System;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Printing;

using TormeVex;
using ReportingShared;

namespace ZALDETIA.SchedulerNET
{
	public class ViewReportingLogic
	{
		#region Global Class Variables
		private System.Collections.Generic.List<string> m_sDataSourcePaths;
		private IActiveReport m_oCurrentReport;
		private PrinterSettings m_oPrinterSettings;
		private int m_iPrintNumber;
		private int m_iViewNumber;
		private SchedulerConfiguration m_oSchedulerConfiguration;
		private bool m_PrintClicked;
		private BaseDataAccess m_oDataAccess;
		private DialogResult m_eDialogResult;
		public event OnViewReportingLogicGetPathFile ViewReportingLogicGetPathFile;
		private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
		public bool RunPrintInBackground { get; set; }
		public bool IsPrintedFromSchedules { get; set; }
		#endregion

		#region Constructor
		public ViewReportingLogic(BaseDataAccess dataAccess, SchedulerConfiguration schedConfig)
		{
			m_oDataAccess = dataAccess;
			m_oSchedulerConfiguration = schedConfig;
			m_iPrintNumber = -1;
			m_iViewNumber = -1;
			m_sDataSourcePaths = new System.Collections.Generic.List<string>();
			IsPrintedFromSchedules = false;
			RunPrintInBackground = false;
		}
		//Added because we needed to access the Application Object for information like PrintJobID.
		//The Constructor is overloaded to let it set an optional private variable.
		public ViewReportingLogic(BaseDataAccess dataAccess, SchedulerConfiguration schedConfig, ZALDETIA.ApplicationObject.clsApplicationObject appObject) : this(dataAccess, schedConfig)
		{
			m_oAppObject = appObject;
		}
		#endregion

		#region "Events"
		/// <summary>
		/// Returns an empty string when no handler is attached, which callers treat as "no
		/// records".
		/// </summary>
		private string OnViewReportingLogicGetPathFile(int Type, IActiveReport oIActiveReport)
		{
			if (ViewReportingLogicGetPathFile != null)
			{
				return ViewReportingLogicGetPathFile(Type, oIActiveReport);
			}
			return string.Empty;
		}
		#endregion

		#region Private Functions
		//<summary>This gets the count total, offset by 1.</summary>
		private int GetCurrentPrintNumber()
		{
			// The print threads started in PrintReportsWithoutCreatingDataWithDataSourcePath each
			// take the next index through this method, so the increment and the read must happen
			// under one lock or two threads could print the same file.
			lock (this)
			{
				//This way it doesn't print the first one twice.
				m_iPrintNumber++;
				// m_iPrintNumber starts at -1, so the first call returns 0; the modulo makes later
				// calls wrap around the list, e.g. with 3 paths the calls return 0, 1, 2, 0. An
				// empty list makes this throw DivideByZeroException.
				return m_iPrintNumber % m_sDataSourcePaths.Count;
			}
		}

		private int GetCurrentViewNumber()
		{
			lock (this)
			{
				//This way it doesn't print the first one twice.
				m_iViewNumber++;
				// Same rule as the print counter, kept separately, so viewing and printing each go
				// through the paths from index 0 on their own. Throws when no path has been added.
				return m_iViewNumber % m_sDataSourcePaths.Count;
			}
		}
		#endregion

		#region Public Functions
		public void AddDataSourcePath(string sourcePath)
		{
			//This check is in here because it can't add the full Data Source File twice
			//so there's no reason to add it the second time.  If it doesn't Collect a new
			//name for the Data Source file then there's no reason to have it loaded twice.
			if (!m_sDataSourcePaths.Contains(sourcePath))
			{
				m_sDataSourcePaths.Add(sourcePath);
			}
		}

		public void DeleteDataSourceFiles()
		{
			string url;
			for (int i = 0; i < m_sDataSourcePaths.Count; i++)
			{
				url = Convert.ToString(m_sDataSourcePaths[i]);
				if (File.Exists(url))
				{
					File.Delete(url);
				}
			}
		}

		public void ViewReportWithoutCreatingData( object Report)
		{
			IActiveReport report = (IActiveReport)Report;
			ReportViewer viewer = null;
			bool isSucessfulExecution = false;
			using (new ZALDETIA.View.ViewPerformanceTimer("ViewReportWithoutCreatingData", "Viewed report " + report.Name))
			{
				// An empty file name is filled from the event only for SchedulerActiveReport;
				// other report types go straight to the empty check.
				if (report.DataSourceFileName.Length == 0)
				{
					SchedulerActiveReport oReport = null;
					if (Report is SchedulerActiveReport )
					{
						oReport = (SchedulerActiveReport)Report;
					}

					if (oReport != null)
					{
						string sFilePath = OnViewReportingLogicGetPathFile((int) oReport.ReportType, report);
						report.DataSourceFileName = sFilePath;
					}
				}

				if (report.DataSourceFileName.Length == 0)
				{
					ZALDETIABox.Show("No Record(s) found", "Warning", MessageBoxButtons.OK);
					return;
				}

				viewer = new ReportViewer();
				viewer.Initialize(m_oDataAccess);
				isSucessfulExecution = viewer.DisplayReport(report.DataSourceFileName, report.Name, report.Definition, report.RecordSetPattern, new System.Collections.ArrayList(), report.LayoutType, report.ScriptReferences);

			}
			if (isSucessfulExecution)
			{
				viewer.ShowDialog();
				//This is used by Scheduler Manager Attachment Handling
				m_PrintClicked = viewer.PrintClicked;
			}
			viewer.Dispose();
			// Added even when the viewer failed, so DeleteDataSourceFiles later removes it;
			// duplicates are skipped by AddDataSourcePath.
			AddDataSourcePath(report.DataSourceFileName);
		}

		public void ViewReportWithoutCreatingDataWithDataSourcePath(IActiveReport rpt)
		{
			bool isSucessfulExecution = false;
			ReportViewer viewer = null;
			using (new ZALDETIA.View.ViewPerformanceTimer("ViewReportWithoutCreatingDataWithDataSourcePath", "Viewed report " + rpt.Name))
			{
				viewer = new ReportViewer();
				viewer.Initialize(m_oDataAccess);
				isSucessfulExecution = viewer.DisplayReport(Convert.ToString(m_sDataSourcePaths[GetCurrentViewNumber()]), rpt.Name, rpt.Definition, rpt.RecordSetPattern, new System.Collections.ArrayList(), rpt.LayoutType, rpt.ScriptReferences);
			}
			if (isSucessfulExecution)
			{
				viewer.ShowDialog();
				//This is used by Scheduler Manager Attachment Handling.
				m_PrintClicked = viewer.PrintClicked;
			}
			viewer.Dispose();
		}

		public string PrintReportsWithoutCreatingDataWithDataSourcePath(System.Collections.ArrayList Reports)
		{
			string strReturnValue = string.Empty;
			string defaultPrinter = MyUtilities.GetDefaultPrinter();

			foreach (IActiveReport report in Reports)
			{
				using (new ZALDETIA.View.ViewPerformanceTimer("PrintReportsWithoutCreatingDataWithDataSourcePath", "Printed Report " + report.Name))
				{
					m_oCurrentReport = report;

					//defaulted to OK to continue with the reports in case one of the reports doesn't have a default printer setup.
					DialogResult drReportResult = DialogResult.OK;

					//Are we using the default server printer when we have no printer info?
					bool hasDefaultPrinter = m_oCurrentReport.DefaultPrinter && defaultPrinter.Length == 0;

					//Do we have a valid printer name?
					bool noValidPrinter = !m_oCurrentReport.DefaultPrinter && !MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName);

					//Do we need to open FormReportSettingsNotView?
					if (hasDefaultPrinter | noValidPrinter)
					{
						// Interactively the user can pick a printer; in the background there is
						// nobody to ask, so the method throws and the remaining reports in the
						// list are not printed.
						if (!RunPrintInBackground)
						{
							FormReportSettingsNotView oFormReportSettingsNotView = new FormReportSettingsNotView(m_oSchedulerConfiguration, m_oCurrentReport);

							//Open FormReportSettingsNotView.Form.
							drReportResult = oFormReportSettingsNotView.ShowDialog();
							//Update the report settings if the user pressed the "OK" button.
							m_oCurrentReport.DefaultPrinter = oFormReportSettingsNotView.IActiveReport.DefaultPrinter;
							// Copied back whatever the dialog result was; only drReportResult
							// decides below whether anything prints.
							m_oCurrentReport.PrinterName = oFormReportSettingsNotView.IActiveReport.PrinterName;
							m_oCurrentReport.QuantityToPrint = oFormReportSettingsNotView.IActiveReport.QuantityToPrint;

							oFormReportSettingsNotView.Dispose();
							oFormReportSettingsNotView.Close();
							oFormReportSettingsNotView = null;
						}
						else
						{
							// {2} is filled by the first Format call; for the invalid-printer case
							// it inserts another {0}, which the second Format call then fills with
							// the printer name.
							string errorMessage = "There {0} {1} available for the '" + report.Name + "' report.{2}";

							//Show which type of error we got.
							if (hasDefaultPrinter)
							{
								errorMessage = string.Format(errorMessage, "is", "no default printer", " Setup a default server printer.");
							}
							else
							{
								errorMessage = string.Format(errorMessage, "are", "no valid printers", " Report's Printer: {0}");
								errorMessage = string.Format(errorMessage, m_oCurrentReport.PrinterName);
							}
							//Throw an error.
							throw new Exception(errorMessage);
						}
					}

					//Use the default printer if all else fails.
					if (m_oCurrentReport.DefaultPrinter)
					{
						m_oCurrentReport.PrinterName = defaultPrinter;
					}


					// This check runs for every report not cancelled in the settings dialog,
					// including ones set to use the default printer, so a printer name missing
					// from the back-end list stops the whole batch with an exception.
					if (drReportResult == DialogResult.OK && !MyUtilities.GetAvailableBackEndPrinters().Contains(m_oCurrentReport.PrinterName))
					{
						//This is not an issue with the default printer since it could not be out of service.
						//This is an issue with how the printer was setup in the report.
						throw new Exception(string.Format("The printer for report: {0} is setup as {1}.  This printer cannot be used when printing from the server. Please update the printer for {0}.", m_oCurrentReport.Name, m_oCurrentReport.PrinterName));
					}

					//Set the result to the return value.
					m_eDialogResult = drReportResult;

					//Print the report.
					if (drReportResult == DialogResult.OK)
					{
						//Get the printer settings
						m_oPrinterSettings = new PrinterSettings();
						m_oPrinterSettings.PrinterName = m_oCurrentReport.PrinterName;
						m_oPrinterSettings.Copies = (short)report.QuantityToPrint;

						// One thread is started per stored path, each given this report and its
						// printer settings, so replacing those fields for the next report does not
						// affect threads still running.
						IActiveReport oThreadReport = m_oCurrentReport;
						PrinterSettings oThreadPrinterSettings = m_oPrinterSettings;
						for (int i = 0; i < m_sDataSourcePaths.Count; i++)
						{
							//Set up the thread
							System.Threading.Thread printThread = new System.Threading.Thread(() => PrintReportWithoutCreatingDataThreadWithDataSourcePath(oThreadReport, oThreadPrinterSettings));
							if (RunPrintInBackground)
							{
								printThread.Start();
							}
							else
							{
								//To allow the thread to show an error pop up
								ASITBox.Show(printThread, "Printing " + report.Name, "Paradigm Nexus");
							}

							//Create message to print to the scheduled report.
							strReturnValue = string.Format("Copies 1-{0} of {1} have been printed to {2}.", m_oPrinterSettings.Copies, report.Name, m_oPrinterSettings.PrinterName);
						}
					}
				}
			}
			return strReturnValue;
		}

		public void PrintReportsWithoutCreatingData(System.Collections.ArrayList Reports)
		{
			string defaultPrinter = MyUtilities.GetDefaultPrinter();
			//This will tell if report have data because the printing is now "put on hold" until after the OK is clicked in the notview.
			//oDialogResult is already being used, so that can't be used in this case.
			bool blnRecordsFound = false;
			PaperSize oPageSize = null;
			PaperSource oPageSource = null;
			string strDataSourcePath = string.Empty;
			DialogResult drReportResult = DialogResult.OK;
			System.Threading.Thread oLastPrintThread = null;

			foreach (IActiveReport report in Reports)
			{
				using (new ZALDETIA.View.ViewPerformanceTimer("PrintReportsWithoutCreatingData", "Printed report" + (report?.Name)))
				{
					bool blnUseLandscape = false;
					SchedulerActiveReport oSchedulerActiveReport = null;
					if (report is SchedulerActiveReport)
					{ oSchedulerActiveReport = (SchedulerActiveReport)report; }

					// A missing file is treated like no file name: the data source is asked for
					// again through the event. The orientation is taken from the report's page
					// settings on both paths.
					if (report.DataSourceFileName.Length == 0 || !File.Exists(report.DataSourceFileName))
					{

						if (oSchedulerActiveReport != null)
						{
							strDataSourcePath = OnViewReportingLogicGetPathFile((int) oSchedulerActiveReport.ReportType, report);
							report.DataSourceFileName = strDataSourcePath;
						}
					}
					else
					{
						strDataSourcePath = report.DataSourceFileName;
					}
					if (oSchedulerActiveReport != null)
					{
						blnUseLandscape = oSchedulerActiveReport.PageSettings.Orientation == "Landscape";
					}

					// Reports that only save their data files skip printing; setting
					// blnRecordsFound keeps the "No records" warning from showing for them.
					if (oSchedulerActiveReport != null && oSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oSchedulerConfiguration.ReportDataSourcePath) && !string.IsNullOrEmpty(strDataSourcePath))
					{
						string schedName = string.Empty;
						if (IsPrintedFromSchedules)
						{
							schedName = m_oDataAccess.GetScheduleName(oSchedulerActiveReport.ScheduleID);
						}
						ZALDETIA.User.clsUser user = GetUserOrCreateNewUserWithNameAndMachineID();
						ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(oSchedulerActiveReport, m_oSchedulerConfiguration.ReportDataSourcePath, strDataSourcePath, user, m_oDataAccess);
						blnRecordsFound = true;
						continue;
					}

					if (report.DataSourceFileName.Length > 0)
					{
						m_oCurrentReport = report;
						drReportResult = DialogResult.OK;
						// Paper width and height are multiplied by 100 because PaperSize takes
						// hundredths of an inch, e.g. 8.5 x 11 becomes 850 x 1100.
						oPageSize = new PaperSize("PrinterSettings", Convert.ToInt32(((SchedulerActiveReport)m_oCurrentReport).PageSettings.PaperWidth * 100), Convert.ToInt32(((SchedulerActiveReport)m_oCurrentReport).PageSettings.PaperHeight * 100));
						oPageSource = new PaperSource();
						oPageSource.SourceName = ((SchedulerActiveReport)m_oCurrentReport).PageSettings.PaperSourceName;
						oPageSource.RawKind = Convert.ToInt32(((SchedulerActiveReport)m_oCurrentReport).PageSettings.PaperSourceKind);
						m_oPrinterSettings = new PrinterSettings();
						if (!m_oCurrentReport.DefaultPrinter && m_oCurrentReport.PrinterName != "")
						{
							m_oPrinterSettings.PrinterName = m_oCurrentReport.PrinterName;
						}

						//Get the rawkind
						if (oPageSource.Kind == PaperSourceKind.Custom)
						{
							oPageSource.RawKind = GetCustomRawKind(oPageSource.SourceName, oPageSource.RawKind);
						}

						oPageSize.RawKind = Convert.ToInt32(((SchedulerActiveReport)m_oCurrentReport).PageSettings.PaperKind);

						FormReportSettingsNotView oFormReportSettingsNotView = null;

						//Do we need to open FormReportSettingsNotView?
						if ((m_oCurrentReport.DefaultPrinter && defaultPrinter.Length == 0) || (!m_oCurrentReport.DefaultPrinter && !MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName)))
						{
							oFormReportSettingsNotView = new FormReportSettingsNotView(m_oSchedulerConfiguration, m_oCurrentReport);
							oFormReportSettingsNotView.PrinterTray = oPageSource;
							//Open FormReportSettingsNotView.Form.
							drReportResult = oFormReportSettingsNotView.ShowDialog();
							//Update the report settings if the user pressed the "OK" button.
							m_oCurrentReport.DefaultPrinter = oFormReportSettingsNotView.IActiveReport.DefaultPrinter;
							m_oCurrentReport.PrinterName = oFormReportSettingsNotView.IActiveReport.PrinterName;
							m_oCurrentReport.QuantityToPrint = oFormReportSettingsNotView.IActiveReport.QuantityToPrint;
						}

						//Use the default printer if all else fails.
						if (m_oCurrentReport.DefaultPrinter)
						{
							m_oCurrentReport.PrinterName = defaultPrinter;
						}

						//Set the result to the return value.
						m_eDialogResult = drReportResult;

						//Print the report.
						if (drReportResult == DialogResult.OK)
						{
							if (m_oCurrentReport.PrinterName != "")
							{
								m_oPrinterSettings.PrinterName = m_oCurrentReport.PrinterName;
							}

							if (oFormReportSettingsNotView != null && oFormReportSettingsNotView.PrinterPaperSize != null)
							{
								m_oPrinterSettings.DefaultPageSettings.PaperSize = oFormReportSettingsNotView.PrinterPaperSize;
								m_oPrinterSettings.DefaultPageSettings.PaperSource = oFormReportSettingsNotView.PrinterTray;
								m_oPrinterSettings.DefaultPageSettings.Landscape = oFormReportSettingsNotView.Landscape;
							}
							else
							{
								m_oPrinterSettings.DefaultPageSettings.PaperSize = oPageSize;
								m_oPrinterSettings.DefaultPageSettings.PaperSource = oPageSource;
								m_oPrinterSettings.DefaultPageSettings.Landscape = blnUseLandscape;
							}

							m_oPrinterSettings.Copies = (short)report.QuantityToPrint;

							//Set up the thread
							IActiveReport oThreadReport = m_oCurrentReport;
							PrinterSettings oThreadPrinterSettings = m_oPrinterSettings;
							System.Threading.Thread printThread = new System.Threading.Thread(() => PrintReportWithoutCreatingDataThread(oThreadReport, oThreadPrinterSettings));
							if (RunPrintInBackground)
							{
								printThread.Start();
								oLastPrintThread = printThread;
							}
							else
							{
								//To allow the thread to show an error pop up
								ASITBox.Show(printThread, "Printing " + report.Name, "Paradigm Nexus");
							}

							blnRecordsFound = true;
						}

						//This is done here and not with the default printer check because this Object
						//can be not set to null by a possible "Cancel" button click event.
						if (oFormReportSettingsNotView != null)
						{
							oFormReportSettingsNotView.Dispose();
							oFormReportSettingsNotView.Close();
							oFormReportSettingsNotView = null;
						}
					}
				}
			}

			// drReportResult holds the result for the last report that had data, so a Cancel
			// there also hides this warning.
			if (!blnRecordsFound && drReportResult != DialogResult.Cancel && !RunPrintInBackground)
			{
				MessageBox.Show("No records were found. It is possible that they were filtered out by the report's view.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}

			if (oLastPrintThread != null)
			{
				oLastPrintThread.Join();
			}

			//Delete the data used for the datasource files.
			if (strDataSourcePath != string.Empty)
			{
				FileInfo oDataSourceFileInfo = new FileInfo(strDataSourcePath);
				if (oDataSourceFileInfo.Exists)
				{
					oDataSourceFileInfo.Delete();
				}
			}
		}

		public DialogResult DialogResult
		{
			get
			{
				return m_eDialogResult;
			}
		}
		#endregion
        private ZALDETIA.User.clsUser GetUserOrCreateNewUserWithNameAndMachineID()
        {
			ZALDETIA.User.clsUser returnValue = null;

			// The app object's user is preferred; a user object with no usable name still counts
			// as having a machine ID. Returns null only when neither source has a user.
			bool user1HasUserName = m_oAppObject != null && m_oAppObject.User != null && !string.IsNullOrWhiteSpace(m_oAppObject.User.UserName);
			bool user1HasMachineID = m_oAppObject != null && m_oAppObject.User != null;
			bool user2HasUserName = m_oDataAccess != null && m_oDataAccess.User != null && !string.IsNullOrWhiteSpace(m_oDataAccess.User.UserName);
			bool user2HasMachineID = m_oDataAccess != null && m_oDataAccess.User != null;

			//if the first user has a UserName and MachineID
			if (user1HasUserName & user1HasMachineID)
			{
				returnValue = m_oAppObject.User;
			}//elif the second user has a UserName and MachineID
			else if (user2HasUserName & user2HasMachineID)
			{
				returnValue = m_oDataAccess.User;
			}//elif either user has a user object which has either UserName or MachineID
			else if (user1HasUserName | user1HasMachineID | user2HasUserName | user2HasMachineID)
			{
				// Mixes fields from both sources, e.g. the name from the data access user and the
				// machine ID from the app object user.
				returnValue = new ZALDETIA.User.clsUser();
				if (user1HasUserName)
				{
					returnValue.UserName = m_oAppObject.User.UserName;
				}
				else if (user2HasUserName)
				{
					returnValue.UserName = m_oDataAccess.User.UserName;
				}

				if (user1HasMachineID)
				{
					returnValue.MachineID = m_oAppObject.User.MachineID;
				}
				else if (user2HasMachineID)
				{
					returnValue.MachineID = m_oDataAccess.User.MachineID;
				}
			}
			return returnValue;
		}

		//<summary>This gets the RawKind of the printer's paper source with the given SourceName.
		//It returns the default rawkind passed in when no paper source with that SourceName is found
		//or the object m_oPrinterSettings is null.
		//</summary>
		private int GetCustomRawKind(string sourceName, int defaultRawKind)
		{
			// Returns the passed-in value when no tray name matches; the first match wins if names
			// repeat.
			if (m_oPrinterSettings != null && m_oPrinterSettings.PaperSources != null)
			{
				foreach (PaperSource paperSource in m_oPrinterSettings.PaperSources)
				{
					if (paperSource.SourceName == sourceName) {return paperSource.RawKind;}
				}
			}
			return defaultRawKind;
		}
		#region Thread Functions
		private void PrintReportWithoutCreatingDataThread(IActiveReport oReport, PrinterSettings oPrinterSettings)
		{
			// In the foreground an empty file name shows a warning, but printing is still
			// attempted afterwards.
			if (oReport.DataSourceFileName.Length == 0 && !RunPrintInBackground)
			{
				ZALDETIABox.Show("No Record(s) found", "Warning", MessageBoxButtons.OK);
			}

			ReportingShared.PrintReport(oReport.DataSourceFileName, oReport.Name, oReport.Definition, oReport.RecordSetPattern, new System.Collections.ArrayList(), oPrinterSettings, RunPrintInBackground, oReport.ReportPrinterSettings, oReport.ReportPageSettings, oReport.LayoutType, oReport.ScriptReferences, m_oDataAccess);

		}

		private void PrintReportWithoutCreatingDataThreadWithDataSourcePath(IActiveReport oReport, PrinterSettings oPrinterSettings)
		{
			//Threaded in the PrintReportsWithoutCreatingDataWithDataSourcePath() function.
			int iCurrentPrintNumber = GetCurrentPrintNumber();

			// The index comes from the shared counter and not from the loop that started the
			// thread, so each thread started for one report gets a different path in the order the
			// threads run, not the order they were created.
			ReportingShared.PrintReport(Convert.ToString(m_sDataSourcePaths[iCurrentPrintNumber]), oReport.Name, oReport.Definition, oReport.RecordSetPattern, new System.Collections.ArrayList(), oPrinterSettings, RunPrintInBackground, oReport.ReportPrinterSettings, oReport.ReportPageSettings, oReport.LayoutType, oReport.ScriptReferences, m_oDataAccess);
		}
		#endregion
		#region Public Properties
		public bool PrintClicked
		{
			get { return m_PrintClicked; }
		}
		#endregion
	}
}
