using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.Threading;
using TormeVex;
using TormeVex.Purchasing;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET
{
	public class PurchasingReportingLogicRevised
	{
		private BaseDataAccess m_oDA;
		private PurchaseOrder m_oPurchaseOrder;
		private string m_sAppPath;
		private IActiveReport m_oCurrentReport;
		private ArrayList m_aAllReports;
		private string m_sPath;
		private PrinterSettings m_oPrinterSetting;
		private List<PurchaseOrder> m_aPOList;
		private SchedulerConfiguration m_oSchedulerConfiguration;
		private Icon m_oIcon;
		private clsApplicationObject m_oAppObject;
		private List<string> m_alPurchaseOrderXMLPaths = new List<string>();
		private int m_iPOFaxEmailMethod;
		private ArrayList m_alCurrentReports = null;
		private bool m_PrintCombined = true;

		public PurchasingReportingLogicRevised(BaseDataAccess oDA, List<PurchaseOrder> POList, string path, SchedulerConfiguration oSchedulerConfiguration,clsApplicationObject clsAppObject)
		{
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_aPOList = POList;
			m_sAppPath = path;
			m_oAppObject = clsAppObject;
		}

		public PurchasingReportingLogicRevised(BaseDataAccess oDA, List<PurchaseOrder> POList, string path, Boolean isReceivedPartReport, clsApplicationObject clsAppObject)
		{
			m_oDA = oDA;
			m_aPOList = POList;
			m_sAppPath = path;
			m_oSchedulerConfiguration = oDA.SchedulerConfiguration;
			m_oAppObject = clsAppObject;
		}

		public PurchasingReportingLogicRevised(BaseDataAccess oDA, PurchaseOrder po, string path, SchedulerConfiguration oSchedulerConfiguration, Icon icon, clsApplicationObject clsAppObject)
		{
			m_oIcon = icon;
			m_oAppObject = clsAppObject;
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_oPurchaseOrder = po;
			m_sAppPath = path;
		}

		public PurchasingReportingLogicRevised(BaseDataAccess oDA, PurchaseOrder po, string path, SchedulerConfiguration oSchedulerConfiguration, Icon icon, clsApplicationObject clsAppObject, int POFaxEmailMethod)
		{
			m_oIcon = icon;
			m_oAppObject = clsAppObject;
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_iPOFaxEmailMethod = POFaxEmailMethod;
			m_oPurchaseOrder = po;
			m_sAppPath = path;
		}

		public clsApplicationObject AppObject
		{
			get 
			{
				return m_oAppObject;
			}
			set
			{
				m_oAppObject = value;
			}
		}

		public bool PrintCombined
		{
			get 
			{
				return m_PrintCombined;
			}
			set
			{
				m_PrintCombined = value;
			}
		}

		/// <summary>
		/// When true, dialogs are skipped and printing runs synchronously, so the print result can
		/// decide which orders are marked sent.
		/// </summary>
		public bool RunningInBackground
		{
			set { m_RunningInBackground = value;}
		}
		private bool m_RunningInBackground;


		public void ViewReport(IActiveReport oReport)
		{

			IActiveReport GetRide = oReport;
			// With no list, this object holds a single order. With a list, PrintCombined picks one
			// merged file or one viewer per order.
			if (m_aPOList == null)
			{
				// Create the xml.
				m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, m_oDA, m_sAppPath, oReport.ViewID, GetRide);
			}
			else
			{
				// Depending on whether we will print combined or separate try to generate combined or separate xml reports
				if (m_PrintCombined)
				{
					// Create the xml.
					m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList, m_oDA, m_sAppPath, oReport.ViewID, GetRide);
				}
				else
				{
					//since each report is separate we need to display a report for each po
					ReportViewer poreportview = new ReportViewer();
					poreportview.Initialize(m_oDA);
					string sReportPath = string.Empty;
					foreach (PurchaseOrder po in m_aPOList)
					{
						sReportPath = CreatePurchaseOrderXML.CreateReportXml(po, m_oDA, m_sAppPath, oReport.ViewID, GetRide);
						//Generate report in viewer
						if (poreportview.DisplayReport(sReportPath, GetRide.Name, GetRide.Definition, GetRide.RecordSetPattern, m_aAllReports, GetRide.LayoutType, GetRide.ScriptReferences))
							poreportview.ShowDialog();
					}
					// Per-order files are not deleted here. Only m_sPath is cleaned up below, and
					// it stays null in separate mode.
					poreportview.Dispose();
				}

			}

			//If we are printing in combined mode then display the single repot
			if (m_PrintCombined)
			{
				//Generate report in viewer
				ReportViewer reportview = new ReportViewer();
				reportview.Initialize(m_oDA);
				if (reportview.DisplayReport(m_sPath, GetRide.Name, GetRide.Definition, GetRide.RecordSetPattern, m_aAllReports, GetRide.LayoutType, GetRide.ScriptReferences))
					reportview.ShowDialog();
				// Clean up.
				reportview.Dispose();
			}

			// Clean up.
			if (m_sPath != null)
			{
				FileInfo oInfo = new FileInfo(m_sPath);
				if (oInfo.Exists)
				{
					oInfo.Delete();
				}

				m_sPath = null;
			}
		}
		public void PrintReports(ArrayList Reports)
		{
			string sDefaultPrinter = MyUtilities.GetDefaultPrinter();
			m_alCurrentReports = Reports;
			//List of references to all the purchase orders we change to printed so we can update them all at the end in one shot.
			List<int> alPurchaseOrderIDs = new List<int>();

			//Must initialize this.
			m_alPurchaseOrderXMLPaths.Clear();
			foreach (IActiveReport Report in Reports)
			{
				m_oCurrentReport = Report;
				SchedulerActiveReport scActReport = null;
				if(Report is SchedulerActiveReport)
					scActReport = (SchedulerActiveReport)Report;
				// With a data-source path configured, a data-source-only report is saved there
				// instead of printed.
				if (scActReport != null && scActReport.GenerateDataSourceOnly && !(String.IsNullOrEmpty(m_oSchedulerConfiguration.ReportDataSourcePath)))
				{
					this.CreateXML(alPurchaseOrderIDs, Report);
					clsUser User = GetUserOrCreateNewUserWithNameAndMachineID();
					ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(scActReport, m_oSchedulerConfiguration.ReportDataSourcePath, m_sPath, User, m_oDA);
				}
				else
				{
					DialogResult oResult = DialogResult.OK;

					// The settings form is shown only when the default printer is requested but
					// none exists, or when the named printer is invalid.
					if ((m_oCurrentReport.DefaultPrinter && sDefaultPrinter.Length == 0) || (!m_oCurrentReport.DefaultPrinter && !MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName)))
					{
						FormReportSettingsNotView ShowForm = new FormReportSettingsNotView(m_oSchedulerConfiguration, m_oCurrentReport);
						oResult = ShowForm.ShowDialog();
						m_oCurrentReport.DefaultPrinter = ShowForm.IActiveReport.DefaultPrinter;
						m_oCurrentReport.PrinterName = ShowForm.IActiveReport.PrinterName;
						m_oCurrentReport.QuantityToPrint = ShowForm.IActiveReport.QuantityToPrint;
						ShowForm.Dispose();
						ShowForm.Close();
						ShowForm = null;
					}

					// The default printer name is applied after the form, because the user may
					// have switched to the default there.
					if (m_oCurrentReport.DefaultPrinter)
					{
						m_oCurrentReport.PrinterName = sDefaultPrinter;
					}
					if (oResult == DialogResult.OK)
					{
						//make sure that our current xml is generated
						this.CreateXML(alPurchaseOrderIDs, Report);
						// Set the settings.
						m_oPrinterSetting = new PrinterSettings();
						m_oPrinterSetting.PrinterName = m_oCurrentReport.PrinterName;
						m_oPrinterSetting.Copies = (short)m_oCurrentReport.QuantityToPrint;
						// Combined mode prints the single file m_sPath and deletes it right away.
						// Separate mode prints the per-order files collected by CreateXML, and
						// PrintReportMultiple deletes them.
						if (m_PrintCombined)
						{
							ASITBox.Show(new Thread(new ThreadStart(PrintReportThread)), "Printing " + Report.Name, "Northwind Suite");
							File.Delete(m_sPath);
						}
						else
						{
							//if printing each report separately use m_alPurchaseOrderXMLPaths instead of m_sPath
							ASITBox.Show(new Thread(new ThreadStart(PrintReportThreadMultiple)), "Printing " + Report.Name, "Northwind Suite");
						}
					}
					// Remove the xml.
					if (File.Exists(m_sPath))
					{
						File.Delete(m_sPath);
					}
				}
			}
			// The sent flag is set for every order whose data was generated, including
			// data-source-only reports. IDs can appear once per report.
			if (m_oSchedulerConfiguration.PurchaseOrderSentOnPrint)
			{
				m_oDA.UpdateSentFlagForPurchaseOrders(alPurchaseOrderIDs, true);
			}
		}
		/// <summary>
		/// A user is taken whole from the application object, then from data access, when it has
		/// both a name and a machine ID. Otherwise the available parts are merged into a new user.
		/// The result is null if neither source has anything.
		/// </summary>
		private clsUser GetUserOrCreateNewUserWithNameAndMachineID()
		{
			clsUser user = null;
			//get the user name from the application object
			bool bHasUserNameFromAppObj = (m_oAppObject != null && m_oAppObject.User != null && !string.IsNullOrWhiteSpace(m_oAppObject.User.UserName));
			//get the machine id from the application object
			bool bHasMachineIDFromAppObj = (m_oAppObject != null && m_oAppObject.User != null && m_oAppObject.User.MachineID != null);
			//get the user name from the data access obj
			bool bHasUserNameFromDA = (m_oDA != null && m_oDA.User != null && !string.IsNullOrWhiteSpace(m_oDA.User.UserName));
			//get the machine id from the data access
			bool bHasMachineIDFromDA = (m_oDA != null && m_oDA.User != null && m_oDA.User.MachineID != null);

			//decide and set the correct object to use
			if (bHasUserNameFromAppObj && bHasMachineIDFromAppObj)
				user = m_oAppObject.User;
			else if (bHasUserNameFromDA && bHasMachineIDFromDA)
				user = m_oDA.User;
			//if we don't have them both in any of those objects then create new ones...We should have at least something though
			else if (bHasUserNameFromAppObj || bHasMachineIDFromAppObj || bHasUserNameFromDA || bHasMachineIDFromDA)
			{
				user = new clsUser();
				if (bHasUserNameFromAppObj)
					user.UserName = m_oAppObject.User.UserName;
				else if (bHasUserNameFromDA)
					user.UserName = m_oDA.User.UserName;

				if (bHasMachineIDFromAppObj)
					user.MachineID = m_oAppObject.User.MachineID;
				else if (bHasMachineIDFromDA)
					user.MachineID = m_oDA.User.MachineID;
			}
			return user;
		}
		//if POlist is null then we are dealing with a single po
		//Else if we are printing combined we need to create a report for the entire list
		//Else we need to create a report for each po and store the generated xmls in m_alPurchaseOrderXMLPaths. This will be used in the printreports method
		private void CreateXML(List<int> alPurchaseOrderIDs, IActiveReport Report)
		{
			if (m_aPOList == null)
			{
				// Create the xml.
				m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, m_oDA, m_sAppPath, Report.ViewID, Report);
				//add PO to list
				alPurchaseOrderIDs.Add(m_oPurchaseOrder.PurchaseOrderID);
			}
			else
			{
				//if we need a combined report then proceed as normal, else we if should be separate then we need to make sure we don't do one big merged xml
				if (m_PrintCombined)
				{
					// Create the xml.
					m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList, m_oDA, m_sAppPath, Report.ViewID, Report);
					foreach (PurchaseOrder po in m_aPOList)
					{
						alPurchaseOrderIDs.Add(po.PurchaseOrderID);
					}
				}
				else
				{
					//separate reports so we need to generate an xml for each po and add it's path to m_alPurchaseOrderXMLPaths so we can print them one at a time
					string sPath = string.Empty;
					foreach (PurchaseOrder po in m_aPOList)
					{
						sPath = CreatePurchaseOrderXML.CreateReportXml(po, m_oDA, m_sAppPath, Report.ViewID, Report);
						m_alPurchaseOrderXMLPaths.Add(sPath);
						alPurchaseOrderIDs.Add(po.PurchaseOrderID);
					}
				}
			}
		}
		public bool SendReports(ArrayList Reports)
		{
			// Returns true only if the main loop and the update finish without an exception.
			// Otherwise the exception propagates after the finally block.
			bool bResult = false;
			string sDefaultPrinter = MyUtilities.GetDefaultPrinter();
			bool bReportFormShown = false;
			//List of References to all the purchase orders we change to true for sent
			List<int> alProcessedPurchaseOrderIDs = new List<int>();
			//Start tracking which purchase order XMLS we create. Run through each and delete it at the end otherwise we will have a leaky file system
			m_alPurchaseOrderXMLPaths.Clear();

			string sPath = string.Empty;
			List<int> alPrintedPurchaseOrderIDs = new List<int>();
			string sTempPrinter = string.Empty;
			int iTempQuantityToPrint = 0;
			//Setup current reports so we can use these everywhere
			m_alCurrentReports = Reports;
			try
			{
				foreach (IActiveReport Report in Reports)
				{
					m_oCurrentReport = Report;

					SchedulerActiveReport schRep = null;
					if (Report is SchedulerActiveReport)
						schRep = (SchedulerActiveReport)Report;
					if (schRep != null && schRep.GenerateDataSourceOnly && !(String.IsNullOrEmpty(m_oSchedulerConfiguration.ReportDataSourcePath)))
					{
						string fileContent = schRep.Definition;
						clsUser User = GetUserOrCreateNewUserWithNameAndMachineID();
						ReportingHelper.AddDataSourceInfo(ref fileContent, schRep, User, m_oDA);
						ReportingHelper.SaveReportDataSourceToFileSystem(fileContent, schRep.Name , m_oSchedulerConfiguration.ReportDataSourcePath);
					}
					else
					{
						if (m_oCurrentReport.DefaultPrinter)
						{
							m_oCurrentReport.PrinterName = sDefaultPrinter;
						}
						// Every order gets its own data file and follows its own POMethod. This
						// path assumes m_aPOList is set, so it only works with the list
						// constructors.
						foreach (PurchaseOrder po in m_aPOList)
						{
							sPath = CreatePurchaseOrderXML.CreateReportXml(po, m_oDA, m_sAppPath, Report.ViewID, Report);
							switch (po.POMethod)
							{
								case POFaxEmailMethods.NoFax:
									DialogResult oResult = DialogResult.OK;
									//send to default printer
									if (!m_RunningInBackground)
									{
										// The printer settings form appears at most once per
										// SendReports call, and only after an OK. Cancelling
										// leaves bReportFormShown false, so the next NoFax order
										// asks again.
										if (!bReportFormShown)
										{
											if ((m_oCurrentReport.DefaultPrinter && sDefaultPrinter.Length == 0) || (!m_oCurrentReport.DefaultPrinter && !MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName)))
											{
												FormReportSettingsNotView ShowForm = new FormReportSettingsNotView(m_oSchedulerConfiguration, m_oCurrentReport);
												oResult = ShowForm.ShowDialog();
												m_oCurrentReport.DefaultPrinter = ShowForm.IActiveReport.DefaultPrinter;
												//cache the printer name and quantity so we don't ask for another printer but can come through this condition and grab it set it to m_ocurrentreport
												sTempPrinter = ShowForm.IActiveReport.PrinterName;
												iTempQuantityToPrint = ShowForm.IActiveReport.QuantityToPrint;
												m_oCurrentReport.PrinterName = sTempPrinter;
												m_oCurrentReport.QuantityToPrint = iTempQuantityToPrint;
												ShowForm.Dispose();
												ShowForm.Close();
												ShowForm = null;
											}
										}
										//Check cached printer
										if (sTempPrinter != string.Empty)
										{
											m_oCurrentReport.PrinterName = sTempPrinter;
										}
										if (iTempQuantityToPrint > 0)
										{
											m_oCurrentReport.QuantityToPrint = iTempQuantityToPrint;
										}

										if (oResult == DialogResult.OK)
										{
											bReportFormShown = true;// We only want to show the form once
										}
									}
									else//if the report is in the background and a printer is not set to print then change it to default printer
									{
										if (!(MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName)) && (MyUtilities.GetValidPrinter(sDefaultPrinter)))
										{
											m_oCurrentReport.PrinterName = sDefaultPrinter;
										}
									}
									// A cancelled dialog leaves the order out of the print queue
									// and out of the printed IDs, so it is not marked sent.
									if (oResult == DialogResult.OK)
									{
										m_alPurchaseOrderXMLPaths.Add(sPath);
										alPrintedPurchaseOrderIDs.Add(po.PurchaseOrderID);
									}
									break;
								case POFaxEmailMethods.InternetFax:
								case POFaxEmailMethods.Email:
									SendReportsFaxEmail(alProcessedPurchaseOrderIDs, sPath, Report, po);
									break;
								case POFaxEmailMethods.NoFaxWithVendorIntegration:
									SendReportsEDI(alProcessedPurchaseOrderIDs, po);
									break;
								// These methods do both: the integration file is sent first, then
								// the report goes through the fax/email form. SendReportsFaxEmail
								// maps them to InternetFax or Email.
								case POFaxEmailMethods.PrintWithVendorIntegration:
								case POFaxEmailMethods.PrintPurchaseOrder:
									SendReportsEDI(alProcessedPurchaseOrderIDs, po);
									SendReportsFaxEmail(alProcessedPurchaseOrderIDs, sPath, Report, po);
									break;
							}
							//If the purchase order is not in the file paths to be printed then we can delete this path since it won't be needed
							if (!m_alPurchaseOrderXMLPaths.Contains(sPath))
							{
								if (File.Exists(sPath))
								{
									File.Delete(sPath);
								}
							}
							if (m_oSchedulerConfiguration.AutoGenerateVendorPOIntegrationFileOnSend)
							{
								// An automatic integration file is only made for methods that did
								// not already create one in the switch, and never in background
								// runs.
								if (po.POMethod != POFaxEmailMethods.NoFaxWithVendorIntegration
									&& po.POMethod != POFaxEmailMethods.PrintPurchaseOrder
									&& po.POMethod != POFaxEmailMethods.PrintWithVendorIntegration
									&& !m_RunningInBackground)
								{
									PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(po.PurchaseOrderID, po.VendorID, po.PurchaseOrderNumber.ToString(), true, m_RunningInBackground, m_oDA);
								}
							}
						}
					}
				}
				// Queued printer paths are printed only here, after every report and order has
				// been routed. In the foreground the print runs under ASITBox and its outcome is
				// not checked, so printed orders are not added to the sent list. In the background
				// a successful PrintReportMultiple adds them.
				if (m_alPurchaseOrderXMLPaths.Count > 0)
				{
					if (!m_RunningInBackground)
					{
						ASITBox.Show(new Thread(new ThreadStart(PrintReportThreadMultiple)), "Printing Reports", "Northwind Suite");
					}
					else
					{
						//if we printed successfully in separate mode then add the printed ids to alProcessedPurchaseOrderIDs
						if (PrintReportMultiple())
						{
							alProcessedPurchaseOrderIDs.AddRange(alPrintedPurchaseOrderIDs);
						}
					}
				}
				m_oDA.UpdateSentFlagForPurchaseOrders(alProcessedPurchaseOrderIDs, true);
				// The list is cleared so the update in the finally block does not mark the same
				// orders again.
				alProcessedPurchaseOrderIDs.Clear();
				bResult = true;
			}
			finally
			{
				//make sure we delete the path we generated

				if (!m_alPurchaseOrderXMLPaths.Contains(sPath))
				{
					if (File.Exists(sPath))
					{
						File.Delete(sPath);
					}
				}
				// This runs after every call. On success the list was already cleared, so the
				// update is empty. If an exception escapes, it still marks the orders that were
				// faxed, emailed or sent by integration before the failure.
				m_oDA.UpdateSentFlagForPurchaseOrders(alProcessedPurchaseOrderIDs, true);
			}
			return bResult;
		}
		private void SendReportsFaxEmail(List<int> alProcessedPurchaseOrderIDs, string sPath, IActiveReport Report, PurchaseOrder po)
		{
			//must convert method to properly work in form
			POFaxEmailMethods convertMethod;
			// The form only understands fax or email. PrintPurchaseOrder is sent as InternetFax
			// and PrintWithVendorIntegration as Email.
			if (po.POMethod == POFaxEmailMethods.PrintPurchaseOrder)
				convertMethod = POFaxEmailMethods.InternetFax;
			else if (po.POMethod == POFaxEmailMethods.PrintWithVendorIntegration)
				convertMethod = POFaxEmailMethods.Email;
			else
				convertMethod = po.POMethod;
			m_aAllReports = m_oDA.GetAllActiveReportSubReports();
			FormEditFax fePurchaseOrderPrint = new FormEditFax(m_oIcon, m_oAppObject, sPath, Report.Name, Report.Definition, Report.RecordSetPattern, m_aAllReports, FaxDataParentIDTypes.PurchaseOrders, po.PurchaseOrderID.ToString(), "Purchase Order Confirmation for " + po.PurchaseOrderNumber.ToString(), (int)convertMethod, Report.LayoutType, Report.ScriptReferences,m_oSchedulerConfiguration.ActiveReportsTimeout);
			fePurchaseOrderPrint.HoldDate = po.HoldDate;
			// The fax or email is sent without showing the form. The order is recorded as
			// processed no matter the result, and the check keeps IDs unique in the list.
			fePurchaseOrderPrint.NoDisplayedFax();
			if (!alProcessedPurchaseOrderIDs.Contains(po.PurchaseOrderID))
			{
				alProcessedPurchaseOrderIDs.Add(po.PurchaseOrderID);
			}
		}
		private void SendReportsEDI(List<int> alProcessedPurchaseOrderIDs, PurchaseOrder po)
		{
			// The order only counts as processed when the integration file was created. The if has
			// no braces, so its body is the nested if.
			if (PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(po.PurchaseOrderID, po.VendorID, po.PurchaseOrderNumber.ToString(), true, m_RunningInBackground, m_oDA))

				//add it if it is not already added
				if (!alProcessedPurchaseOrderIDs.Contains(po.PurchaseOrderID))
				{
					alProcessedPurchaseOrderIDs.Add(po.PurchaseOrderID);
				}
		}

		private void PrintReportThreadMultiple()
		{
			PrintReportMultiple();
		}
		private bool PrintReportMultiple()
		{
			try
			{
				// Every queued file is printed once for each current report, using that report's
				// printer and copy count. For example, 2 reports and 3 files give 6 print jobs.
				foreach (IActiveReport Report in m_alCurrentReports)
				{
					// Set the settings.
					m_oPrinterSetting = new PrinterSettings();
					m_oPrinterSetting.PrinterName = Report.PrinterName;
					m_oPrinterSetting.Copies = (short)Report.QuantityToPrint;
					foreach (string path in m_alPurchaseOrderXMLPaths)
					{
						// Print the report.
						ReportingShared.PrintReport(path,Report.Name, Report.Definition, Report.RecordSetPattern, m_aAllReports, m_oPrinterSetting, m_RunningInBackground, Report.ReportPrinterSettings, Report.ReportPageSettings, Report.LayoutType, Report.ScriptReferences,null);
					}
				}
			}
			finally
			{
				//remove all the references to the files and delete them
				foreach (string sFilepath in m_alPurchaseOrderXMLPaths)
				{
					//clean up all the files created in this process
					try
					{
						if (File.Exists(sFilepath))
						{
							File.Delete(sFilepath);
						}
					}
					catch { }
				}
				m_alPurchaseOrderXMLPaths.Clear();
			}
			return true;
		}

		private void PrintReportThread()
		{
			ReportingShared.PrintReport(m_sPath, m_oCurrentReport.Name, m_oCurrentReport.Definition, m_oCurrentReport.RecordSetPattern, m_aAllReports, m_oPrinterSetting, false, m_oCurrentReport.ReportPrinterSettings, m_oCurrentReport.ReportPageSettings, m_oCurrentReport.LayoutType, m_oCurrentReport.ScriptReferences, m_oDA);
		}
		
		public void FaxReports(ArrayList Faxes)
		{
			POFaxEmailMethods convertMethod;
			// The raw values 6 and 5 are mapped the same way as PrintPurchaseOrder and
			// PrintWithVendorIntegration in SendReportsFaxEmail. Any other value is cast directly.
			if (m_iPOFaxEmailMethod == 6)
				convertMethod = POFaxEmailMethods.InternetFax;
			else if (m_iPOFaxEmailMethod == 5)
				convertMethod = POFaxEmailMethods.Email;
			else
				convertMethod = (POFaxEmailMethods)m_iPOFaxEmailMethod;
			// Determine if the first report has already been created
			bool bFirstCreated = false;
			// Check if the form wants to show up
			bool bContinuePrinting = false;
			// Create report
			string sPath = "";
			m_aAllReports = m_oDA.GetAllActiveReportsIncludingSubReports();
			foreach (IActiveReport Report in Faxes)
			{
				if (m_aPOList == null)
					sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, m_oDA, m_sAppPath, Report.ViewID, Report);
				else
					sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList,m_oDA,m_sAppPath,Report.ViewID, Report);

				// The form always uses m_oPurchaseOrder for the parent ID, subject and hold date,
				// even when the data comes from m_aPOList.
				FormEditFax feTabFax = new FormEditFax(m_oIcon, m_oAppObject, sPath, Report.Name, Report.Definition, Report.RecordSetPattern, m_aAllReports, FaxDataParentIDTypes.PurchaseOrders, m_oPurchaseOrder.PurchaseOrderID.ToString(), "Purchase Order Confirmation for " + m_oPurchaseOrder.PurchaseOrderNumber.ToString(), (int)convertMethod, Report.LayoutType, Report.ScriptReferences,m_oSchedulerConfiguration.ActiveReportsTimeout);
				feTabFax.HoldDate = m_oPurchaseOrder.HoldDate;
				//Show the form for the first report
				if (!bFirstCreated)
				{
					if (feTabFax.ShowDialog() == DialogResult.OK)
					{
						bContinuePrinting = true;
					}
					else
					{
						bContinuePrinting = false;
					}
				}
				else // Don't show the from for following reports
				{
					if (bContinuePrinting)
					{
						feTabFax.NoDisplayedFax();
					}
				}
				bFirstCreated = true;
			}
			//All are associated with one purchaseOrderID do update with it
			if (m_aPOList == null)
			{
				List<int> sFaxPurchaseOrderData = new List<int>();
				sFaxPurchaseOrderData.Add(m_oPurchaseOrder.PurchaseOrderID);
				m_oDA.UpdateSentFlagForPurchaseOrders(sFaxPurchaseOrderData, true);

			}
			else //more than one edit all of them
			{
				List<int> sFaxPurchaseOrderData = new List<int>();
				foreach (PurchaseOrder po in m_aPOList)
				{
					//don't allo multiples in the list
					if (!sFaxPurchaseOrderData.Contains(po.PurchaseOrderID))
						sFaxPurchaseOrderData.Add(po.PurchaseOrderID);
				}
				m_oDA.UpdateSentFlagForPurchaseOrders(sFaxPurchaseOrderData, true);

			}
		}
	}

}
