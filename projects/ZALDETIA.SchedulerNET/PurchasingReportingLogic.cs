/*
 * Turns one purchase order or a list of them into a temporary XML data file for each chosen
 * report, then views, prints or faxes that report from the file. The constructor used decides the
 * data source: when no list is given, the single order is used. ViewReport and PrintReports delete
 * the file after use, and m_sPath is shared with the print thread. PrintReports sets
 * m_oCurrentReport, m_oPrinterSetting, m_aAllReports and m_sPath before PrintReportThread reads
 * them.
 */
using System;
using System.Collections;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Drawing.Printing;

using TormeVex;

namespace ZALDETIA.SchedulerNET
{

	public class PurchasingReportingLogic
	{
		private BaseDataAccess m_oDA;
		private PurchaseOrder m_oPurchaseOrder;
		private string m_sAppPath;
		private IActiveReport		m_oCurrentReport;
		/// <summary>
		/// Filled from GetAllActiveReports by PrintReports and FaxReports and handed to the viewer
		/// or fax form with each report.
		/// </summary>
		private ArrayList			m_aAllReports = null;
		private System.String		m_sPath = null;
		private System.Drawing.Printing.PrinterSettings	m_oPrinterSetting;
		/// <summary>
		/// A null list means every report is built from m_oPurchaseOrder instead.
		/// </summary>
		private ArrayList           m_aPOList;
		/// <summary>
		/// Read only by ViewReport, to pick the purchased-part XML builder.
		/// </summary>
		private bool				m_isReceivedPartReport;
		private SchedulerConfiguration	m_oSchedulerConfiguration;
		private System.Drawing.Icon m_oIcon;
		private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
		/// <summary>
		/// Stays zero unless the last constructor is used, and is passed on only to FormEditFax.
		/// </summary>
		private int m_iPOFaxEmailMethod;

		/// <summary>
		/// The list constructors leave the icon and application object null, and this one leaves
		/// m_isReceivedPartReport false.
		/// </summary>
		public PurchasingReportingLogic(BaseDataAccess oDA, ArrayList POList, string path, SchedulerConfiguration oSchedulerConfiguration)
		{
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_aPOList = POList;
			m_sAppPath = path;
		}

		/// <summary>
		/// This constructor leaves the scheduler configuration null.
		/// </summary>
		public PurchasingReportingLogic(BaseDataAccess oDA, ArrayList POList, string path, bool isReceivedPartReport)
		{
			m_oDA = oDA;
			m_aPOList = POList;
			m_sAppPath = path;
			m_isReceivedPartReport = isReceivedPartReport;
		}

		public PurchasingReportingLogic(BaseDataAccess oDA, PurchaseOrder po, string path, SchedulerConfiguration oSchedulerConfiguration, System.Drawing.Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject)
		{
			m_oIcon = icon;
			m_oAppObject = clsAppObject;
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_oPurchaseOrder = po;
			m_sAppPath = path;
		}

		public PurchasingReportingLogic(BaseDataAccess oDA, PurchaseOrder po, string path, SchedulerConfiguration oSchedulerConfiguration, System.Drawing.Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject, int POFaxEmailMethod)
		{
			m_oIcon = icon;
			m_oAppObject = clsAppObject;
			m_oSchedulerConfiguration = oSchedulerConfiguration;
			m_oDA = oDA;
			m_iPOFaxEmailMethod = POFaxEmailMethod;
			m_oPurchaseOrder = po;
			m_sAppPath = path;
		}

		#region << Report / Print / Fax / Emaile >>
		public void ViewReport(IActiveReport oReport)
		{
			IActiveReport	actReport = oReport;
			ArrayList reports = m_oDA.GetAllActiveReports(true);
			
			// Three sources: single order, order list, or order list in received-part form.
			if (m_aPOList == null)
				m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, m_oDA, m_sAppPath, oReport.ViewID);
			else if (!this.m_isReceivedPartReport)
				m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList, m_oDA, m_sAppPath, oReport.ViewID);
			else
				m_sPath = CreatePurchaseOrderXML.CreateReportXmlForPurchasedPart(m_aPOList, m_oDA, m_sAppPath, oReport.ViewID);

			ReportViewer rv = new ReportViewer();
			bool displayReport = rv.DisplayReport(m_sPath, actReport.Name, actReport.Definition, actReport.RecordSetPattern, reports);
			// The dialog opens only when DisplayReport returns true, but the temporary file is
			// deleted either way.
			if (displayReport)
				rv.ShowDialog();
			rv.Dispose();
			FileInfo fi = new FileInfo(m_sPath);
			if(fi.Exists)
			{
				fi.Delete();
			}
			m_sPath = null;
		}

		public void PrintReports(ArrayList Reports)
		{
			string	strDefaultPrinter = MyUtilities.GetDefaultPrinter();
			m_aAllReports = m_oDA.GetAllActiveReports(true);
			foreach(IActiveReport report in Reports)
			{
				m_oCurrentReport = report;
				DialogResult dgResult = DialogResult.OK;
				// The settings form opens when the report asks for the default printer and none
				// exists (empty name), or when its named printer fails validation.
				if((m_oCurrentReport.DefaultPrinter && strDefaultPrinter.Length == 0) || (!m_oCurrentReport.DefaultPrinter && !MyUtilities.GetValidPrinter(m_oCurrentReport.PrinterName)))
				{
					FormReportSettingsNotView ReportSettings = new FormReportSettingsNotView(m_oSchedulerConfiguration, m_oCurrentReport);
					dgResult = ReportSettings.ShowDialog();
					// The edited values are copied back even when the form is cancelled; only an
					// OK result leads to printing.
					m_oCurrentReport.DefaultPrinter = ReportSettings.IActiveReport.DefaultPrinter;
					m_oCurrentReport.PrinterName = ReportSettings.IActiveReport.PrinterName;
					m_oCurrentReport.QuantityToPrint = ReportSettings.IActiveReport.QuantityToPrint;
					ReportSettings.Dispose();
					ReportSettings.Close();
					ReportSettings = null;
				}
				// A report set to use the default printer always ends up with the current default
				// printer's name, including after the form.
				if(m_oCurrentReport.DefaultPrinter)
				{
					m_oCurrentReport.PrinterName = strDefaultPrinter;
				}	
				// A cancelled form skips this report, and the loop moves on to the next one.
				if(dgResult == DialogResult.OK)
				{
					if (m_aPOList == null)
						m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, m_oDA, m_sAppPath, report.ViewID);
					else
						m_sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList, m_oDA, m_sAppPath, report.ViewID);

					// These fields must be set before the thread is created, because
					// PrintReportThread takes all its inputs from them.
					m_oPrinterSetting = new System.Drawing.Printing.PrinterSettings();
					m_oPrinterSetting.PrinterName = m_oCurrentReport.PrinterName;
					// PrinterSettings.Copies is a short, hence the cast.
					m_oPrinterSetting.Copies = (short)(m_oCurrentReport.QuantityToPrint);

					Thread printThread = new Thread(new ThreadStart(PrintReportThread));
					ASITBox.Show(printThread, "Printing " + report.Name, "CalnoVio");
					File.Delete(m_sPath);
				}
				if(File.Exists(m_sPath))
				{
					File.Delete(m_sPath);
				}
			}	
		}

		/// <summary>
		/// Takes no arguments and works only from the fields PrintReports set for the current
		/// report.
		/// </summary>
		private void PrintReportThread()
		{
			ReportViewer rv = new ReportViewer();
			rv.PrintReport(m_sPath, m_oCurrentReport.Name, m_oCurrentReport.Definition, m_oCurrentReport.RecordSetPattern, m_aAllReports, m_oPrinterSetting,false, this.m_oCurrentReport.ReportPrinterSettings, this.m_oCurrentReport.ReportPageSettings);
		}

		public void FaxReports(ArrayList Faxes)
		{
			// Despite the name, false marks the first report. Example with three reports: OK on
			// the first dialog sends the second and third through NoDisplayedFax; any other result
			// leaves them created but never shown.
			bool bIsFirstFax = false;
			bool NoTransmittalDisplay = false;
			string sPath = "";
			m_aAllReports = m_oDA.GetAllActiveReports(true);
			foreach (IActiveReport report in Faxes)
			{
				if( this.m_aPOList == null )
					sPath = CreatePurchaseOrderXML.CreateReportXml(m_oPurchaseOrder, this.m_oDA, m_sAppPath, report.ViewID);
				else
					sPath = CreatePurchaseOrderXML.CreateReportXml(m_aPOList, this.m_oDA, m_sAppPath, report.ViewID);

				// The order ID, subject and hold date always come from m_oPurchaseOrder, even when
				// the XML was built from the list.
				FormEditFax efax = new FormEditFax(m_oIcon, m_oAppObject, sPath, report.Name, report.Definition, report.RecordSetPattern, m_aAllReports, FaxDataParentIDTypes.PurchaseOrder, m_oPurchaseOrder.POID, "Purchase Order Confirmation for " + m_oPurchaseOrder.PurchaseOrderNumber.ToString(), m_iPOFaxEmailMethod);
				efax.HoldDate = m_oPurchaseOrder.HoldDate;

				if(!bIsFirstFax)
				{
					DialogResult dResult = efax.ShowDialog();
					if(dResult == DialogResult.OK)
					{
						NoTransmittalDisplay = true;
					}else
					{
						NoTransmittalDisplay = false;
					}
				}
				else if(NoTransmittalDisplay)
				{
					efax.NoDisplayedFax();
				}
				bIsFirstFax = true;
			}
		}
		#endregion
	}
}
