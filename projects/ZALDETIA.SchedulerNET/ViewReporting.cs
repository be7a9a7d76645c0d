/*
 * Writes a scheduler view's data to an XML file, then shows or prints reports from that file and
 * deletes it afterwards. GenerateReportXml writes the file, either under a GUID name beside this
 * assembly or, for data-source-only reports with a configured folder, under a descriptive name in
 * that folder. The view and print methods store the file in the shared Path field, the chosen
 * report in CurrentReport or CurrentReportSchedulerActiveReport, and the printer choice in
 * PrinterSetting. The print-thread methods read those fields, so each one must be set before the
 * thread is handed to ASITBox.Show. CleanupFilesAfterRunningReport deletes the file named by Path,
 * or by a given path.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using System.Threading;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;
using ZALDETIA.ActiveReports;
using ZALDETIA.Errorhandler;
using ReportingShared;


namespace ZALDETIA.SchedulerNET
{
	public class ViewReporting
	{
		#region "Variables"

		/// <summary>
		/// When set, GenerateReportXml builds the XML from this batch instead of from the whole
		/// view.
		/// </summary>
		private ViewBatch m_Batch = null;
		BaseDataAccess m_oDA;
		IView m_oView;
		/// <summary>
		/// Passed unchanged to every GenerateReportXml call on a view.
		/// </summary>
		bool m_ViewTagUseColumnName;
		/// <summary>
		/// Set by PrintReport(ActiveReport) and read by PrintReportThread.
		/// </summary>
		private ActiveReport CurrentReport;
		
		
		/// <summary>
		/// Passed as the report list to DisplayReport, PrintReport and LoadSubReports wherever a
		/// subreport list is not loaded from the data access object.
		/// </summary>
		ArrayList AllReports;
		/// <summary>
		/// Set only by the constructor that takes a selection list, and passed to
		/// GetOrdersWithStatus when a view is rebuilt for a report.
		/// </summary>
		List<IViewTag> SelectedItems;
		/// <summary>
		/// File most recently written by GenerateReportXml; the print threads read it, and
		/// CleanupFilesAfterRunningReport("") deletes it and sets it back to null.
		/// </summary>
		private string Path;
		/// <summary>
		/// Built by the print methods just before a print thread is handed off and set back to null
		/// in their finally blocks; PrintReportThreadWithSchedulerActiveReport clones it first.
		/// </summary>
		PrinterSettings PrinterSetting;
		SchedulerConfiguration m_oSchedulerConfiguration = null;
		/// <summary>
		/// When true, PrintReport(SchedulerActiveReport) throws instead of showing dialogs and
		/// prints on the calling thread, and the print thread rethrows errors instead of showing
		/// ErrorHandler.
		/// </summary>
		bool m_InBackground=false;
		public bool InBackground
		{
			get	{return m_InBackground;}
			set {m_InBackground=value;}		
		}		
		private string m_Username = null;

		/// <summary>
		/// Passed to ReportingHelper when data-source info is added; it stays null when the
		/// selection-list constructor is used.
		/// </summary>
		private ZALDETIA.User.clsUser m_oUser = null;

		/// <summary>
		/// The report whose settings GenerateReportXml and
		/// PrintReportThreadWithSchedulerActiveReport read; the Advanced and SchedulerActiveReport
		/// print methods assign it before they generate or print.
		/// </summary>
		public SchedulerActiveReport CurrentReportSchedulerActiveReport { get; set; }
		#endregion
		#region "Constructor"

		/// <summary>
		/// Chains to the full constructor with the Manage view, schedule 0, work center -1, all
		/// statuses, no filtering and no batch.
		/// </summary>
		public ViewReporting(BaseDataAccess oDA, 
							IView oView, 
							bool ViewTagUseColumnName, 
							SchedulerConfiguration oSchedulerConfiguration, 
							ZALDETIA.User.clsUser user) 
			: this(oDA, oView, ScheduleViews.Manage, 0, -1, AssemblyStatus.ALL, false, false, null, null, ViewTagUseColumnName, oSchedulerConfiguration, user)
		{

		}

		/// <summary>
		/// Same defaults as the constructor above, but keeps the given batch so the XML is built
		/// from it.
		/// </summary>
		public ViewReporting(BaseDataAccess oDA, 
							IView oView, 
							ViewBatch Batch, 
							bool ViewTagUseColumnName, 
							SchedulerConfiguration oSchedulerConfiguration,
							ZALDETIA.User.clsUser user) 
			: this(oDA, oView, ScheduleViews.Manage, 0, -1, AssemblyStatus.ALL, false, false, null, Batch, ViewTagUseColumnName, oSchedulerConfiguration, user)
		{

		}
		/// <summary>
		/// Chains to the full constructor with a null batch.
		/// </summary>
		public ViewReporting(BaseDataAccess oDA, 
							IView oView, 
							ScheduleViews scheduleView, 
							int scheduleID, 
							int workCenterID, 
							AssemblyStatus assemblyStatus, 
							bool showAll, 
							bool doFilter, 
							IView viewSelected, 
							bool ViewTagUseColumnName, 
							SchedulerConfiguration oSchedulerConfiguration,
							ZALDETIA.User.clsUser user) 
			: this(oDA, oView, scheduleView, scheduleID, workCenterID, assemblyStatus, showAll, doFilter, viewSelected, null, ViewTagUseColumnName, oSchedulerConfiguration, user)
		{

		}
		/// <summary>
		/// Stores only the data access object, view, batch, column-name flag, configuration and
		/// user; the schedule, work center, status and filter arguments are accepted but not kept
		/// in any field.
		/// </summary>
		public ViewReporting(BaseDataAccess oDA, 
							IView oView, 
							ScheduleViews scheduleView, 
							int scheduleID, 
							int workCenterID, 
							AssemblyStatus assemblyStatus, 
							bool showAll, 
							bool doFilter, 
							IView viewSelected, 
							ViewBatch Batch, 
							bool ViewTagUseColumnName, 
							SchedulerConfiguration oSchedulerConfiguration,
							ZALDETIA.User.clsUser user) 
		{
			m_ViewTagUseColumnName = ViewTagUseColumnName;
			m_oSchedulerConfiguration = oSchedulerConfiguration;

			m_oDA = oDA;
			m_oView = oView;
			m_Batch = Batch;
			// A null user yields an empty user name.
			m_Username = (user == null) ? string.Empty : user.UserName;
			m_oUser = user;
		}
		/// <summary>
		/// Used for view-ID reports over a selection of items; no user object is kept, so m_oUser
		/// stays null.
		/// </summary>
		public ViewReporting(BaseDataAccess oDA, 
							IView oView, 
							List<IViewTag> oSelectedItems, 
							bool ViewTagUseColumnName, 
							SchedulerConfiguration oSchedulerConfiguration, 
							string userName)
		{
			m_ViewTagUseColumnName = ViewTagUseColumnName;
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			SelectedItems = oSelectedItems;
			m_oDA = oDA;
			m_oView = oView;

			m_Batch=null;
		
			m_Username = userName;
		}
		#endregion

		#region "Generate view report xml"
		/// <summary>
		/// Writes the XML for the view given at construction.
		/// </summary>
		private string GenerateReportXml()
		{
			return GenerateReportXml(m_oView);
		}

		/// <summary>
		/// Returns the full path of the file it wrote, so callers can store it in Path and delete
		/// it later.
		/// </summary>
		public string GenerateReportXml(IView view)
		{

			String sTemp = typeof(ViewReporting).Assembly.Location;

            // Default target is the assembly's folder with a fresh GUID name, so concurrent runs
            // never share a file.
            string ss = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sTemp), Guid.NewGuid().ToString() + ".xml");
            string result;
			// The timer covers only building the XML and choosing the file name; the disk write
			// below is outside it.
			using (new ViewPerformanceTimer("GenerateReportXml", "Finished generating report xml", view, null))
			{
				if (m_Batch == null)
				{
					result = view.GenerateReportXml(false, this.m_ViewTagUseColumnName);
				}
				else
				{
					result = view.GenerateReportXml(m_Batch, this.m_ViewTagUseColumnName);
				}

				SchedulerActiveReport currentReportSchedulerActiveReport = this.CurrentReportSchedulerActiveReport;
				// The named data-source file is used only when the current report asks for data
				// source only and a data-source folder is configured; otherwise the GUID file in
				// the assembly folder is kept.
				if (currentReportSchedulerActiveReport != null && (currentReportSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(this.m_oSchedulerConfiguration.ReportDataSourcePath)))
				{
					// Extends the XML text by reference before it is written.
					ReportingHelper.AddDataSourceInfo(ref result, currentReportSchedulerActiveReport, this.m_oUser, this.m_oDA);
					string fileName;
					// A positive schedule ID prefixes the schedule name; the "hh" and "tt" parts
					// give a 12-hour clock with AM or PM, so a 2 PM run shows hour 02 with PM, and
					// the GUID keeps names distinct within one second.
					if (currentReportSchedulerActiveReport.ScheduleID > 0)
					{
						string scheduleName = this.m_oDA.GetScheduleName(currentReportSchedulerActiveReport.ScheduleID);
						fileName = string.Format("{0}_{1}_{2}_{3}.xml", new object[]
						{
							scheduleName,
							currentReportSchedulerActiveReport.Name,
							DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss-tt"),
							Guid.NewGuid()
						});
					}
					else
					{
						fileName = string.Format("{0}_{1}_{2}.xml", currentReportSchedulerActiveReport.Name, DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss-tt"), Guid.NewGuid());
					}
					// Invalid characters are stripped from the folder and the file name separately
					// before they are combined.
					ss = System.IO.Path.Combine(ReportingHelper.RemoveInvalidPathChars(this.m_oSchedulerConfiguration.ReportDataSourcePath), ReportingHelper.RemoveInvalidFileNameChars(fileName));
				}
			}
			// StreamWriter creates or overwrites the file; it stays on disk until a caller deletes
			// it.
			using (StreamWriter streamWriter = new StreamWriter(ss))
			{
				streamWriter.Write(result);
			}
			return ss;
		}
		#endregion


		public void ViewReport(IActiveReport oReport)
		{
			// The cast throws InvalidCastException if the report is not an ActiveReport.
			ActiveReport Report =(ActiveReport) oReport;	
			// Loaded fresh from the data access object and passed in place of AllReports, so this
			// viewer gets every report and subreport.
			ArrayList temp =m_oDA.GetAllActiveReportsIncludingSubReports();
			Path =GenerateReportXml();

			try
			{
				using (ReportViewer oReportViewer = new ReportViewer())
				{
					// The dialog opens only when DisplayReport reports success.
					if (oReportViewer.DisplayReport(Path, Report.Name, Report.Definition, Report.RecordSetPattern, temp, Report.LayoutType, Report.ScriptReferences))
						oReportViewer.ShowDialog();
				}
			}
			finally
			{
				// An empty argument makes the cleanup delete the file named by Path and clear
				// Path.
				CleanupFilesAfterRunningReport("");
			}
		}
		

		/// <summary>
		/// Removes every filter from each field of the given view; the items of the view are left
		/// as they are.
		/// </summary>
		public void ClearFilter(IView oView)
		{
			//Clear filters
			for (int item = 0; item < oView.Fields.Count; item++)
			{
				oView.Fields[item].Filters.Clear();
			}
		}


		/// <summary>
		/// Uses the construction view and AllReports. It does not set
		/// CurrentReportSchedulerActiveReport, so GenerateReportXml's data-source branch follows
		/// whichever report was stored last.
		/// </summary>
		public void AdvancedViewReportWithSchedulerActiveReport(IActiveReport oReport)
		{
			SchedulerActiveReport Report =(SchedulerActiveReport) oReport;	

			Path =GenerateReportXml(m_oView);

			try
			{
				using (ReportViewer oReportViewer = new ReportViewer())
				{
					// The viewer is given the data access object before DisplayReport is called.
					oReportViewer.Initialize(m_oDA);
					if (oReportViewer.DisplayReport(Path, Report.Name, Report.Definition, Report.RecordSetPattern, AllReports, Report.LayoutType, Report.ScriptReferences))
						oReportViewer.ShowDialog();
				}
			}
			finally
			{
				CleanupFilesAfterRunningReport("");
			}
		}

		/// <summary>
		/// View report for ViewID
		/// </summary>
		/// <param name="oReport"></param>
		public void AdvancedViewReportForView(IActiveReport oReport)
		{
            // Stored first because GenerateReportXml reads it to decide where the file goes.
            this.CurrentReportSchedulerActiveReport = (SchedulerActiveReport)oReport;
			IView oView = null;

            // A view ID of 0 means no saved view, so the default manage-orders view is built
            // instead.
            if (this.CurrentReportSchedulerActiveReport.ViewID != 0)
            {
                oView = m_oDA.GetViewByID(this.CurrentReportSchedulerActiveReport.ViewID);
            }
            else
            {
                oView = WorkOrderView.GenerateDefaultViewManageOrders();
            }
			// Items and filter columns are cleared so the view holds only the orders that
			// GetOrdersWithStatus loads for SelectedItems, and it is sorted before the XML is
			// written.
			oView.ViewItems.Clear();
			oView.ClearFilterColumns();
			m_oDA.GetOrdersWithStatus(oView, SelectedItems);
			oView.SortMe();
			Path = GenerateReportXml(oView);

			try
			{
				using (ReportViewer oReportViewer = new ReportViewer())
				{
					oReportViewer.Initialize(m_oDA);
                    if (oReportViewer.DisplayReport(Path, CurrentReportSchedulerActiveReport.Name, CurrentReportSchedulerActiveReport.Definition, CurrentReportSchedulerActiveReport.RecordSetPattern, AllReports, CurrentReportSchedulerActiveReport.LayoutType, CurrentReportSchedulerActiveReport.ScriptReferences))
						oReportViewer.ShowDialog();
				}
			}
			finally
			{
				CleanupFilesAfterRunningReport("");
			}		

		}

		/// <summary>
		/// Print reports for ViewID
		/// </summary>
		/// <param name="Reports"></param>
		public void AdvancedPrintReportsForView(ArrayList Reports)
		{
			String defaultPrinter = MyUtilities.GetDefaultPrinter();
			foreach (SchedulerActiveReport oReport in Reports)
			{
                this.CurrentReportSchedulerActiveReport = (SchedulerActiveReport)oReport;

                // Data-source-only reports just write their XML file to the configured folder and
                // skip printing; Path is not cleaned up for them.
                if (CurrentReportSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(this.m_oSchedulerConfiguration.ReportDataSourcePath))
                {
                    //-------------------------------------------------------------
                    IView oView = this.GetIView();
                    this.Path = this.GenerateReportXml(oView);
                    //-------------------------------------------------------------
                    continue;
                }

				DialogResult result= DialogResult.OK;
				// Since && binds tighter than ||, the settings form opens when the report wants
				// the default printer but none exists, or wants a named printer that is not valid.
				if(CurrentReportSchedulerActiveReport.DefaultPrinter && defaultPrinter.Length==0 || !CurrentReportSchedulerActiveReport.DefaultPrinter && !(MyUtilities.GetValidPrinter(CurrentReportSchedulerActiveReport.PrinterName)))
				{
					using (FormReportSettingsNotView fPrintingOption = new FormReportSettingsNotView(this.m_oSchedulerConfiguration,CurrentReportSchedulerActiveReport))
                    {
                        result = fPrintingOption.ShowDialog();
                        // The form's printer choice and quantity are copied back whatever button
                        // closed it.
                        CurrentReportSchedulerActiveReport.DefaultPrinter=fPrintingOption.IActiveReport.DefaultPrinter;
                        CurrentReportSchedulerActiveReport.PrinterName=fPrintingOption.IActiveReport.PrinterName;  
                        CurrentReportSchedulerActiveReport.QuantityToPrint=fPrintingOption.IActiveReport.QuantityToPrint;
                    }
				}
				// A report set to use the default printer always gets the current default
				// printer's name.
				if(CurrentReportSchedulerActiveReport.DefaultPrinter)
				{
					CurrentReportSchedulerActiveReport.PrinterName = defaultPrinter;
				}
				// Stays OK when no form was shown, so only a cancelled form skips the print.
				if (result == DialogResult.OK)
				{
					PrinterSetting = new PrinterSettings();
					PrinterSetting.PrinterName = CurrentReportSchedulerActiveReport.PrinterName;
					// The cast to short keeps only 16 bits in the default unchecked context, so
					// quantities above 32767 do not carry over intact.
					PrinterSetting.Copies = (short)CurrentReportSchedulerActiveReport.QuantityToPrint;
                    //-------------------------------------------------------------
                    IView oView = this.GetIView();
					Path =GenerateReportXml(oView);
                    //-------------------------------------------------------------
					try
					{
						// The thread reads Path, PrinterSetting and
						// CurrentReportSchedulerActiveReport, which stay set until this call
						// returns.
						ASITBox.Show(new Thread(new ThreadStart(PrintReportThreadWithSchedulerActiveReport)), "Printing " + CurrentReportSchedulerActiveReport.Name, "Paradigm Nexus");
					}
					finally 
					{
						// Both this cleanup and the thread's own cleanup target the same file; a
						// file that is already gone is skipped.
						CleanupFilesAfterRunningReport("");					
						PrinterSetting = null;
					}
				}
			}
		}

        /// <summary>
        /// To remove duplicate logic.
        /// </summary>
        /// <returns></returns>
        private IView GetIView()
        {
            IView oView = null;
            if (CurrentReportSchedulerActiveReport.ViewID != 0)
            {
                oView = m_oDA.GetViewByID(CurrentReportSchedulerActiveReport.ViewID);
            }
            else
            {
                oView = WorkOrderView.GenerateDefaultViewManageOrders();
            }
            oView.ViewItems.Clear();
            oView.ClearFilterColumns();
            m_oDA.GetOrdersWithStatus(oView, SelectedItems);
            oView.SortMe();
            return oView;
        }

		/// <summary>
		/// Writes one XML file from the construction view before the loop and reuses it for every
		/// report; it is generated while CurrentReportSchedulerActiveReport still holds the report
		/// stored before this call.
		/// </summary>
		public void AdvancedPrintReportsWithSchedulerActiveReport(ArrayList Reports)
		{
			
			Path =GenerateReportXml(m_oView);
			
			try
			{
				String defaultPrinter = MyUtilities.GetDefaultPrinter();
				foreach (SchedulerActiveReport oReport in Reports)
				{
                    this.CurrentReportSchedulerActiveReport = oReport;
                    if (CurrentReportSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(this.m_oSchedulerConfiguration.ReportDataSourcePath))
                    {
                        // Data-source-only reports are saved from the shared XML file by the
                        // helper rather than regenerated.
                        ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(this.CurrentReportSchedulerActiveReport, this.m_oSchedulerConfiguration.ReportDataSourcePath, this.Path, this.m_oUser, this.m_oDA);
                        continue;
                    }

					DialogResult result= DialogResult.OK;
					if(CurrentReportSchedulerActiveReport.DefaultPrinter && defaultPrinter.Length==0 || !CurrentReportSchedulerActiveReport.DefaultPrinter && !(MyUtilities.GetValidPrinter(CurrentReportSchedulerActiveReport.PrinterName)))
					{
						using (FormReportSettingsNotView fPrintingOption = new FormReportSettingsNotView(this.m_oSchedulerConfiguration,CurrentReportSchedulerActiveReport))
                        {
                            result = fPrintingOption.ShowDialog();
                            CurrentReportSchedulerActiveReport.DefaultPrinter=fPrintingOption.IActiveReport.DefaultPrinter;
                            CurrentReportSchedulerActiveReport.PrinterName=fPrintingOption.IActiveReport.PrinterName;  
                            CurrentReportSchedulerActiveReport.QuantityToPrint=fPrintingOption.IActiveReport.QuantityToPrint;
                        }
					}
					if(CurrentReportSchedulerActiveReport.DefaultPrinter)
					{
						CurrentReportSchedulerActiveReport.PrinterName = defaultPrinter;
					}
					if (result == DialogResult.OK)
					{
						PrinterSetting = new PrinterSettings();
						if(CurrentReportSchedulerActiveReport.DefaultPrinter)
						{
							CurrentReportSchedulerActiveReport.PrinterName = defaultPrinter;
						}
						PrinterSetting.PrinterName = CurrentReportSchedulerActiveReport.PrinterName;
						PrinterSetting.Copies = (short)CurrentReportSchedulerActiveReport.QuantityToPrint;
						// The print routine deletes the file it prints from, so each print gets its
						// own copy of the shared XML.
						string sharedPath = Path;
						// The copy gets a new GUID name in the shared file's folder.
						Path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sharedPath), Guid.NewGuid().ToString() + ".xml");
						File.Copy(sharedPath, Path);
						try
						{
							ASITBox.Show(new Thread(new ThreadStart(PrintReportThreadWithSchedulerActiveReport)), "Printing " + CurrentReportSchedulerActiveReport.Name, "Paradigm Nexus");
						}
						finally
						{
							// Path is restored so the next report copies from the shared file and
							// the outer finally deletes it; the print thread deletes the copy
							// itself.
							Path = sharedPath;
						}
					}							
				}
			}
			finally
			{
				// Runs once after all reports, removing the shared XML file.
				CleanupFilesAfterRunningReport("");					
				PrinterSetting = null;
			}
		}

		/// <summary>
		/// Returns a "Copies 1-n of ... have been printed to ..." message only on the named-printer
		/// path; it returns an empty string for data-source-only reports, for the print-dialog path
		/// and when the settings form is cancelled.
		/// </summary>
		public string PrintReport(SchedulerActiveReport Report)
		{
            DialogResult dialogResult = DialogResult.OK;
            FormReportSettingsNotView frmReportPrintingOption = null;
            string printReportResults = string.Empty;
            try
            {
                
			    String defaultPrinter =MyUtilities.GetDefaultPrinter();
                this.CurrentReportSchedulerActiveReport=Report;


			    if (this.CurrentReportSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(this.m_oSchedulerConfiguration.ReportDataSourcePath))
			    {
                    // For data-source-only reports the XML file is written and nothing is printed;
                    // this branch does not clean the file up.
                    Path = GenerateReportXml();
			    }
			    else
			    {


				    // PaperSize takes hundredths of an inch, so a paper width of 8.5 becomes 850;
				    // Convert.ToInt32 rounds to the nearest integer.
				    PaperSize pageSize = new PaperSize( "PrinterSettings",
					    Convert.ToInt32 ( CurrentReportSchedulerActiveReport.PageSettings.PaperWidth * 100 ),
					    Convert.ToInt32 ( CurrentReportSchedulerActiveReport.PageSettings.PaperHeight * 100) );
				    pageSize.RawKind = Convert.ToInt32(CurrentReportSchedulerActiveReport.PageSettings.PaperKind);

				    PaperSource pagebin = new PaperSource();
				    pagebin.SourceName = CurrentReportSchedulerActiveReport.PageSettings.PaperSourceName;
				    pagebin.RawKind = Convert.ToInt32(this.CurrentReportSchedulerActiveReport.PageSettings.PaperSourceKind);

				    
				    // Must exist before GetCustomRawKind below, which searches this object's paper
				    // sources; until a name is set they belong to the default printer.
				    PrinterSetting = new PrinterSettings();

				    // A custom tray is matched by name among the printer's trays; with no match
				    // the report's raw kind stays.
				    if (pagebin.Kind == PaperSourceKind.Custom)
				    {
					    pagebin.RawKind = this.GetCustomRawKind(pagebin.SourceName, pagebin.RawKind);
				    }

				    if (CurrentReportSchedulerActiveReport.DefaultPrinter && defaultPrinter.Length == 0 || !(CurrentReportSchedulerActiveReport.DefaultPrinter) && !(MyUtilities.GetValidPrinter(CurrentReportSchedulerActiveReport.PrinterName)))
				    {
					    // Only an interactive run may show the settings form; a background run
					    // reports the problem as an exception.
					    if (this.m_InBackground == false)
						{
							frmReportPrintingOption = new FormReportSettingsNotView(m_oSchedulerConfiguration, Report);

							frmReportPrintingOption.PrinterTray = pagebin;

							dialogResult = frmReportPrintingOption.ShowDialog();
							Report.DefaultPrinter=frmReportPrintingOption.IActiveReport.DefaultPrinter;
							Report.PrinterName=frmReportPrintingOption.IActiveReport.PrinterName;  
							Report.QuantityToPrint=frmReportPrintingOption.IActiveReport.QuantityToPrint;
							

						}
						else//Run Printing
						{
							// With no default printer this becomes "There is no default printer
							// available for the 'X' report. Setup a default server printer.";
							// otherwise the second Format leaves "{0}", which the next line fills
							// with the printer name.
							string message = "There {0} {1} available for the '" + Report.Name + "' report.{2}";
							if (CurrentReportSchedulerActiveReport.DefaultPrinter && defaultPrinter.Length == 0)
							{
								message = string.Format(message,"is","no default printer"," Setup a default server printer.");
							}
							else
							{
								message = string.Format(message,"are","no valid printers"," Report's Printer: {0}");
								message = string.Format(message, CurrentReportSchedulerActiveReport.PrinterName);
							}

							// The finally block still runs and clears PrinterSetting before the
							// exception reaches the caller.
							throw new Exception(message);
						}

					}
                    if (Report.DefaultPrinter)
                    {
                        Report.PrinterName = defaultPrinter;
                    }
				    // An empty printer name leads to a Windows print dialog when interactive and
				    // to an exception in the background.
				    if (Report.PrinterName == null || Report.PrinterName.Length == 0)
				    {
					    if (this.m_InBackground == false)
					    {
						    PrintDialog dlgPrint = new PrintDialog();
						    dlgPrint.AllowPrintToFile = false;
						    dlgPrint.AllowSelection = false;
						    dlgPrint.AllowSomePages = false;
						    dlgPrint.PrintToFile = false;
						    dlgPrint.Document = new PrintDocument();

						    if (dlgPrint.ShowDialog() == DialogResult.OK)
						    {
							    Path = GenerateReportXml();
							    // The dialog's settings replace the object built above, so the
							    // printer and copies come from the dialog.
							    PrinterSetting = dlgPrint.PrinterSettings;
							    // Page size, tray and orientation come from the settings form when
							    // it supplied a paper size, otherwise from the report's stored
							    // page settings.
							    if (frmReportPrintingOption != null && frmReportPrintingOption.PrinterPaperSize != null)
							    {
								    PrinterSetting.DefaultPageSettings.PaperSize = frmReportPrintingOption.PrinterPaperSize;
								    PrinterSetting.DefaultPageSettings.PaperSource = frmReportPrintingOption.PrinterTray;
								    PrinterSetting.DefaultPageSettings.Landscape = frmReportPrintingOption.Landscape;

							    }
							    else
							    {
								    PrinterSetting.DefaultPageSettings.PaperSize = pageSize;
								    PrinterSetting.DefaultPageSettings.PaperSource = pagebin;
								    PrinterSetting.DefaultPageSettings.Landscape = CurrentReportSchedulerActiveReport.PageSettings.Orientation == "Landscape";

							    }
							    this.CurrentReportSchedulerActiveReport=Report;

							    ASITBox.Show(new Thread(new ThreadStart(PrintReportThreadWithSchedulerActiveReport)), "Printing " + Report.Name, "Paradigm Nexus");
						    }
						    dlgPrint = null;
					    }
					    else
					    {
						    throw new Exception("There is no printer defined for the report: " + Report.Name + ".");
					    }
				    }
				    else				
				    {
					    // Still OK when no settings form was shown.
					    if (dialogResult == DialogResult.OK)
					    {
						    Path = GenerateReportXml();
						    // Sets the printer on the object built above, so the following tray
						    // lookup searches this printer's trays.
						    PrinterSetting.PrinterName = Report.PrinterName;
						    if (frmReportPrintingOption != null)
						    {
							    PrinterSetting.DefaultPageSettings.PaperSize = frmReportPrintingOption.PrinterPaperSize;
							    PrinterSetting.DefaultPageSettings.PaperSource = frmReportPrintingOption.PrinterTray;
							    PrinterSetting.DefaultPageSettings.Landscape = frmReportPrintingOption.Landscape;

						    }
						    else
						    {
							    PrinterSetting.DefaultPageSettings.PaperSize = pageSize;
							    // The custom tray is looked up again now that the named printer is
							    // set, since the earlier lookup searched the default printer's
							    // trays.
							    if (pagebin.Kind == PaperSourceKind.Custom)
							    {
								    pagebin.RawKind = this.GetCustomRawKind(pagebin.SourceName, pagebin.RawKind);
							    }
							    PrinterSetting.DefaultPageSettings.PaperSource = pagebin;
							    PrinterSetting.DefaultPageSettings.Landscape = CurrentReportSchedulerActiveReport.PageSettings.Orientation == "Landscape";

						    }
						    PrinterSetting.Copies = (short)CurrentReportSchedulerActiveReport.QuantityToPrint;

						    this.CurrentReportSchedulerActiveReport=Report;

						    // A background run prints on the calling thread, so print errors
						    // rethrown by the thread method reach this method's caller.
						    if (!m_InBackground)
						    {
							    ASITBox.Show(
								    new Thread(
									    new ThreadStart( PrintReportThreadWithSchedulerActiveReport ) ),
								    String.Format( "Printing copies 1-{0} of {1}.", 
									    Report.QuantityToPrint.ToString(),
									    Report.Name ),
								    "Paradigm Nexus" );
						    }
						    else
						    {
							    PrintReportThreadWithSchedulerActiveReport();
						    }
						    // Built from PrinterSetting before the finally clears it; with 3
						    // copies of "Daily" on "P1" it reads "Copies 1-3 of Daily have been
						    // printed to P1.".
						    printReportResults = string.Format("Copies 1-{0} of {1} have been printed to {2}.", PrinterSetting.Copies, Report.Name, PrinterSetting.PrinterName);
					    }
				    }
			    }
            }
            finally
            {
                try
                {
                    // This overload leaves file deletion to the print thread; here only the
                    // printer settings and the settings form are released, and any error while
                    // doing so is swallowed.
                    this.PrinterSetting = null;                    
                    if ( (frmReportPrintingOption != null) && (frmReportPrintingOption.IsDisposed == false) )
                    {
                        frmReportPrintingOption.Close();
                        frmReportPrintingOption.Dispose();
                        frmReportPrintingOption = null;
                    }
                }
                catch {}
            }

            return printReportResults;
		}

		/// <summary>
		/// Always interactive: it may show the settings form or a print dialog and never checks
		/// InBackground.
		/// </summary>
		public void PrintReport(ActiveReport Report)
		{
			DialogResult dialogResult= DialogResult.OK;
			try
			{
				String defaultPrinter =MyUtilities.GetDefaultPrinter();
				CurrentReport=Report;

				// Same rule as the other print methods: a missing default printer or an invalid
				// named printer opens the settings form.
				if(CurrentReport.DefaultPrinter && defaultPrinter.Length==0 || !(CurrentReport.DefaultPrinter) && !(MyUtilities.GetValidPrinter(CurrentReport.PrinterName)))
				{
					FormReportSettingsNotView frmReportPrintingOption = new FormReportSettingsNotView(m_oSchedulerConfiguration,Report);
					dialogResult = frmReportPrintingOption.ShowDialog();
					Report.DefaultPrinter=frmReportPrintingOption.IActiveReport.DefaultPrinter;
					Report.PrinterName=frmReportPrintingOption.IActiveReport.PrinterName;  
					Report.QuantityToPrint=frmReportPrintingOption.IActiveReport.QuantityToPrint;  
					frmReportPrintingOption.Dispose();
                    frmReportPrintingOption.Close();
					frmReportPrintingOption = null;
				}

				if(Report.DefaultPrinter)
				{
					Report.PrinterName = defaultPrinter;
				}
				if (Report.PrinterName == null || Report.PrinterName.Length == 0)
				{
					PrintDialog dlgPrint = new PrintDialog();
					dlgPrint.AllowPrintToFile = false;
					dlgPrint.AllowSelection = false;
					dlgPrint.AllowSomePages = false;
					dlgPrint.PrintToFile = false;
					dlgPrint.Document = new PrintDocument();

					if (dlgPrint.ShowDialog() == DialogResult.OK)
					{
						// The XML is written only after the user confirms the dialog.
						Path = GenerateReportXml();
						PrinterSetting = dlgPrint.PrinterSettings;
						CurrentReport = Report;

						ASITBox.Show(new Thread(new ThreadStart(PrintReportThread)), "Printing " + Report.Name, "Paradigm Nexus");
					}
					dlgPrint = null;
				}
				else				
				{
					if (dialogResult == DialogResult.OK)
					{
						Path = GenerateReportXml();
						PrinterSetting = new PrinterSettings();
						if(Report.DefaultPrinter)
						{
							Report.PrinterName = defaultPrinter;
						}
						PrinterSetting.PrinterName = Report.PrinterName;

						PrinterSetting.Copies = (short)Report.QuantityToPrint;

						CurrentReport=Report;

						ASITBox.Show(new Thread(new ThreadStart(PrintReportThread)), "Printing " + Report.Name + " Copies 1 to " + Report.QuantityToPrint.ToString(), "Paradigm Nexus");
					}
				}
			}
			finally
			{
				// Deletes the XML file after ASITBox.Show returns and clears the printer settings.
				CleanupFilesAfterRunningReport("");					
				PrinterSetting = null;					
			}
		}

		/// <summary>
		/// Linear search of PrinterSetting's paper sources for an exact name match, returning the
		/// first match's raw kind or the given default; PrinterSetting must not be null.
		/// </summary>
		private int GetCustomRawKind(string sourceName, int defaultRawKind)
		{
			for (int i = 0; i < this.PrinterSetting.PaperSources.Count; i++)
			{
				PaperSource test = this.PrinterSetting.PaperSources[i];
				if (test.SourceName == sourceName)
				{
					return test.RawKind;
				}
			}
			return defaultRawKind;
		}

		private void PrintReportThread()
		{
			// Reads the shared Path, PrinterSetting and CurrentReport fields directly, so they
			// must still hold this run's values when it runs.
			ReportingShared.PrintReport(Path, CurrentReport.Name, CurrentReport.Definition, CurrentReport.RecordSetPattern, AllReports, PrinterSetting, false, CurrentReport.ReportPrinterSettings, CurrentReport.ReportPageSettings, CurrentReport.LayoutType, CurrentReport.ScriptReferences, null);
		}
		

		private void PrintReportThreadWithSchedulerActiveReport()
		{
			// Takes a copy of the path and a clone of the printer settings at the start, so the
			// caller may reset or clear the fields afterwards without affecting this print.
			string path=Path;
			PrinterSettings printerSetting =(PrinterSettings) PrinterSetting.Clone();
			// A detached report object holding only the fields the print needs, so later changes
			// to CurrentReportSchedulerActiveReport do not reach it.
			SchedulerActiveReport report = new SchedulerActiveReport();
            report.LayoutType = this.CurrentReportSchedulerActiveReport.LayoutType;
            report.ScriptReferences = this.CurrentReportSchedulerActiveReport.ScriptReferences;
			report.Definition = this.CurrentReportSchedulerActiveReport.Definition;
            report.RecordSetPattern = this.CurrentReportSchedulerActiveReport.RecordSetPattern;
			report.Name = this.CurrentReportSchedulerActiveReport.Name;
			report.ReportPrinterSettings=this.CurrentReportSchedulerActiveReport.ReportPrinterSettings;
			report.ReportPageSettings=this.CurrentReportSchedulerActiveReport.ReportPageSettings;
			try
			{
					
				ActiveReportWrapper oReportWrapper = new ActiveReportWrapper(report.LayoutType, report.ScriptReferences, (report.Definition), false, report.RecordSetPattern, path, true);

				// With a data access object, the subreports that this file needs are fetched and
				// loaded only if there are any; otherwise AllReports is loaded.
				if (m_oDA != null)//load subreports no filtered
				{
					ArrayList subReports =ReportingShared.GetSubReports(path, oReportWrapper, m_oDA);
					if (subReports.Count > 0)
						oReportWrapper.LoadSubReports(path, true, subReports);

				}
				else
				{
					oReportWrapper.LoadSubReports(path, true, AllReports);
				}


				ActiveReportDocument document = oReportWrapper.GetDocument();
				document.DocumentName=report.Name;
				// The printer name goes on the document for all but Fixed layout reports, and only when the
				// printer is valid.
				if(!document.LayoutType.Equals(ActiveReportLayoutType.FIXED) && MyUtilities.GetValidPrinter(printerSetting.PrinterName))
					document.PrinterName = printerSetting.PrinterName;
				// The report is run before the printer settings are applied; the page count used
				// for the timeout comes from this run.
				oReportWrapper.RunReport(true);


				// Stored printer settings replace the clone but keep the chosen printer name and
				// copy count.
				if (report.ReportPrinterSettings.Length > 0) 
				{
					PrinterSettings thisPrinterSetting= new PrinterSettings();
					thisPrinterSetting=TormeVex.Printers.DeserializeReportPrinterSettings(report.ReportPrinterSettings);
					thisPrinterSetting.PrinterName = printerSetting.PrinterName;
					thisPrinterSetting.Copies = printerSetting.Copies;
					printerSetting = thisPrinterSetting;
				
				}

				// Only color, orientation, paper size, tray and resolution are taken from the
				// stored page settings.
				if (report.ReportPageSettings.Length > 0) 
				{
					PageSettings thisPageSettings= new PageSettings();
					thisPageSettings=TormeVex.Printers.DeserializeReportPageSettings(report.ReportPageSettings);
					printerSetting.DefaultPageSettings.Color=thisPageSettings.Color;
					printerSetting.DefaultPageSettings.Landscape=thisPageSettings.Landscape;
					printerSetting.DefaultPageSettings.PaperSize=thisPageSettings.PaperSize;
					printerSetting.DefaultPageSettings.PaperSource=thisPageSettings.PaperSource;
					printerSetting.DefaultPageSettings.PrinterResolution=thisPageSettings.PrinterResolution;
				
				}
				// Report margins are multiplied by 100 and truncated, so 0.25 becomes 25 and 0.255
				// also becomes 25.
				printerSetting.DefaultPageSettings.Margins.Bottom = (int) (oReportWrapper.PageSettings.BottomMargin*100);
				printerSetting.DefaultPageSettings.Margins.Top = (int) (oReportWrapper.PageSettings.TopMargin*100);
				printerSetting.DefaultPageSettings.Margins.Left= (int) (oReportWrapper.PageSettings.LeftMargin*100);
				printerSetting.DefaultPageSettings.Margins.Right = (int) (oReportWrapper.PageSettings.RightMargin*100);
				
				document.PrinterSettings=printerSetting;
                // The print timeout is derived from the configuration and the page count of the
                // run report.
                var secondsPerPage = ReportingShared.GetReportTimeout(this.m_oSchedulerConfiguration, document.PageCount);
                document.PrintDocument(false, false, false, secondsPerPage);
			}
			catch(System.Reflection.TargetInvocationException invocationEx)
			{
				// Interactive runs show the error dialog and continue; background runs rethrow to
				// the caller.
				if (!InBackground)
				{
					ErrorHandler oErrorHandler = new ErrorHandler(invocationEx);
					oErrorHandler.ShowDialog();
				}
				else
					throw;
			}
			catch(Exception ex)
			{
				if (!InBackground)
				{
					ErrorHandler oErrorHandler = new ErrorHandler(ex);
					oErrorHandler.ShowDialog();
				}
				else
					throw;
			}
			finally
			{
				try
				{
					// Deletes the file copy this thread printed from, whatever the outcome; a
					// non-empty argument leaves the Path field as it is.
					CleanupFilesAfterRunningReport(path);
				}
				catch{}
			}
		}

		/// <summary>
		/// Returns every subreport plus every top-level report of the given type; the flag is set
		/// to true on a type match and is never reset, so an empty list returns empty and leaves it
		/// unchanged. An item that is not a SchedulerActiveReport throws InvalidCastException.
		/// </summary>
		public static ArrayList GetReportAndSubReports(ArrayList temp, ref bool bFoundReport, SchedulerActiveReportTypes reportType)
		{
			ArrayList sReports = new ArrayList();
			for(int i = 0; i < temp.Count; i++)
			{
				SchedulerActiveReport oReport = (SchedulerActiveReport)temp[i];
				if (oReport.SubReport)
					sReports.Add(oReport);
				else if(oReport.ReportType == reportType)
				{
					sReports.Add(oReport);
					bFoundReport = true;
				}

			}
			return sReports;
		}


		#region CleanupFilesAfterRunningReport
		private void CleanupFilesAfterRunningReport(String path = "")
		{
			// A null or empty argument means the shared Path, which is taken and then cleared so
			// it is not deleted twice.
			if (String.IsNullOrEmpty(path))
			{
				path = Path;// if nothing is passed, the path was set then cleaned up
				Path = null;
			}

			if (String.IsNullOrEmpty(path))
				return;

			try
			{
				FileInfo f = new FileInfo(path);
				// A missing file is skipped, and any error while deleting is swallowed.
				if(f.Exists) f.Delete();
				f=null;
			}
			catch {}
		}
		#endregion
		
	}

    public delegate string OnViewReportingLogicGetPathFile(int Type, TormeVex.IActiveReport oIActiveReport);
}
