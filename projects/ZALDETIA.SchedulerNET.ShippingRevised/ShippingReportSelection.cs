/*
 * Lets the user pick shipping manifest, packing slip, exception and ship date communication
 * reports for one or more shipments, then view or print them. Initialize stores the shipments and
 * the data access, then calls SetupUI, which hides the tabs or lists that do not apply and fills
 * each ShippingReportTypeSelector from the data access layer. RunReports walks the shipments in
 * order and creates a ViewReportingLogic for each one. That logic's path callback, GetPathFile,
 * writes the report XML for the shipment at the head of m_alShipmentsCloned. The exception report
 * XML is built here from work orders and groups, printed flags are written back after viewing or
 * printing, and closing the form deletes the temporary data files.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using ZALDETIA.View;
using TormeVex;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	/// <summary>
	/// Summary description for ShippingReportSelection.
	/// </summary>
	public class ShippingReportSelection : Form
	{
        /// <summary>
        /// Constructor
        /// </summary>
        public ShippingReportSelection()
		{
            // Builds the designer controls. Initialize must be called afterwards, because SetupUI
            // reads and changes the tabs and selectors created here.
            InitializeComponent();
		}

        /// <summary>
        /// Must run before the form is used. The cloned list acts as a queue: RunReports drains it
        /// one shipment at a time and GetPathFile reads its head, so it has to exist before any
        /// report runs. The loop leaves m_EmptyShipment true only when no shipment has any work
        /// order group. For example, two shipments with 0 and 3 groups set it to false at the
        /// second shipment.
        /// </summary>
        public void Initialize(ShipmentList shipments, BaseDataAccess dataAccess, clsUser user)
		{
            m_alShipments = shipments;
            m_alShipmentsCloned = m_alShipments.CloneMe();
            m_oDataAccess = dataAccess;
            m_oUser = user;
            // Packing slip XML in GetPathFile goes through this one Paperwork instance, built on
            // the same data access.
            m_oPaperwork = new Paperwork(m_oDataAccess);

			// SetupUI runs before m_EmptyShipment is computed, and it does not read that flag.
			SetupUI();
            foreach (Shipment shipment in m_alShipments)
            {
                if (shipment.WorkOrderGroups.Count > 0)
                {
                    m_EmptyShipment = false;
                    break;
                }
            }
		}

        #region UI

        /// <summary>
        /// Adjusts the title, then decides for each report type whether its list is filled,
        /// replaced by a message or has its tab removed. The decisions are based on the work order
        /// groups of all shipments taken together and on SchedulerConfiguration.
        /// </summary>
        private void SetupUI()
        {
            // With one shipment the title gains its number and name, e.g. "Select Report(s) for
            // Shipment 1042 - North Route". With no shipments the designer title stays unchanged.
            if (m_alShipments.Count == 1)
            {
                Shipment shipment = m_alShipments[0];
                Text += " " + Convert.ToString(shipment.ShipmentNumber) + " - " + shipment.Name;
            }
            else if (m_alShipments.Count > 1)
            {
                //  The number of shipments can vary greatly, need to understand total size/space limitations
                string shipmentNumbers = string.Empty;
                // Numbers are joined with ", " and the trailing separator is trimmed, so shipments
                // 101, 102 and 103 give "Select Report(s) for Shipments 101, 102, 103".
                foreach (Shipment shipment in m_alShipments)
                {
                    shipmentNumbers += shipment.ShipmentNumber.ToString()+", ";
                }
                shipmentNumbers = shipmentNumbers.TrimEnd(',', ' ');
                Text += "s " + shipmentNumbers;
               
                //  Up to 10 5 digit int32 values with 2 digit separator is after the length check 
                //  Shipping Report Selection    22
                //  Plus 100 characters at the end + " - xxx"   9
                //  Total = 131
                //  Don't want to show differently based on the monitors DPI settings and creating screen shots. 
                //  Currently windows with a max text of 100 - 141 characters resolve the high DPI issue.
                if (Text.Length > 90)
                {
                    // A title longer than 90 characters keeps its first 90 and gains "...", so it
                    // is at most 93 characters long.
                    Text = Text.Substring(0, 90) + "...";
                }
            }
            // The counters total over every group of every shipment, so the printed checks below
            // compare against the grand total. For example, 5 groups with 5 manifests printed
            // hides the manifest list, while 5 groups with 4 printed keeps it.
            int ManifestPrinted = 0;
            int PackingSlipPrinted = 0;
            int WorkOrderCount = 0;
            bool isLoadConfirmation = false;
            bool showManifest = true;
            bool showPackingSlip = true;
            bool showExceptionReport = true;
            bool showShipDateCommunication = true;

            foreach (Shipment wrkShipment in m_alShipments)
            {
                foreach (WorkOrderGroup group in wrkShipment.WorkOrderGroups)
                {
                    if (group.ManifestPrinted)
                    {
                        ManifestPrinted++;
                    }
                    if (group.PackingSlipPrinted)
                    {
                        PackingSlipPrinted++;
                    }
                    // A single group whose loaded quantity differs from its quantity is enough to
                    // keep the exception report tab.
                    if (group.Quantity != group.QuantityLoaded)
                    {
                        isLoadConfirmation = true;
                    }
                }
                WorkOrderCount += wrkShipment.WorkOrderGroups.Count;
            }

            // The printed-paperwork rule applies only when the configuration enables it and at
            // least one group exists. With zero groups both counts would equal zero, and the
            // WorkOrderCount check keeps both lists shown.
            if ((m_oDataAccess.SchedulerConfiguration.PreventPrintingShippingPaperworkWhenPrinted)
                    && (WorkOrderCount > 0))
            {
                if (ManifestPrinted == WorkOrderCount)
                {
                    showManifest = false;
                }
                if (PackingSlipPrinted == WorkOrderCount)
                {
                    showPackingSlip = false;
                }
            }

            // Without any load difference the exception tab is removed from tcReports. RunReports
            // relies on that to skip the exception selector entirely.
            if (!isLoadConfirmation)
            {
                showExceptionReport = false;
                if (tcReports.TabPages.Contains(tpExceptionReport))
                {
                    tcReports.TabPages.Remove(tpExceptionReport);
                }
            }

            // Removing this tab also stops RunReports from collecting ship date reports and from
            // gathering quote IDs.
            if (!m_oDataAccess.SchedulerConfiguration.SendShipDateCommunication)
            {
                showShipDateCommunication = false;
                if (tcReports.TabPages.Contains(tpShipDateCommunication))
                {
                    tcReports.TabPages.Remove(tpShipDateCommunication);
                }
            }

            // When the list is hidden it is never loaded, and the message label in Panel2 shows
            // instead. Collapsing Panel1 leaves Panel2 visible because a SplitContainer cannot
            // collapse both panels. The tab itself stays, so RunReports still asks this selector
            // for its checked reports.
            if (showManifest)
            {
                LoadReports(SchedulerActiveReportTypes.ShippingManifest);
            }
            else
            {
                lblShippingManifestError.Text = "All work orders have had their shipping manifest printed.";
                splitconShippingManifest.Panel1Collapsed = true;
            }

            if (showPackingSlip)
            {
                LoadReports(SchedulerActiveReportTypes.PackingSlip);
            }
            else
            {
                lblPackingSlipError.Text = "All work orders have had their packing slip printed.";
                splitconPackingSlip.Panel1Collapsed = true;
            }

            // The exception and ship date lists are loaded only when their tabs were kept above.
            if (showExceptionReport)
            {
                LoadReports(SchedulerActiveReportTypes.ExceptionReport);
            }

            if (showShipDateCommunication)
            {
                LoadReports(SchedulerActiveReportTypes.ShipDateCommunication);
            }
        }

        /// <summary>
        /// Fills one selector. The user's default reports come first, followed by the reports from
        /// GetAllScheduleActiveReports. Each becomes a list item whose Tag holds the IActiveReport.
        /// A report type outside the four cases leaves selector null, so nothing is added, but the
        /// count check below still runs.
        /// </summary>
        private void LoadReports(SchedulerActiveReportTypes reportType)
        {
            // AddRange appends to the list returned for the defaults, so the list order is
            // defaults first, then the rest.
            ArrayList activeReports = m_oDataAccess.GetAllScheduleDefaultActiveReports(m_oUser, reportType);
            activeReports.AddRange(m_oDataAccess.GetAllScheduleActiveReports(false, m_oUser, reportType));
            ShippingReportTypeSelector selector = null;

            switch (reportType)
            {
                case SchedulerActiveReportTypes.ShippingManifest :
                    selector = shippingManifestReportSelector;
                    break;
                case SchedulerActiveReportTypes.PackingSlip :
                    selector = packingSlipReportSelector;
                    break;
                case SchedulerActiveReportTypes.ExceptionReport :
                    selector = exceptionReportSelector;
                    break;
                case SchedulerActiveReportTypes.ShipDateCommunication :
                    selector = shipDateCommunicationReportSelector;
                    break;
            }

            if (selector != null)
            {
                foreach (IActiveReport activeReport in activeReports)
                {
                    ListViewItem listItem = new ListViewItem(activeReport.Name);
                    listItem.Tag = activeReport;
                    selector.AddListViewItem(listItem);
                }
            }

            // With no reports the list panel is collapsed, so the designer's "There are no ...
            // reports found." label shows instead.
            if (activeReports.Count == 0)
            {
                switch (reportType)
                {
                    case SchedulerActiveReportTypes.ShippingManifest:
                        splitconShippingManifest.Panel1Collapsed = true;
                        break;
                    case SchedulerActiveReportTypes.PackingSlip:
                        splitconPackingSlip.Panel1Collapsed = true;
                        break;
                    case SchedulerActiveReportTypes.ExceptionReport:
                        splitconException.Panel1Collapsed = true;
                        break;
                    case SchedulerActiveReportTypes.ShipDateCommunication:
                        splitconShipDate.Panel1Collapsed = true;
                        break;
                } 
            }
        }
        #endregion

        /// <summary>
        /// Runs the checked reports for every shipment, viewing them when viewOnly is true and
        /// printing them otherwise. Manifest, packing slip and exception reports are gathered into
        /// activeReports and run once per shipment. Ship date communication reports are kept apart
        /// because they run from files added with AddDataSourcePath, one per quote, rather than
        /// through GetPathFile.
        /// </summary>
        private void RunReports(bool viewOnly)
        {
            // Each exit resets the cursor: the early return for an empty selection and the end of
            // the method.
            this.Cursor = Cursors.WaitCursor;

            ArrayList activeReports = new ArrayList();
            ArrayList shippingManifestReports = new ArrayList();
            ArrayList packingSlipReports = new ArrayList();
            ArrayList exceptionReports = new ArrayList();
            ArrayList shipDateCommunicationReports = new ArrayList();
            List<Guid> quoteIDs = new List<Guid>();

            // Only tabs still present in tcReports are read, so a tab that SetupUI removed
            // contributes nothing, even if "Select all" checked its items.
            if (tcReports.TabPages.Contains(tpShippingManifest))
            {
                shippingManifestReports = shippingManifestReportSelector.GetCheckedReports();
                activeReports.AddRange(shippingManifestReports);                
            }

            if (tcReports.TabPages.Contains(tpPackingSlip))
            {
                packingSlipReports = packingSlipReportSelector.GetCheckedReports();
                activeReports.AddRange(packingSlipReports);
            }

            if (tcReports.TabPages.Contains(tpExceptionReport))
            {
                exceptionReports = exceptionReportSelector.GetCheckedReports();
                activeReports.AddRange(exceptionReports);
            }

            // Quote IDs are collected across all shipments and duplicates are skipped. For
            // example, work orders that share quote Q1, plus one on Q2, yield [Q1, Q2].
            if (tcReports.TabPages.Contains(tpShipDateCommunication))
            {
                shipDateCommunicationReports = shipDateCommunicationReportSelector.GetCheckedReports();

                foreach (Shipment shipment in m_alShipments)
                {
                    DataTable wrkShipmentWorkOrders = m_oDataAccess.GetShipmentWorkOrders(shipment);

                    foreach (DataRow wrkWorkOrderRows in wrkShipmentWorkOrders.Rows)
                    {
                        // The QuoteID column is parsed with new Guid, so every row must hold a
                        // GUID string there.
                        Guid quoteID = new Guid(wrkWorkOrderRows["QuoteID"].ToString());
                        if (!quoteIDs.Contains(quoteID))
                        {
                            quoteIDs.Add(quoteID);
                        }
                    }
                }
            }

            // Stops with a message only when nothing at all is checked. Checked ship date reports
            // alone are enough to continue.
            if (activeReports.Count == 0 && shipDateCommunicationReports.Count == 0)
            {
                MessageBox.Show("No reports were selected to be " + (viewOnly?"viewed":"printed") + ".", Text, MessageBoxButtons.OK);
                this.Cursor = Cursors.Default;
                return;
            }

            // One pass per shipment, in list order. m_alShipmentsCloned has the same order, and
            // its first entry is the shipment GetPathFile generates XML for during this pass.
            foreach (Shipment shipment in m_alShipments)
            {
                // A fresh ViewReportingLogic is made for each pass because the field is nulled at
                // the end of every pass. Each one is kept in m_oUsedReportingLogics so the
                // FormClosing handler can delete its data source files.
                if (m_oViewReportingLogic == null)
                {
                    m_oViewReportingLogic = new ViewReportingLogic(m_oDataAccess, m_oDataAccess.SchedulerConfiguration);
                    m_oViewReportingLogic.ViewReportingLogicGetPathFile += new OnViewReportingLogicGetPathFile(GetPathFile);
                    m_oUsedReportingLogics.Add(m_oViewReportingLogic);
                }

                if (viewOnly)
                {
                    foreach (IActiveReport report in activeReports)
                    {
                        // The same report objects are reused in every pass, so the file name is
                        // cleared before each shipment's run.
                        report.DataSourceFileName = string.Empty;
                        m_oViewReportingLogic.ViewReportWithoutCreatingData(report);
                        // Printing from the viewer sets the database flag for the matching report
                        // type. The ID list covers every group of every selected shipment, not
                        // only the one in this pass. The update is skipped when no shipment has
                        // groups.
                        if (m_oViewReportingLogic.PrintClicked)
                        {
                            if (shippingManifestReports.Contains(report))
                            {
                                if (!m_EmptyShipment)
                                {
                                    List<Guid> workOrderGroupIDs = null;
                                    string idString = GetWorkOrderGroupsFromShipment(m_alShipments, out workOrderGroupIDs);
                                    m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(idString, "ManifestPrinted=1");
                                }
                            }
                            else if (packingSlipReports.Contains(report))
                            {
                                if (!m_EmptyShipment)
                                {
                                    List<Guid> workOrderGroupIDs = null;
                                    string idString = GetWorkOrderGroupsFromShipment(m_alShipments, out workOrderGroupIDs);
                                    m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(idString, "PackingSlipPrinted=1");
                                }
                            }
                        }
                    }
                    // Ship date reports run in the first pass only, because the list is replaced
                    // by an empty one afterwards. One XML file per collected quote ID is added
                    // first, so this single run covers the quotes of all shipments.
                    if (shipDateCommunicationReports.Count > 0)
                    {
                        foreach (Guid quoteID in quoteIDs)
                        {
                            m_oViewReportingLogic.AddDataSourcePath(CreateShipDateCommunicationXML(quoteID));
                        }
                        foreach (IActiveReport report in shipDateCommunicationReports)
                        {
                            m_oViewReportingLogic.ViewReportWithoutCreatingDataWithDataSourcePath(report);
                        }
                        shipDateCommunicationReports = new ArrayList();
                    }
                }
                else
                {
                    // In print mode all gathered reports go to the printer in one call. The
                    // printed flags are then set whenever a report of that type was checked; no
                    // result is read back from the print call.
                    if (activeReports.Count > 0)
                    {
                        foreach (IActiveReport activeReport in activeReports)
                        {
                            activeReport.DataSourceFileName = string.Empty;
                        }
                        m_oViewReportingLogic.PrintReportsWithoutCreatingData(activeReports);
                        if (shippingManifestReports.Count > 0)
                        {
                            if (!m_EmptyShipment)
                            {
                                List<Guid> workOrderGroupIDs = null;
                                string idString = GetWorkOrderGroupsFromShipment(m_alShipments, out workOrderGroupIDs);
                                m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(idString, "ManifestPrinted=1");
                            }
                        }
                        if (packingSlipReports.Count > 0)
                        {
                            if (!m_EmptyShipment)
                            {
                                List<Guid> workOrderGroupIDs = null;
                                string idString = GetWorkOrderGroupsFromShipment(m_alShipments, out workOrderGroupIDs);
                                m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(idString, "PackingSlipPrinted=1");
                            }
                        }  
                    }
                    // As in view mode, ship date reports are printed once, with one data file per
                    // quote, and the list is then emptied so later passes skip them.
                    if (shipDateCommunicationReports.Count > 0)
                    {
                        foreach (Guid quoteID in quoteIDs)
                        {
                            m_oViewReportingLogic.AddDataSourcePath(CreateShipDateCommunicationXML(quoteID));
                        }
                        m_oViewReportingLogic.PrintReportsWithoutCreatingDataWithDataSourcePath(shipDateCommunicationReports);
                        shipDateCommunicationReports = new ArrayList();
                    }
                }
                // Nulling the logic forces a new one in the next pass. RemoveAt(0) moves the next
                // shipment to the head of the queue that GetPathFile reads.
                m_oViewReportingLogic = null;
                m_alShipmentsCloned.RemoveAt(0);
            }
            this.Cursor = Cursors.Default;
            // The queue is refilled from the original list, so a later View or Print click starts
            // again at the first shipment. The early return above leaves the queue untouched
            // because nothing was removed from it.
            m_alShipmentsCloned = m_alShipments.CloneMe();
        }

        /// <summary>
        /// Handles the reporting logic's path event: it writes the XML data source for one report
        /// and returns the file path. Data always comes from m_alShipmentsCloned[0], the shipment
        /// of the current RunReports pass, wrapped in a one-item ShipmentList. type is compared
        /// with the SchedulerActiveReportTypes values cast to int. Types without a case, such as
        /// ship date communication, write no file here, yet the path is still returned.
        /// </summary>
        public string GetPathFile(int type, IActiveReport oIActiveReport)
        {
            string destDirectoryName = typeof(AdvancedShippingControl).Assembly.Location;
            // The folder is the text before the last directory separator of the assembly location
            // of AdvancedShippingControl. A literal backslash and a new GUID follow, giving
            // "<assembly folder>\<new GUID>.xml", so every call gets a distinct file.
            string xmlPath = destDirectoryName.Substring(0, destDirectoryName.LastIndexOf(Path.DirectorySeparatorChar)) + "\\" + Guid.NewGuid().ToString() + ".xml";

            using (new ViewPerformanceTimer("GetPathFile", "Finished generating report XML"))
            {
                try
                {
                    switch (type)
                    {
                        case (int)SchedulerActiveReportTypes.ShippingManifest:
                            ShipmentList manifestShipments = new ShipmentList();
                            manifestShipments.Add(m_alShipmentsCloned[0]);
                            // Manifest XML is produced by ReportingShared from the single current
                            // shipment and the report's ViewID.
                            ReportingShared.GenerateShippingManifestXmlAll(xmlPath, manifestShipments, oIActiveReport.ViewID, type, m_oDataAccess);
                            break;
                        case (int)SchedulerActiveReportTypes.ExceptionReport:
                            ShipmentList exceptionShipments = new ShipmentList();
                            exceptionShipments.Add(m_alShipmentsCloned[0]);
                            // Exception XML is produced in this class, where ViewID picks between
                            // the default view and the user's view.
                            GenerateExceptionReportXml(xmlPath, exceptionShipments, oIActiveReport.ViewID, type);
                            break;
                        case (int)SchedulerActiveReportTypes.PackingSlip:
                            Paperwork paperwork = m_oPaperwork;
                            ShipmentList packingSlipShipments = new ShipmentList();
                            packingSlipShipments.Add(m_alShipmentsCloned[0]);
                            // Packing slip XML is written by the shared Paperwork instance with
                            // the Top location.
                            paperwork.GeneratePackingSlip(packingSlipShipments, xmlPath, oIActiveReport.ViewID, Paperwork.PaperWorkLocation.Top, type);
                            break;
                    }

                    // For reports marked GenerateDataSourceOnly, the file just written is read
                    // back, ReportingHelper.AddDataSourceInfo edits the text through ref, and the
                    // result overwrites the same file.
                    SchedulerActiveReport report = oIActiveReport as SchedulerActiveReport;
                    if (report != null && report.GenerateDataSourceOnly)
                    {
                        string reportXml;
                        using (StreamReader reader = new StreamReader(xmlPath))
                        {
                            reportXml = reader.ReadToEnd();
                        }
                        ReportingHelper.AddDataSourceInfo(ref reportXml, report, m_oUser, m_oDataAccess);
                        using (StreamWriter sw = new StreamWriter(xmlPath))
                        {
                            sw.Write(reportXml);
                        }
                    }
                }
                catch (Exception caughtException)
                {
                    // Any failure during generation is shown in the ErrorHandler dialog and then
                    // swallowed. The path is still returned, even when the file was never written
                    // or is incomplete.
                    ErrorHandler errorHandler = new ErrorHandler(caughtException);
                    errorHandler.ShowDialog();
                    errorHandler.Dispose();
                }
                return xmlPath;
            }
        }

        /// <summary>
        /// Collects the group IDs of every shipment into the out list and builds a matching filter
        /// string. Two groups give "WorkOrderGroupID in('id1','id2')": each ID is followed by a
        /// comma, and the last character is cut before ")" is added. With no groups the cut
        /// character is the opening parenthesis, giving "WorkOrderGroupID in)". RunReports calls
        /// this only when m_EmptyShipment is false, so its list always holds at least one ID.
        /// </summary>
        private static string GetWorkOrderGroupsFromShipment(ShipmentList oShipmentList, out List<Guid> oWorkOrderGroupIDs)
        {
            string idString = "WorkOrderGroupID in(";
            oWorkOrderGroupIDs = new List<Guid>();

            for (int idxShipment = 0; idxShipment < oShipmentList.Count; idxShipment++)
            {
                Shipment shipment = oShipmentList[idxShipment];
                for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
                {
                    WorkOrderGroup group = shipment.WorkOrderGroups[idxWorkOrderGroup];
                    oWorkOrderGroupIDs.Add(group.ID);
                    idString += "'" + group.ID.ToString() + "',";
                }
            }

            idString = idString.Substring(0, idString.Length - 1) + ")";

            return idString;
        }

        /// <summary>
        /// Writes the exception report XML for the given shipments to Path. With ViewID 0, the
        /// default packing slip view is used and work orders are filtered, counted and sorted here.
        /// Otherwise the user's view fields are appended to the default ones, and rows are written
        /// in the order the view holds them, with the custom field values added to each work order.
        /// </summary>
        private void GenerateExceptionReportXml(string Path, ShipmentList oShipmentList, int ViewID, int Type)
        {
            int startIndexWorkOrders = 0;
            IView viewOrders;

            // startIndexWorkOrders records how many default fields precede the user's fields;
            // GenerateWorkOrder uses it to find where the custom fields start. With ViewID 0 it
            // stays 0.
            if (ViewID != 0)
            {
                // Both branches start from the same default view. The DealerSystem setting is
                // passed on to decide that view's fields.
                viewOrders = ShippingView.GenerateDefaultViewPackingSlip(m_oDataAccess.SchedulerConfiguration.DealerSystem);
                startIndexWorkOrders = viewOrders.Fields.Count;

                IView userView = m_oDataAccess.GetViewByID(ViewID);
                viewOrders.Fields.AddRange(userView.Fields);
            }
            else
            {
                viewOrders = ShippingView.GenerateDefaultViewPackingSlip(m_oDataAccess.SchedulerConfiguration.DealerSystem);
            }
            // ViewItems is emptied before GetOrdersForWorkOrderGroup receives the view, and
            // everything below reads work orders from ViewItems.
            viewOrders.ViewItems.Clear();

            List<Guid> orderGroups = new List<Guid>();
            // Only the out list of group IDs is used here; the returned filter string is
            // discarded.
            GetWorkOrderGroupsFromShipment(oShipmentList, out orderGroups);
            m_oDataAccess.GetOrdersForWorkOrderGroup(viewOrders, orderGroups, string.Empty, Type);

            // The finally block closes the writer, so the file handle is released even if writing
            // fails part way.
            XmlTextWriter myXmlTextWriter = new XmlTextWriter(Path, null);
            myXmlTextWriter.Formatting = Formatting.Indented;
            try
            {

            myXmlTextWriter.WriteStartElement("ExceptionReports");
            for (int idxShipment = 0; idxShipment < oShipmentList.Count; idxShipment++)
            {
                Shipment shipment = oShipmentList[idxShipment];

                WorkOrderList wrkDisplayedOrders = new WorkOrderList();
                // For the default view, a work order is kept only if its group belongs to this
                // shipment. Completed ones increment that group's QuantityManufactured, which
                // GenerateWorkOrder writes out. For example, three work orders of group G with two
                // Complete leave G.QuantityManufactured at 2.
                if (ViewID == 0)
                {
                    for (int i = 0; i < viewOrders.ViewItems.Count; i++)
                    {
                        WorkOrder workOrder = ((WorkOrderViewTag)viewOrders.ViewItems[i].Tag).WorkOrder;
                        for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
                        {
                            WorkOrderGroup group = shipment.WorkOrderGroups[idxWorkOrderGroup];
                            if (workOrder.WorkOrderGroupID == group.ID)
                            {
                                wrkDisplayedOrders.Add(workOrder);
                                if (workOrder.CurrentScheduledStatus == ScheduledStatus.Complete)
                                {
                                    group.QuantityManufactured++;
                                }
                                break;
                            }
                        }
                    }

                    //  Sort work orders based on configuration settings of number of digits and numeric vs. string.
                    wrkDisplayedOrders.ClearSortOrder();
                    // Sort keys apply in the order they are added: descending drop number first
                    // when configured, then shipping integration ID, quote number and work order
                    // number.
                    if (m_oDataAccess.SchedulerConfiguration.DropNumDescExceptionReport)
                    {
                        wrkDisplayedOrders.AddSortColumn(new WorkOrder.clsSortByDropNumberDesc());
                    }
                    wrkDisplayedOrders.AddSortColumn(WorkOrder.SortByShippingIntegrationID);
                    wrkDisplayedOrders.AddSortColumn(WorkOrder.SortByQuoteNumber);
                    wrkDisplayedOrders.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
                    wrkDisplayedOrders = wrkDisplayedOrders.SortMe();
                }

                // Each shipment gets one ExceptionReport element holding a Header with the
                // shipment fields and a WorkOrders list. The two end calls after the branches
                // close WorkOrders and then ExceptionReport.
                myXmlTextWriter.WriteStartElement("ExceptionReport");
                myXmlTextWriter.WriteStartElement("Header", null);
                GenerateShipmentInfo(myXmlTextWriter, shipment);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("WorkOrders", null);

                // ids holds the line item IDs already seen in the current run of one group. It is
                // cleared whenever the group changes, so each line item is taken once per run.
                List<Guid> ids = new List<Guid>();
                WorkOrderGroup currentGroup = new WorkOrderGroup();
                WorkOrderGroupList newGroups = new WorkOrderGroupList();
                if (ViewID == 0)
                {
                    for (int idxWorkOrder = 0; idxWorkOrder < wrkDisplayedOrders.Count; idxWorkOrder++)
                    {
                        WorkOrder workOrder = wrkDisplayedOrders[idxWorkOrder];
                        bool exists = false;
                        // A change of group ID searches the shipment's groups. If a match is
                        // found, that group object becomes current and takes the order's comment.
                        // Otherwise the loop ends on a new empty WorkOrderGroup that carries the
                        // comment. The list is sorted by the keys above rather than by group, so a
                        // group whose orders are not adjacent is looked up again and its comment
                        // starts over.
                        if (currentGroup.ID != workOrder.WorkOrderGroupID)
                        {
                            ids.Clear();
                            for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
                            {
                                currentGroup = shipment.WorkOrderGroups[idxWorkOrderGroup];
                                if (workOrder.WorkOrderGroupID == currentGroup.ID)
                                {
                                    currentGroup.Comment = workOrder.Comment;
                                    break;
                                }
                                currentGroup = new WorkOrderGroup();
                                currentGroup.Comment = workOrder.Comment;
                            }
                        }
                        else
                        {
                            // Consecutive orders of the same group add their non-empty comments on
                            // new lines, so comments "A" and "B" give "A", a newline, then "B".
                            if (workOrder.Comment.Length > 0)
                            {
                                if (currentGroup.Comment.Length > 0)
                                {
                                    currentGroup.Comment += Environment.NewLine;
                                }
                                currentGroup.Comment += workOrder.Comment;
                            }
                        }

                        for (int idx = 0; idx < ids.Count; idx++)
                        {
                            if (workOrder.LineItemID == ids[idx])
                            {
                                exists = true;
                                break;
                            }
                        }
                        // The first order of each new line item is added to the current group's
                        // WorkOrders, and the group is appended to newGroups. A group therefore
                        // appears in newGroups once per distinct line item in its run. A found
                        // group is the shipment's own object, so its WorkOrders list grows here.
                        if (!exists)
                        {
                            ids.Add(workOrder.LineItemID);
                            currentGroup.WorkOrders.Add(workOrder);
                            newGroups.Add(currentGroup);
                        }
                    }

                    // Each newGroups entry whose loaded quantity differs from its quantity is
                    // written, using the first work order in its WorkOrders list.
                    for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < newGroups.Count; idxWorkOrderGroup++)
                    {
                        WorkOrderGroup group = newGroups[idxWorkOrderGroup];
                        WorkOrder workOrder = group.WorkOrders[0];

                        if (group.QuantityLoaded != group.Quantity)
                        {
                            myXmlTextWriter.WriteStartElement("WorkOrder", null);
                            GenerateWorkOrder(myXmlTextWriter, workOrder, group, shipment);
                            myXmlTextWriter.WriteEndElement();
                        }
                    }
                }
                else
                {
                    // With a user view, rows are taken in view order, without the sort or the
                    // manufactured count. The first occurrence of each line item within a group
                    // run is written when that group's QuantityLoaded differs from its Quantity.
                    // It goes through the overload that also writes the custom fields.
                    for (int itemIdx = 0; itemIdx < viewOrders.ViewItems.Count; itemIdx++)
                    {
                        ViewItem item = viewOrders.ViewItems[itemIdx];
                        WorkOrder order = ((WorkOrderViewTag)item.Tag).WorkOrder;

                        bool exists = false;

                        if (currentGroup.ID != order.WorkOrderGroupID)
                        {
                            ids.Clear();
                            for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
                            {
                                currentGroup = shipment.WorkOrderGroups[idxWorkOrderGroup];
                                if (order.WorkOrderGroupID == currentGroup.ID)
                                {
                                    break;
                                }
                                // When no shipment group matches, currentGroup ends as a new
                                // WorkOrderGroup, and its own quantities decide whether the row is
                                // written.
                                currentGroup = new WorkOrderGroup();
                            }
                        }

                        for (int idx = 0; idx < ids.Count; idx++)
                        {
                            if (order.LineItemID == ids[idx])
                            {
                                exists = true;
                                break;
                            }
                        }
                        if (!exists)
                        {
                            ids.Add(order.LineItemID);

                            if (currentGroup.QuantityLoaded != currentGroup.Quantity)
                            {
                                myXmlTextWriter.WriteStartElement("WorkOrder", null);
                                GenerateWorkOrder(myXmlTextWriter, currentGroup, item, viewOrders, startIndexWorkOrders, shipment);
                                myXmlTextWriter.WriteEndElement();
                            }
                        }
                    }
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteEndElement();
            }

            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.Flush();
            }
            finally
            {
                myXmlTextWriter.Close();
            }
            myXmlTextWriter = null;

            // QuantityManufactured was raised on the shipments' own groups above, so it is reset
            // to zero here. Without the reset, a later run would add to the old counts.
            for (int idxShipment = 0; idxShipment < oShipmentList.Count; idxShipment++)
            {
                Shipment shipment = oShipmentList[idxShipment];
                for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
                {
                    WorkOrderGroup group = shipment.WorkOrderGroups[idxWorkOrderGroup];
                    group.QuantityManufactured = 0;
                }
            }
        }

        /// <summary>
        /// Writes one ExceptionReport element for a single shipment directly from its groups, onto
        /// a writer owned by the caller. Groups without work orders are skipped, and each group
        /// with a load difference is written from its first work order. It does no sorting,
        /// counting or comment merging, and it leaves closing the writer to the caller.
        /// </summary>
        private void GenerateExceptionReportXml(ref XmlTextWriter myXmlTextWriter, Shipment shipment)
        {     
            myXmlTextWriter.WriteStartElement("ExceptionReport");
            myXmlTextWriter.WriteStartElement("Header", null);
            GenerateShipmentInfo(myXmlTextWriter, shipment);
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteStartElement("WorkOrders", null);

            for (int idxWorkOrderGroup = 0; idxWorkOrderGroup < shipment.WorkOrderGroups.Count; idxWorkOrderGroup++)
            {
                WorkOrderGroup group = shipment.WorkOrderGroups[idxWorkOrderGroup];
                if (group.WorkOrders.Count > 0)
                {
                    WorkOrder workOrder = group.WorkOrders[0];

                    if (group.QuantityLoaded != group.Quantity)
                    {
                        myXmlTextWriter.WriteStartElement("WorkOrder", null);
                        GenerateWorkOrder(myXmlTextWriter, workOrder, group, shipment);
                        myXmlTextWriter.WriteEndElement();
                    }
                }
            }
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes the shipment header fields as child elements of the element the caller opened.
        /// Unset dates (DateTime.MinValue) produce empty elements rather than a date.
        /// </summary>
        private static void GenerateShipmentInfo(XmlTextWriter myXmlTextWriter, Shipment shipment)
        {
            myXmlTextWriter.WriteStartElement("Number");
            myXmlTextWriter.WriteString(shipment.ShipmentNumber.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(shipment.Name);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShipZone");
            myXmlTextWriter.WriteString(shipment.ShippingZone);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShipMethod");
            myXmlTextWriter.WriteString(shipment.ShippingMethod);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("TrackingNumber");
            myXmlTextWriter.WriteString(shipment.TrackingNumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShipDate");
            if (shipment.ShipDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(shipment.ShipDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("LoadDate");
            if (shipment.LoadDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(shipment.LoadDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Notes");
            myXmlTextWriter.WriteString(shipment.Notes);

            myXmlTextWriter.WriteEndElement();

            // Internal shipments get "Internal"-prefixed element names for the dock number and
            // driver fields, so a report layout has to read whichever name matches the shipment
            // type.
            myXmlTextWriter.WriteStartElement(shipment.IsInternal ? "InternalShipmentDockNumber" : "ShipmentDockNumber");
            myXmlTextWriter.WriteString(shipment.DockNumber.ToString());

            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement(shipment.IsInternal ? "InternalShipmentDriverName" : "ShipmentDriverName");
            myXmlTextWriter.WriteString(shipment.DriverNameConcatenated);

            myXmlTextWriter.WriteEndElement();

            // Driver phone, mobile and email come from GetDriverInfo only when the shipment has a
            // driver ID; otherwise a newly constructed DriverData is written as is. This static
            // method reaches the data layer through the static m_oDataAccess field.
            DriverData di = new DriverData();
            if (shipment.DriverID != Guid.Empty)
            {
                di = m_oDataAccess.GetDriverInfo(shipment.DriverID);
            }

            myXmlTextWriter.WriteStartElement(shipment.IsInternal ? "InternalShipmentDriverPhone" : "ShipmentDriverPhone");
            myXmlTextWriter.WriteString(di.Phone);

            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteStartElement(shipment.IsInternal ? "InternalShipmentDriverMobilePhone" : "ShipmentDriverMobilePhone");
            myXmlTextWriter.WriteString(di.CellPhoneNumber);

            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteStartElement(shipment.IsInternal ? "InternalShipmentDriverEmail" : "ShipmentDriverEmail");
            myXmlTextWriter.WriteString(di.Email);

            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes every child element of one WorkOrder entry from the order and its group; the
        /// caller opens and closes the WorkOrder element around it. Values read from the quote
        /// header come from the parsed QuoteHeader XML, and an empty or null header leaves
        /// quoteHeaderDoc empty.
        /// </summary>
        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, WorkOrder order, WorkOrderGroup group, Shipment shipment)
        {
            XmlDocument quoteHeaderDoc = new XmlDocument();
            // A non-empty header must be well-formed XML, because LoadXml throws XmlException
            // otherwise.
            if (!string.IsNullOrEmpty(order.QuoteHeader))
            {
                quoteHeaderDoc.LoadXml(order.QuoteHeader);
            }

            myXmlTextWriter.WriteStartElement("SalesOrderNumber", null);
            myXmlTextWriter.WriteString(order.SalesOrderNumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Warehouse", null);
            myXmlTextWriter.WriteString(order.Warehouse);
            myXmlTextWriter.WriteEndElement();
            //Remove any split numbers from the order number
            string work_order_number = order.WorkOrderNumber;
            // Everything from the first space on is dropped, so "10452 2" becomes "10452". Numbers
            // without a space pass through unchanged.
            if (work_order_number.IndexOf(" ") >= 0)
            {
                work_order_number = work_order_number.Substring(0, work_order_number.IndexOf(" "));
            }
            myXmlTextWriter.WriteStartElement("LineItemNumber", null);
            myXmlTextWriter.WriteString(order.LineNumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("WorkOrderNumber", null);
            myXmlTextWriter.WriteString(work_order_number);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Series");
            myXmlTextWriter.WriteString(order.Series);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ContainerCode", null);
            myXmlTextWriter.WriteString(group.ContainerCode);
            myXmlTextWriter.WriteEndElement();

            // Customer uses ClientBillName, a different property from the BillName written in
            // BillTo.
            myXmlTextWriter.WriteStartElement("Customer");
            myXmlTextWriter.WriteString(order.ClientBillName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("JobName");
            myXmlTextWriter.WriteString(order.JobName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("RequestedDate");
            if (order.RequestDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.RequestDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CompletedDate");
            if (order.CompletedDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.CompletedDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("OrderDate");
            if (order.OrderDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.OrderDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("TrackingNumber");
            if (order.TrackingNumber != "")
            {
                myXmlTextWriter.WriteString(order.TrackingNumber);
            }
            myXmlTextWriter.WriteEndElement();

            // Comment is the group comment, which the default-view path merges from the group's
            // orders. WOComment is this order's own comment. Each is left empty when it equals "".
            myXmlTextWriter.WriteStartElement("Comment");
            if (group.Comment != "")
            {
                myXmlTextWriter.WriteString(group.Comment);
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("WOComment");
            if (order.Comment != "")
            {
                myXmlTextWriter.WriteString(order.Comment);
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("BillTo");

            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.BillName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.BillAddress1);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.BillAddress2);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.BillAddress3);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.BillCity);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.BillState);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.BillZip);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.BillPhone);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.BillFax);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteEndElement();

            // SoldTo is filled from the Shipping* properties and also carries ShippingComment from
            // the quote header; the second end call after that comment closes SoldTo.
            myXmlTextWriter.WriteStartElement("SoldTo");

            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.ShippingName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.ShippingAddress1);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.ShippingAddress2);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.ShippingAddress3);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.ShippingCity);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.ShippingState);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.ShippingZip);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.ShippingPhone);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.ShippingFax);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShippingComment", null);
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "shipcomment"));
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShipTo");

            // For an internal shipment whose receiving branch row is found, the branch address
            // replaces the order's Ship* properties before they are written, and Address3 is
            // blanked. This changes the order object itself, so anything that reads it later sees
            // the branch address.
            if (shipment.IsInternal)
            {
                //
                // Overwrite Ship-To info with the information
                // from the branch.
                //
                DataTable branchInfo = null;

                // A receiving branch ID of 0 skips the lookup, so the order's own ship-to address
                // is written.
                if (shipment.ReceivingBranchID != 0)
                {
                    branchInfo = m_oDataAccess.GetBranch(shipment.ReceivingBranchID);
                }

                if (branchInfo != null && branchInfo.Rows.Count > 0)
                {
                    order.ShipName = branchInfo.Rows[0]["Name"].ToString();
                    order.ShipAddress1 = branchInfo.Rows[0]["Address1"].ToString();
                    order.ShipAddress2 = branchInfo.Rows[0]["Address2"].ToString();
                    order.ShipAddress3 = string.Empty;
                    order.ShipCity = branchInfo.Rows[0]["City"].ToString();
                    order.ShipState = branchInfo.Rows[0]["State"].ToString();
                    order.ShipZip = branchInfo.Rows[0]["Zip"].ToString();
                    order.ShipFax = branchInfo.Rows[0]["Fax"].ToString();
                    order.ShipPhone = branchInfo.Rows[0]["Phone"].ToString();
                }
            }

            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.ShipName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.ShipAddress1);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.ShipAddress2);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.ShipAddress3);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.ShipCity);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.ShipState);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.ShipZip);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.ShipPhone);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.ShipFax);
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShippingMethod");
            myXmlTextWriter.WriteString(order.WOShippingMethod);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("SalesTerms");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "salesterms"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Supplied");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "supplied"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Screen");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "screen"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Freight");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "freight"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("PONumber");
            myXmlTextWriter.WriteString(order.PONumber);
            myXmlTextWriter.WriteEndElement();

            // QuantityOrdered is the order's quantity, while ShipQuantity and LoadQuantity come
            // from the group. The exception report writes an entry only when those two group
            // values differ.
            myXmlTextWriter.WriteStartElement("QuantityOrdered");
            myXmlTextWriter.WriteString(order.Quantity.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("DropNumber");
            myXmlTextWriter.WriteString(order.DropNumber.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShipQuantity");
            myXmlTextWriter.WriteString(group.Quantity.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("LoadQuantity");
            myXmlTextWriter.WriteString(group.QuantityLoaded.ToString());
            myXmlTextWriter.WriteEndElement();

            // Back orders are counted for this shipment and line item by the data access layer,
            // and the double is written with its default ToString.
            double numberOfBackOrdersForLineItem =
                m_oDataAccess.GetNumberOfBackOrdersForLineItemOnShipment(shipment.ID, order.LineItemID);

            myXmlTextWriter.WriteStartElement("QuantityBackOrdered");
            myXmlTextWriter.WriteString(numberOfBackOrdersForLineItem.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShippedWOQuantityAllShipments");
            myXmlTextWriter.WriteString(order.QuantityShipped.ToString());
            myXmlTextWriter.WriteEndElement();

            // This is the quantity not yet shipped across all shipments: 10 ordered with 4 shipped
            // writes 6.
            double WOQuantityNotShipped = order.Quantity - order.QuantityShipped;
            myXmlTextWriter.WriteStartElement("WOQuantityNotShipped");
            myXmlTextWriter.WriteString(WOQuantityNotShipped.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Description");
            myXmlTextWriter.WriteString(order.Description);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Image");
            myXmlTextWriter.WriteString(order.LineItemImage.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("LIMImage");
            myXmlTextWriter.WriteString(order.LineItemMasterImage.ToString());
            myXmlTextWriter.WriteEndElement();

            // WriteRaw inserts the reformatted extra data as is, without escaping, so it must
            // already be well-formed XML for the output file to load.
            myXmlTextWriter.WriteRaw(m_oDataAccess.ReformatExtraData(order.ExtraDataXML.ToString()));

            // This holds the count made in GenerateExceptionReportXml for the default view, before
            // that method resets it to zero.
            myXmlTextWriter.WriteStartElement("QuantityManufactured", null);
            myXmlTextWriter.WriteString(group.QuantityManufactured.ToString());
            myXmlTextWriter.WriteEndElement();

            // The "N" format uses the current culture with group separators and two decimals, so
            // 1234.5 becomes "1,234.50" under en-US.
            myXmlTextWriter.WriteStartElement("CustomerPrice");
            myXmlTextWriter.WriteString(order.CustomerPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CustomerExtendedPrice");
            myXmlTextWriter.WriteString(order.CustomerExtendedPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("SalesPerson");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderDoc, "salesperson"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("RoomComment");
            myXmlTextWriter.WriteString(order.Room);
            myXmlTextWriter.WriteEndElement();

            // Purchase order fields are written only for dealer systems, so the set of elements
            // depends on configuration.
            if (m_oDataAccess.SchedulerConfiguration.DealerSystem)
            {
                myXmlTextWriter.WriteStartElement("PONumbers");
                myXmlTextWriter.WriteString(order.PONumbers);
                myXmlTextWriter.WriteEndElement();
                
                myXmlTextWriter.WriteStartElement("POVendor");
                myXmlTextWriter.WriteString(order.POVendor);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("POExpectedDate");
                myXmlTextWriter.WriteString(order.POExpectedDate);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("LastReceivedDate");
                myXmlTextWriter.WriteString(order.LastReceivedDate);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("ActualReceivedDate");
                myXmlTextWriter.WriteString(order.ActualReceivedDate);
                myXmlTextWriter.WriteEndElement();
            }

            // Assembly details are added only when split assemblies are allowed and the group has
            // at least one sequence; otherwise no Assemblies element appears.
            if (m_oDataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                List<AssemblySequence> assemblySequences = m_oDataAccess.GetAssemblySequencesByWorkOrderGroupID(order.WorkOrderGroupID);

                if (assemblySequences.Count > 0)
                {
                    myXmlTextWriter.WriteStartElement("Assemblies");
                    foreach (AssemblySequence assemblySequence in assemblySequences)
                    {
                        myXmlTextWriter.WriteStartElement("Assembly");

                        myXmlTextWriter.WriteStartElement("Name");
                        myXmlTextWriter.WriteString(assemblySequence.AssemblyName);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("SequenceNumber");
                        myXmlTextWriter.WriteString(assemblySequence.SequenceNumber.ToString());
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("WorkOrderNumber");
                        myXmlTextWriter.WriteString(assemblySequence.WorkOrderNumber);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("Description");
                        myXmlTextWriter.WriteString(assemblySequence.AssemblyDescription);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("IsLoaded");
                        myXmlTextWriter.WriteString(assemblySequence.IsLoaded.ToString());
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Writes the standard fields first. Then it writes one element per custom view field,
        /// named after the field and holding the row's value for it. The custom fields are taken to
        /// be the last fields of the view, starting at iStartFrom.
        /// </summary>
        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, 
                                       WorkOrderGroup group,
                                       ViewItem oViewItem, 
                                       IView oView,
                                       int iStartFrom,
                                       Shipment shipment)
        {
            WorkOrder order = ((WorkOrderViewTag)oViewItem.Tag).WorkOrder;
            GenerateWorkOrder(myXmlTextWriter, order, group, shipment);

            // Checkbox fields among the default fields are counted because the row's values are
            // offset from the view's fields by that many. For example, 10 default fields including
            // 2 checkboxes, plus 3 custom fields, make 13 view fields. A row with 11 values then
            // reads values 8 to 10 and pairs them with view fields 10 to 12.
            int countOfCheckFields = 0;
            for (int i = 0; i < iStartFrom; i++)
            {
                if (oView.Fields[i].FieldType == ViewFieldType.Checkbox)
                {
                    countOfCheckFields++;
                }
            }

            //
            // NOTE: WE ASSUME ALL OF THE CUSTOM FIELDS GO LAST
            //

            int numberOfCustomFields = oView.Fields.Count - iStartFrom;

            for (int idxField = oViewItem.Fields.Count - numberOfCustomFields; idxField < oViewItem.Fields.Count; idxField++)
            {
                IViewValue field = oViewItem.Fields[idxField];
                ViewField viewField = oView.Fields[idxField + countOfCheckFields];
                //Labels can have any character so we escape them
                myXmlTextWriter.WriteStartElement(EscapeXMLStartElement(viewField.Name.Trim()), null);
                // WriteString escapes markup characters in the value, whereas characters in the
                // element name are stripped beforehand.
                myXmlTextWriter.WriteString(field.Value);
                myXmlTextWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Strips a fixed set of characters from a field name so it can serve as an element name;
        /// "Unit Price (ea)" becomes "UnitPriceea". Characters outside that set, such as a leading
        /// digit or a colon, are kept.
        /// </summary>
        private static string EscapeXMLStartElement(string strValue)
        {
            // Characters that cannot appear in an element name are removed.
            strValue = strValue.Replace("&", "");
            strValue = strValue.Replace("<", "");
            strValue = strValue.Replace(">", "");
            strValue = strValue.Replace("\"", "");
            strValue = strValue.Replace("'", "");
            strValue = strValue.Replace(" ", "");
            strValue = strValue.Replace("(", "");
            strValue = strValue.Replace(")", "");
            strValue = strValue.Replace(@"/", "");
            strValue= strValue.Replace(@"\", @"");
            strValue = strValue.Replace(@",", @"");
            strValue = strValue.Replace(@"#", @"");
            return strValue;
        }

        /// <summary>
        /// Writes the ship date communication XML from the data access layer for one quote to a new
        /// GUID-named file beside the AdvancedShippingControl assembly. It returns that path for
        /// AddDataSourcePath. The writer adds nothing of its own, so the file content is exactly
        /// the returned string.
        /// </summary>
        private string CreateShipDateCommunicationXML(Guid QuoteID)
        {
            string destDirectoryName = typeof(AdvancedShippingControl).Assembly.Location;
            string xmlPath = destDirectoryName.Substring(0, destDirectoryName.LastIndexOf(Path.DirectorySeparatorChar)) + "\\" +
                Guid.NewGuid().ToString() + ".xml";

            XmlTextWriter myXmlTextWriter = new XmlTextWriter(xmlPath, null);
            using (new ViewPerformanceTimer("CreateShipDateCommunicationXML", "Finished generating ship date communication XML"))
            {
                myXmlTextWriter.WriteRaw(m_oDataAccess.GetShipDateCommunicationXML(QuoteID, false));

                myXmlTextWriter.Flush();
                myXmlTextWriter.Close();
                myXmlTextWriter = null;
            }

            return xmlPath;
        }

        /// <summary>
        /// Applies the check box to all four selectors, including ones on removed tabs. RunReports
        /// ignores those selectors because it reads only the ones whose tab is still present.
        /// </summary>
        private void chkSelectall_CheckedChanged(object sender, EventArgs e)
        {
            shippingManifestReportSelector.CheckAllListItems = chkSelectall.Checked;
            exceptionReportSelector.CheckAllListItems = chkSelectall.Checked;
            packingSlipReportSelector.CheckAllListItems = chkSelectall.Checked;
            shipDateCommunicationReportSelector.CheckAllListItems = chkSelectall.Checked;
        }

        private void btnPrintReport_Click(object sender, EventArgs e)
        {
            // Prints straight away; printed flags are then set for each checked manifest or
            // packing slip type.
            RunReports(false);
        }

        private void btnViewReport_Click(object sender, EventArgs e)
        {
            // Opens the reports in the viewer; printed flags are set only if the user prints from
            // it.
            RunReports(true);
        }

        private void ShippingReportSelection_FormClosing(object sender, FormClosingEventArgs e)
        {
            //delete the temp files created for the report
            foreach (ViewReportingLogic reportingLogic in m_oUsedReportingLogics)
            {
                // Every ViewReportingLogic created during the form's life is kept in
                // m_oUsedReportingLogics, so files from all View and Print runs are deleted here,
                // not just those of the last run.
                reportingLogic.DeleteDataSourceFiles();
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			// Designer components are released only on an explicit Dispose, not from a finalizer.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ShippingReportSelection));
			this.tcReports = new System.Windows.Forms.TabControl();
			this.tpShippingManifest = new System.Windows.Forms.TabPage();
			this.splitconShippingManifest = new System.Windows.Forms.SplitContainer();
			this.shippingManifestReportSelector = new ZALDETIA.SchedulerNET.ShippingRevised.ShippingReportTypeSelector();
			this.lblShippingManifestError = new System.Windows.Forms.Label();
			this.tpPackingSlip = new System.Windows.Forms.TabPage();
			this.splitconPackingSlip = new System.Windows.Forms.SplitContainer();
			this.packingSlipReportSelector = new ZALDETIA.SchedulerNET.ShippingRevised.ShippingReportTypeSelector();
			this.lblPackingSlipError = new System.Windows.Forms.Label();
			this.tpExceptionReport = new System.Windows.Forms.TabPage();
			this.splitconException = new System.Windows.Forms.SplitContainer();
			this.exceptionReportSelector = new ZALDETIA.SchedulerNET.ShippingRevised.ShippingReportTypeSelector();
			this.lblExceptionReportError = new System.Windows.Forms.Label();
			this.tpShipDateCommunication = new System.Windows.Forms.TabPage();
			this.splitconShipDate = new System.Windows.Forms.SplitContainer();
			this.shipDateCommunicationReportSelector = new ZALDETIA.SchedulerNET.ShippingRevised.ShippingReportTypeSelector();
			this.lblShipDateCommunicationError = new System.Windows.Forms.Label();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnViewReport = new System.Windows.Forms.Button();
			this.chkSelectall = new System.Windows.Forms.CheckBox();
			this.btnPrintReport = new System.Windows.Forms.Button();
			this.tcReports.SuspendLayout();
			this.tpShippingManifest.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconShippingManifest)).BeginInit();
			this.splitconShippingManifest.Panel1.SuspendLayout();
			this.splitconShippingManifest.Panel2.SuspendLayout();
			this.splitconShippingManifest.SuspendLayout();
			this.tpPackingSlip.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconPackingSlip)).BeginInit();
			this.splitconPackingSlip.Panel1.SuspendLayout();
			this.splitconPackingSlip.Panel2.SuspendLayout();
			this.splitconPackingSlip.SuspendLayout();
			this.tpExceptionReport.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconException)).BeginInit();
			this.splitconException.Panel1.SuspendLayout();
			this.splitconException.Panel2.SuspendLayout();
			this.splitconException.SuspendLayout();
			this.tpShipDateCommunication.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconShipDate)).BeginInit();
			this.splitconShipDate.Panel1.SuspendLayout();
			this.splitconShipDate.Panel2.SuspendLayout();
			this.splitconShipDate.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// tcReports
			// 
			this.tcReports.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tcReports.Controls.Add(this.tpShippingManifest);
			this.tcReports.Controls.Add(this.tpPackingSlip);
			this.tcReports.Controls.Add(this.tpExceptionReport);
			this.tcReports.Controls.Add(this.tpShipDateCommunication);
			this.tcReports.Location = new System.Drawing.Point(0, 0);
			this.tcReports.Name = "tcReports";
			this.tcReports.SelectedIndex = 0;
			this.tcReports.Size = new System.Drawing.Size(550, 302);
			this.tcReports.TabIndex = 0;
			// 
			// tpShippingManifest
			// 
			this.tpShippingManifest.Controls.Add(this.splitconShippingManifest);
			this.tpShippingManifest.Location = new System.Drawing.Point(4, 22);
			this.tpShippingManifest.Name = "tpShippingManifest";
			this.tpShippingManifest.Padding = new System.Windows.Forms.Padding(3);
			this.tpShippingManifest.Size = new System.Drawing.Size(542, 276);
			this.tpShippingManifest.TabIndex = 0;
			this.tpShippingManifest.Text = "Shipping Manifest";
			this.tpShippingManifest.UseVisualStyleBackColor = true;
			// 
			// splitconShippingManifest
			// 
			this.splitconShippingManifest.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitconShippingManifest.Location = new System.Drawing.Point(0, 0);
			this.splitconShippingManifest.Name = "splitconShippingManifest";
			this.splitconShippingManifest.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitconShippingManifest.Panel1
			// 
			this.splitconShippingManifest.Panel1.Controls.Add(this.shippingManifestReportSelector);
			// 
			// splitconShippingManifest.Panel2
			// 
			this.splitconShippingManifest.Panel2.Controls.Add(this.lblShippingManifestError);
			this.splitconShippingManifest.Panel2Collapsed = true;
			this.splitconShippingManifest.Size = new System.Drawing.Size(539, 276);
			this.splitconShippingManifest.SplitterDistance = 77;
			this.splitconShippingManifest.TabIndex = 6;
			// 
			// shippingManifestReportSelector
			// 
			this.shippingManifestReportSelector.CheckAllListItems = false;
			this.shippingManifestReportSelector.Dock = System.Windows.Forms.DockStyle.Fill;
			this.shippingManifestReportSelector.Location = new System.Drawing.Point(0, 0);
			this.shippingManifestReportSelector.Name = "shippingManifestReportSelector";
			this.shippingManifestReportSelector.Size = new System.Drawing.Size(539, 276);
			this.shippingManifestReportSelector.TabIndex = 0;
			// 
			// lblShippingManifestError
			// 
			this.lblShippingManifestError.AutoSize = true;
			this.lblShippingManifestError.Location = new System.Drawing.Point(164, 77);
			this.lblShippingManifestError.Name = "lblShippingManifestError";
			this.lblShippingManifestError.Size = new System.Drawing.Size(223, 13);
			this.lblShippingManifestError.TabIndex = 0;
			this.lblShippingManifestError.Text = "There are no Shipping Manifest reports found.";
			// 
			// tpPackingSlip
			// 
			this.tpPackingSlip.Controls.Add(this.splitconPackingSlip);
			this.tpPackingSlip.Location = new System.Drawing.Point(4, 22);
			this.tpPackingSlip.Name = "tpPackingSlip";
			this.tpPackingSlip.Padding = new System.Windows.Forms.Padding(3);
			this.tpPackingSlip.Size = new System.Drawing.Size(542, 276);
			this.tpPackingSlip.TabIndex = 2;
			this.tpPackingSlip.Text = "Packing Slip";
			this.tpPackingSlip.UseVisualStyleBackColor = true;
			// 
			// splitconPackingSlip
			// 
			this.splitconPackingSlip.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitconPackingSlip.Location = new System.Drawing.Point(0, 0);
			this.splitconPackingSlip.Name = "splitconPackingSlip";
			this.splitconPackingSlip.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitconPackingSlip.Panel1
			// 
			this.splitconPackingSlip.Panel1.Controls.Add(this.packingSlipReportSelector);
			// 
			// splitconPackingSlip.Panel2
			// 
			this.splitconPackingSlip.Panel2.Controls.Add(this.lblPackingSlipError);
			this.splitconPackingSlip.Panel2Collapsed = true;
			this.splitconPackingSlip.Size = new System.Drawing.Size(539, 276);
			this.splitconPackingSlip.SplitterDistance = 77;
			this.splitconPackingSlip.TabIndex = 7;
			// 
			// packingSlipReportSelector
			// 
			this.packingSlipReportSelector.CheckAllListItems = false;
			this.packingSlipReportSelector.Dock = System.Windows.Forms.DockStyle.Fill;
			this.packingSlipReportSelector.Location = new System.Drawing.Point(0, 0);
			this.packingSlipReportSelector.Name = "packingSlipReportSelector";
			this.packingSlipReportSelector.Size = new System.Drawing.Size(539, 276);
			this.packingSlipReportSelector.TabIndex = 2;
			// 
			// lblPackingSlipError
			// 
			this.lblPackingSlipError.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblPackingSlipError.AutoSize = true;
			this.lblPackingSlipError.Location = new System.Drawing.Point(164, 77);
			this.lblPackingSlipError.Name = "lblPackingSlipError";
			this.lblPackingSlipError.Size = new System.Drawing.Size(198, 13);
			this.lblPackingSlipError.TabIndex = 1;
			this.lblPackingSlipError.Text = "There are no Packing Slip reports found.";
			// 
			// tpExceptionReport
			// 
			this.tpExceptionReport.Controls.Add(this.splitconException);
			this.tpExceptionReport.Location = new System.Drawing.Point(4, 22);
			this.tpExceptionReport.Name = "tpExceptionReport";
			this.tpExceptionReport.Padding = new System.Windows.Forms.Padding(3);
			this.tpExceptionReport.Size = new System.Drawing.Size(542, 276);
			this.tpExceptionReport.TabIndex = 1;
			this.tpExceptionReport.Text = "Exception Report";
			this.tpExceptionReport.UseVisualStyleBackColor = true;
			// 
			// splitconException
			// 
			this.splitconException.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitconException.Location = new System.Drawing.Point(0, 0);
			this.splitconException.Name = "splitconException";
			this.splitconException.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitconException.Panel1
			// 
			this.splitconException.Panel1.Controls.Add(this.exceptionReportSelector);
			// 
			// splitconException.Panel2
			// 
			this.splitconException.Panel2.Controls.Add(this.lblExceptionReportError);
			this.splitconException.Panel2Collapsed = true;
			this.splitconException.Size = new System.Drawing.Size(539, 276);
			this.splitconException.SplitterDistance = 77;
			this.splitconException.TabIndex = 7;
			// 
			// exceptionReportSelector
			// 
			this.exceptionReportSelector.CheckAllListItems = false;
			this.exceptionReportSelector.Dock = System.Windows.Forms.DockStyle.Fill;
			this.exceptionReportSelector.Location = new System.Drawing.Point(0, 0);
			this.exceptionReportSelector.Name = "exceptionReportSelector";
			this.exceptionReportSelector.Size = new System.Drawing.Size(539, 276);
			this.exceptionReportSelector.TabIndex = 2;
			// 
			// lblExceptionReportError
			// 
			this.lblExceptionReportError.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblExceptionReportError.AutoSize = true;
			this.lblExceptionReportError.Location = new System.Drawing.Point(164, 77);
			this.lblExceptionReportError.Name = "lblExceptionReportError";
			this.lblExceptionReportError.Size = new System.Drawing.Size(186, 13);
			this.lblExceptionReportError.TabIndex = 0;
			this.lblExceptionReportError.Text = "There are no Exception reports found.";
			// 
			// tpShipDateCommunication
			// 
			this.tpShipDateCommunication.Controls.Add(this.splitconShipDate);
			this.tpShipDateCommunication.Location = new System.Drawing.Point(4, 22);
			this.tpShipDateCommunication.Name = "tpShipDateCommunication";
			this.tpShipDateCommunication.Padding = new System.Windows.Forms.Padding(3);
			this.tpShipDateCommunication.Size = new System.Drawing.Size(542, 276);
			this.tpShipDateCommunication.TabIndex = 3;
			this.tpShipDateCommunication.Text = "Ship Date Communication";
			this.tpShipDateCommunication.UseVisualStyleBackColor = true;
			// 
			// splitconShipDate
			// 
			this.splitconShipDate.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitconShipDate.Location = new System.Drawing.Point(0, 0);
			this.splitconShipDate.Name = "splitconShipDate";
			this.splitconShipDate.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitconShipDate.Panel1
			// 
			this.splitconShipDate.Panel1.Controls.Add(this.shipDateCommunicationReportSelector);
			// 
			// splitconShipDate.Panel2
			// 
			this.splitconShipDate.Panel2.Controls.Add(this.lblShipDateCommunicationError);
			this.splitconShipDate.Panel2Collapsed = true;
			this.splitconShipDate.Size = new System.Drawing.Size(539, 276);
			this.splitconShipDate.SplitterDistance = 77;
			this.splitconShipDate.TabIndex = 7;
			// 
			// shipDateCommunicationReportSelector
			// 
			this.shipDateCommunicationReportSelector.CheckAllListItems = false;
			this.shipDateCommunicationReportSelector.Dock = System.Windows.Forms.DockStyle.Fill;
			this.shipDateCommunicationReportSelector.Location = new System.Drawing.Point(0, 0);
			this.shipDateCommunicationReportSelector.Name = "shipDateCommunicationReportSelector";
			this.shipDateCommunicationReportSelector.Size = new System.Drawing.Size(539, 276);
			this.shipDateCommunicationReportSelector.TabIndex = 2;
			// 
			// lblShipDateCommunicationError
			// 
			this.lblShipDateCommunicationError.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblShipDateCommunicationError.AutoSize = true;
			this.lblShipDateCommunicationError.Location = new System.Drawing.Point(164, 77);
			this.lblShipDateCommunicationError.Name = "lblShipDateCommunicationError";
			this.lblShipDateCommunicationError.Size = new System.Drawing.Size(261, 13);
			this.lblShipDateCommunicationError.TabIndex = 0;
			this.lblShipDateCommunicationError.Text = "There are no Ship Date Communication reports found.";
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnClose);
			this.pnlBottom.Controls.Add(this.btnViewReport);
			this.pnlBottom.Controls.Add(this.chkSelectall);
			this.pnlBottom.Controls.Add(this.btnPrintReport);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Location = new System.Drawing.Point(0, 301);
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(550, 35);
			this.pnlBottom.TabIndex = 8;
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(472, 7);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(75, 23);
			this.btnClose.TabIndex = 3;
			this.btnClose.Text = "&Close";
			this.btnClose.UseVisualStyleBackColor = true;
			// 
			// btnViewReport
			// 
			this.btnViewReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnViewReport.Location = new System.Drawing.Point(391, 7);
			this.btnViewReport.Name = "btnViewReport";
			this.btnViewReport.Size = new System.Drawing.Size(75, 23);
			this.btnViewReport.TabIndex = 2;
			this.btnViewReport.Text = "&View";
			this.btnViewReport.UseVisualStyleBackColor = true;
			this.btnViewReport.Click += new System.EventHandler(this.btnViewReport_Click);
			// 
			// chkSelectall
			// 
			this.chkSelectall.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.chkSelectall.AutoSize = true;
			this.chkSelectall.BackColor = System.Drawing.SystemColors.Control;
			this.chkSelectall.Location = new System.Drawing.Point(3, 11);
			this.chkSelectall.Name = "chkSelectall";
			this.chkSelectall.Size = new System.Drawing.Size(69, 17);
			this.chkSelectall.TabIndex = 0;
			this.chkSelectall.Text = "Select all";
			this.chkSelectall.UseVisualStyleBackColor = false;
			this.chkSelectall.CheckedChanged += new System.EventHandler(this.chkSelectall_CheckedChanged);
			// 
			// btnPrintReport
			// 
			this.btnPrintReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnPrintReport.Location = new System.Drawing.Point(310, 7);
			this.btnPrintReport.Name = "btnPrintReport";
			this.btnPrintReport.Size = new System.Drawing.Size(75, 23);
			this.btnPrintReport.TabIndex = 1;
			this.btnPrintReport.Text = "&Print";
			this.btnPrintReport.UseVisualStyleBackColor = true;
			this.btnPrintReport.Click += new System.EventHandler(this.btnPrintReport_Click);
			// 
			// ShippingReportSelection
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(550, 336);
			this.Controls.Add(this.pnlBottom);
			this.Controls.Add(this.tcReports);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(566, 374);
			this.Name = "ShippingReportSelection";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select Report(s) for Shipment";
			this.FormClosing += new FormClosingEventHandler(ShippingReportSelection_FormClosing);
			this.tcReports.ResumeLayout(false);
			this.tpShippingManifest.ResumeLayout(false);
			this.splitconShippingManifest.Panel1.ResumeLayout(false);
			this.splitconShippingManifest.Panel2.ResumeLayout(false);
			this.splitconShippingManifest.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconShippingManifest)).EndInit();
			this.splitconShippingManifest.ResumeLayout(false);
			this.tpPackingSlip.ResumeLayout(false);
			this.splitconPackingSlip.Panel1.ResumeLayout(false);
			this.splitconPackingSlip.Panel2.ResumeLayout(false);
			this.splitconPackingSlip.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconPackingSlip)).EndInit();
			this.splitconPackingSlip.ResumeLayout(false);
			this.tpExceptionReport.ResumeLayout(false);
			this.splitconException.Panel1.ResumeLayout(false);
			this.splitconException.Panel2.ResumeLayout(false);
			this.splitconException.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconException)).EndInit();
			this.splitconException.ResumeLayout(false);
			this.tpShipDateCommunication.ResumeLayout(false);
			this.splitconShipDate.Panel1.ResumeLayout(false);
			this.splitconShipDate.Panel2.ResumeLayout(false);
			this.splitconShipDate.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitconShipDate)).EndInit();
			this.splitconShipDate.ResumeLayout(false);
			this.pnlBottom.ResumeLayout(false);
			this.pnlBottom.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

        #region Members
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TabControl tcReports;
		private System.Windows.Forms.TabPage tpShippingManifest;
		private System.Windows.Forms.TabPage tpExceptionReport;
        private System.Windows.Forms.TabPage tpPackingSlip;
        private System.Windows.Forms.TabPage tpShipDateCommunication;
		private System.Windows.Forms.SplitContainer splitconShippingManifest;
        private System.Windows.Forms.Label lblShippingManifestError;
        private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnViewReport;
		private System.Windows.Forms.CheckBox chkSelectall;
        private System.Windows.Forms.Button btnPrintReport;
        private ShippingReportTypeSelector shippingManifestReportSelector;
        private System.Windows.Forms.SplitContainer splitconException;
        private ShippingReportTypeSelector exceptionReportSelector;
        private System.Windows.Forms.Label lblExceptionReportError;
        private System.Windows.Forms.SplitContainer splitconPackingSlip;
        private ShippingReportTypeSelector packingSlipReportSelector;
        private System.Windows.Forms.SplitContainer splitconShipDate;
        private ShippingReportTypeSelector shipDateCommunicationReportSelector;
        private System.Windows.Forms.Label lblShipDateCommunicationError;
        private System.Windows.Forms.Label lblPackingSlipError;

        /// <summary>
        /// The shipments exactly as passed to Initialize. They are never drained and are used for
        /// the title, the counts, the printed-flag updates and the RunReports loop.
        /// </summary>
        private ShipmentList m_alShipments;
        /// <summary>
        /// Working queue for GetPathFile. RunReports removes its head after each shipment and
        /// refills it from m_alShipments when it finishes.
        /// </summary>
        private ShipmentList m_alShipmentsCloned = new ShipmentList();
        /// <summary>
        /// Static, so it is shared by every instance of this form, and each Initialize call
        /// replaces it for all of them. The static GenerateShipmentInfo reads it.
        /// </summary>
        private static BaseDataAccess m_oDataAccess;
        private clsUser m_oUser;
        private Paperwork m_oPaperwork;
        /// <summary>
        /// Logic for the shipment currently being run; it is null between RunReports passes.
        /// </summary>
        private ViewReportingLogic m_oViewReportingLogic;
        /// <summary>
        /// Grows by one per shipment per View or Print click and is kept until the form closes.
        /// </summary>
        private List<ViewReportingLogic> m_oUsedReportingLogics = new List<ViewReportingLogic>();
        /// <summary>
        /// Stays true until Initialize finds a shipment with at least one work order group. It
        /// guards the printed-flag updates in RunReports.
        /// </summary>
        private bool m_EmptyShipment = true;
        #endregion
   
	}
}
