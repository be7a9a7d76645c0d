/*
 * Builds and prints shipping manifest reports, and writes the XML data those reports read.
 * PrintReport writes an XML report layout to a temporary file next to the data file and loads it.
 * It binds the layout to that data file, attaches sub-report layouts, merges the saved printer and
 * page settings with the caller's, and prints. GenerateShippingManifestXmlAll turns a list of
 * shipments into a ShippingManifests document, with one ShippingManifest per shipment holding a
 * Header and its WorkOrders. It reads orders through the shared BaseDataAccess and writes each
 * order through a GenerateWorkOrder overload. The data access object must be assigned through
 * DataAccess before generating manifests, because every step there goes through it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using ZALDETIA.SchedulerNET;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;

using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.Document;
using DataDynamics.ActiveReports.DataSources;

using ZALDETIA.Errorhandler;


namespace ReportingShared
{
    public class ReportingShared
    {
        /// <summary>
        /// Shared source of configuration, views and lookups for the whole class. It may stay null
        /// for printing, where it only decides where sub-report layouts come from. Manifest
        /// generation dereferences it on almost every step.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;

        public ReportingShared()
        {
        }

        /// <summary>
        /// Must be set before GenerateShippingManifestXmlAll is called. For PrintReport, leaving it
        /// null makes sub-reports resolve from the caller's AllActiveReports list instead of the
        /// database.
        /// </summary>
        public BaseDataAccess DataAccess
        {
            get { return m_oDataAccess; }
            set { m_oDataAccess = value; }
        }

        #region "Print Report"

        /// <summary>
        /// Path is the XML data file the report binds to, and its folder is also used for the
        /// temporary layout file. XMLDefinition is the layout text, and RecordSetPattern selects
        /// the repeating records. The two serialized setting strings may be empty, in which case
        /// the caller's PrinterSetting is used as is. The method returns true on success. On
        /// failure it shows an error dialog and returns false, unless InBackground is true, in
        /// which case the exception propagates and false is never returned.
        /// </summary>
        public bool PrintReport(string Path, string ReportName,  string XMLDefinition, string RecordSetPattern, ArrayList AllActiveReports, PrinterSettings PrinterSetting, bool InBackground, string sReportPrinterSettings, string sReportPageSettings)
        {
            // Only the catch blocks change this to false.
            bool Ret = true;
            try
            {
                // The report gets a "ItemBag" named item before its layout is loaded, so scripts
                // in the layout can refer to that name.
                ActiveReport rpt = new ActiveReport();

                rpt.AddNamedItem("ItemBag", new ReportItemBag());

                // Takes everything up to and including the last backslash. For example,
                // "C:\Data\manifest.xml" gives "C:\Data\". A Path with no backslash makes
                // LastIndexOf return -1, so Substring throws and the error is reported through the
                // catch blocks.
                string strLocation = Path.Substring(0, Path.LastIndexOf(@"\")) + @"\";
                FileInfo fi = new FileInfo(strLocation + "temp.rpx");

                // A leftover temp.rpx from an earlier run is removed, so the layout loaded next is
                // the one just written.
                if (fi.Exists) { fi.Delete(); }

                // The layout text goes through a file because LoadLayout is called with a file
                // path here. The writer is closed before loading so the whole text is on disk.
                StreamWriter sw = fi.CreateText();
                sw.Write(XMLDefinition);
                sw.Close();

                rpt.LoadLayout(strLocation + "temp.rpx");

                // The temporary file is removed right after loading, because the sub-report
                // helpers reuse the same temp.rpx name.
                fi.Delete();

                XMLDataSource xmlDS = new XMLDataSource();
                xmlDS.RecordsetPattern = RecordSetPattern;
                xmlDS.FileURL = Path;

                rpt.DataSource = xmlDS;

                // With data access available, sub-report layouts come from the database, including
                // nested ones. Without it, only the caller's list is searched. When the database
                // returns none, LoadSubReports is skipped and sub-report controls keep whatever
                // report they already had.
                if (m_oDataAccess != null)
                {
                    ArrayList oSubReports = GetSubReports(Path, rpt);
                    if (oSubReports.Count > 0)
                    {
                        LoadSubReports(Path, rpt, oSubReports);
                    }
                }
                else
                {
                    LoadSubReports(Path, rpt, AllActiveReports);
                }

                // The license has to be applied before Run and before the document is printed.
                rpt.SetLicense("<ACTIVEREPORTS_LICENSE_KEY>");

                //Ask always if no printer in list
                rpt.Document.Printer.PrinterName = string.Empty;
              
                //Document Name
                rpt.Document.Name = ReportName;

                //Run Report 
                rpt.Run();

                // The saved printer settings replace the caller's object, but they keep the
                // caller's chosen printer name and copy count. A report can carry its own paper
                // options while still printing where and as many times as the user asked.
                if (sReportPrinterSettings.Length > 0)
                {
                    PrinterSettings ReportPrinterSettings = new PrinterSettings();
                    ReportPrinterSettings = Printers.DeserializeReportPrinterSettings(sReportPrinterSettings);
                    ReportPrinterSettings.PrinterName = PrinterSetting.PrinterName;
                    ReportPrinterSettings.Copies = PrinterSetting.Copies;
                    PrinterSetting = ReportPrinterSettings;
                }

                // Only the colour, orientation, paper size, paper source and resolution are taken
                // from the saved page settings. Margins are always taken from the report layout
                // below.
                if (sReportPageSettings.Length > 0)
                {
                    PageSettings ReportPageSettings = new PageSettings();
                    ReportPageSettings = Printers.DeserializeReportPageSettings(sReportPageSettings);
                    PrinterSetting.DefaultPageSettings.Color = ReportPageSettings.Color;
                    PrinterSetting.DefaultPageSettings.Landscape = ReportPageSettings.Landscape;
                    PrinterSetting.DefaultPageSettings.PaperSize = ReportPageSettings.PaperSize;
                    PrinterSetting.DefaultPageSettings.PaperSource = ReportPageSettings.PaperSource;
                    PrinterSetting.DefaultPageSettings.PrinterResolution = ReportPageSettings.PrinterResolution;
                }

                // System.Drawing.Printing margins are in hundredths of an inch, hence the factor
                // of 100 on the report's margins. For example, a report margin of 0.75 becomes 75.
                // The cast truncates, so 0.755 also gives 75.
                PrinterSetting.DefaultPageSettings.Margins.Bottom = (int)(rpt.PageSettings.Margins.Bottom * 100);
                PrinterSetting.DefaultPageSettings.Margins.Top = (int)(rpt.PageSettings.Margins.Top * 100);
                PrinterSetting.DefaultPageSettings.Margins.Left = (int)(rpt.PageSettings.Margins.Left * 100);
                PrinterSetting.DefaultPageSettings.Margins.Right = (int)(rpt.PageSettings.Margins.Right * 100);

                // The merged settings are applied after Run, so the rendered pages are printed
                // with them.
                rpt.Document.Printer.PrinterSettings = PrinterSetting;

                //Print Document without display
                rpt.Document.Print(false, false, false);
            }
            catch (TargetInvocationException ex)
            {
                // Both handlers behave the same way. In the foreground the user sees the error and
                // the method returns false. In the background the exception goes to the caller.
                Ret = false;
                if (!InBackground)
                {
                    ErrorHandler errHandlerForm = new ErrorHandler(ex);
                    errHandlerForm.ShowDialog();
                }
                else
                    throw ex;
            }
            catch (Exception ex)
            {
                Ret = false;
                if (!InBackground)
                {
                    ErrorHandler errHandlerForm = new ErrorHandler(ex);
                    errHandlerForm.ShowDialog();
                }
                else
                    throw ex;
            }
            return Ret;
        }

        /// <summary>
        /// Collects the sub-report definitions that a report needs from the database, following
        /// nested sub-reports to any depth. The result is a flat list: first the definitions
        /// fetched for this report's own SubReport controls, then, for each of those in turn,
        /// everything found inside it. Nothing removes repeats. The passed report is only read.
        /// Returns an empty list when the report has no SubReport controls. Requires m_oDataAccess
        /// to be set.
        /// </summary>
        public ArrayList GetSubReports(string Path, ActiveReport rpt)
        {
            string strLocation = Path.Substring(0, Path.LastIndexOf(@"\")) + @"\";
            // Builds a filter of the form " OR Name = 'X'" for each SubReport control, doubling
            // single quotes inside names. A null ReportName becomes an empty name.
            string strNames = "";

            ArrayList SubReports = new ArrayList();
            ArrayList MoreSubReports = new ArrayList();

            foreach (Section S in rpt.Sections)
            {
                if (S.Controls != null && S.Controls.Count > 0)
                {
                    foreach (ARControl ctl in S.Controls)
                    {
                        if (ctl is SubReport)
                        {
                            SubReport sr = (SubReport)ctl;
                            strNames = strNames + " OR Name = '" + (sr.ReportName ?? "").Replace("'", "''") + "'";
                        }
                    }
                }
            }

            if (strNames.Length > 0)
            {
                // Drops the leading " OR". For example, " OR Name = 'A' OR Name = 'B'" becomes "
                // Name = 'A' OR Name = 'B'".
                strNames = strNames.Substring(3);
                SubReports = m_oDataAccess.GetAllScheduleActiveSubReports(strNames);
                // The nested results are appended to a copy, because SubReports is being
                // enumerated in the loop below and must not change during it.
                MoreSubReports = (ArrayList)SubReports.Clone(); 

                foreach (SchedulerActiveReport oSubReport in SubReports)
                {
                    // Each fetched definition is loaded into a throwaway report just so its own
                    // SubReport controls can be searched by the recursive call.
                    ActiveReport SubRpt = new ActiveReport();
                    SubRpt.AddNamedItem("ItemBag", new ReportItemBag());

                    // CreateText overwrites any existing temp.rpx. The file is deleted after each
                    // load, so the single name can be reused for every definition in turn.
                    FileInfo fi = new FileInfo(strLocation + "temp.rpx");
                    StreamWriter sw = fi.CreateText();
                    sw.Write(oSubReport.Definition);
                    sw.Close();

                    SubRpt.LoadLayout(strLocation + "temp.rpx");

                    fi.Delete();

                    XMLDataSource xmlDS = new XMLDataSource();
                    xmlDS.RecordsetPattern = oSubReport.RecordSetPattern;
                    xmlDS.FileURL = Path;

                    SubRpt.DataSource = xmlDS;

                    // Recursion ends at a layout with no SubReport controls, because that call
                    // returns an empty list.
                    MoreSubReports.AddRange(GetSubReports(Path, SubRpt));
                }
            }

            return MoreSubReports;
        }

        /// <summary>
        /// Attaches a loaded report to each SubReport control whose ReportName matches an entry's
        /// Name in AllActiveReports, then does the same inside that report. Entries with a null or
        /// empty Definition are ignored. If several entries share a name, each one is loaded in
        /// turn and the last one stays on the control. Controls with no match are left untouched.
        /// The list is read through IActiveReport, so each of its items must be castable to that
        /// interface.
        /// </summary>
        public void LoadSubReports(string Path, ActiveReport rpt, ArrayList AllActiveReports)
        {
            string strLocation = Path.Substring(0, Path.LastIndexOf(@"\")) + @"\";

            foreach (Section S in rpt.Sections)
            {
                if (S.Controls != null && S.Controls.Count > 0)
                {
                    foreach (ARControl ctl in S.Controls)
                    {
                        if (ctl is SubReport)
                        {
                            SubReport sr = (SubReport)ctl;

                            foreach (IActiveReport sr2 in AllActiveReports)
                            {
                                if (sr2.Name == sr.ReportName && sr2.Definition != null && sr2.Definition.Length > 0)
                                {
                                    ActiveReport SubRpt = new ActiveReport();
                                    SubRpt.AddNamedItem("ItemBag", new ReportItemBag());

                                    FileInfo fi = new FileInfo(strLocation + "temp.rpx");
                                    StreamWriter sw = fi.CreateText();
                                    sw.Write(sr2.Definition);
                                    sw.Close();

                                    SubRpt.LoadLayout(strLocation + "temp.rpx");

                                    fi.Delete();

                                    XMLDataSource xmlDS = new XMLDataSource();
                                    xmlDS.RecordsetPattern = sr2.RecordSetPattern;
                                    xmlDS.FileURL = Path;

                                    SubRpt.DataSource = xmlDS;

                                    // The report is attached before the recursive call, so its own
                                    // sub-reports are filled into the same instance the parent now
                                    // uses.
                                    sr.Report = SubRpt;
                                    LoadSubReports(Path, SubRpt, AllActiveReports);
                                }
                            }
                        }
                    }
                }
            }
        }
        #endregion

        #region "Function to Create Document"
        /// <summary>
        /// Passing Guid.Empty as QuoteID turns off the per-quote filtering in the full overload.
        /// </summary>
        public void GenerateShippingManifestXmlAll(string Path, ShipmentList oShipmentList, string ViewID, int Type)
        {
            GenerateShippingManifestXmlAll(Path, oShipmentList, ViewID, Type, Guid.Empty);
        }

        //generate shipping manifest
        public void GenerateShippingManifestXmlAll(string Path, ShipmentList oShipmentList, string ViewID, int Type, Guid QuoteID)
        {
            // Number of fields that belong to the default packing-slip view. It stays 0 when no
            // custom view is given, and the view-based GenerateWorkOrder uses it to tell default
            // columns from custom ones.
            int iStartFrom = 0;
            //take default view
            IView oView;
            // A view is treated as custom only when ViewID is non-empty and is neither "0" nor the
            // empty Guid string. The same three tests pick the branch in the shipment loop below.
            if (!String.IsNullOrEmpty(ViewID) & ViewID != "0" & ViewID != Guid.Empty.ToString())
            {
                oView = ZALDETIA.View.ShippingView.GenerateDefaultViewPackingSlip(m_oDataAccess.SchedulerConfiguration.DealerSystem);
                //save view fields count
                iStartFrom = oView.Fields.Count;

                //take fields from passed view doesn't includes default fields
                IView oTempView = m_oDataAccess.GetView(ViewID);
                // The custom view's fields go after the default ones, so positions from iStartFrom
                // onward are the custom columns.
                oView.Fields.AddRange(oTempView.Fields);
            }
            else
            {
                //take default view
                oView = ZALDETIA.View.ShippingView.GenerateDefaultViewPackingSlip(m_oDataAccess.SchedulerConfiguration.DealerSystem);
            }
            //clear existing collection
            oView.ViewItems.Clear();


            System.Collections.ArrayList oWorkOrderGroupIDs = new ArrayList();
            // Collects every work order group ID across all shipments. The filter string it also
            // returns is not used here.
            GetWorkOrderGroupsFromShipment(oShipmentList, ref oWorkOrderGroupIDs);

            //get the data for order report, to get the order in a category and INCOMPLETE status
            string Filter = "";
            // When enabled, the SQL fragment skips work orders already marked as manifest-printed.
            // ISNULL makes a null flag count as not printed.
            if (m_oDataAccess.SchedulerConfiguration.PreventPrintingShippingPaperworkWhenPrinted == true)
            {
                Filter = " AND ISNULL(WorkOrders.ManifestPrinted,0) = 0 ";
            }
            m_oDataAccess.GetOrdersForWorkOrderGroup(oView, oWorkOrderGroupIDs, Filter, Type);


            //****** Writing XML using XmlTextWriter ******//
            System.Xml.XmlTextWriter myXmlTextWriter = new System.Xml.XmlTextWriter(Path, null);
            try
            {
            myXmlTextWriter.Formatting = System.Xml.Formatting.Indented;



            //*** Write Parent node
            myXmlTextWriter.WriteStartElement("ShippingManifests");
            //Loop thru data and add the data
            for (int i = 0; i < oShipmentList.Count; i++)
            {
                ZALDETIA.SchedulerNET.Shipment oShipment = oShipmentList[i];

                // Work orders of this shipment in print order. They are filled and sorted only on
                // the default-view path.
                WorkOrderList oSortedList = new WorkOrderList();
                if (!String.IsNullOrEmpty(ViewID) && ViewID != "0" && ViewID != Guid.Empty.ToString())
                {
                }
                else
                {
                    WorkOrderViewTag clsWorkOrderTag;
                    // Keeps only the view rows whose work order belongs to one of this shipment's
                    // groups. Each row is added at most once, because the inner loop breaks on the
                    // first matching group.
                    foreach (ViewItem oViewItem in oView.ViewItems)
                    {
                        clsWorkOrderTag = (WorkOrderViewTag)oViewItem.Tag;
                        WorkOrder cWorkOrder = clsWorkOrderTag.WorkOrder;
                        for (int j = 0; j < oShipment.WorkOrderGroups.Count; j++)
                        {
                            WorkOrderGroup cWorkOrderGroup = oShipment.WorkOrderGroups[j];
                            if (cWorkOrder.WorkOrderGroupID == cWorkOrderGroup.ID)
                            {
                                oSortedList.Add(cWorkOrder);
                                break;
                            }
                        }
                    }
                    // The sort order is drop number (descending or ascending, depending on
                    // configuration), then quote number, line number and work order number. SortMe
                    // returns a new list, which replaces the unsorted one.
                    oSortedList.ClearSortOrder();
                    if (m_oDataAccess.SchedulerConfiguration.DropNumDescShippingManifest)
                    {
                        oSortedList.AddSortColumn(new WorkOrder.clsSortByDropNumberDesc());
                    }
                    else
                    {
                        oSortedList.AddSortColumn(WorkOrder.SortByDropNumber);
                    }
                    oSortedList.AddSortColumn(WorkOrder.SortByQuoteNumber);
                    oSortedList.AddSortColumn(WorkOrder.SortByLineNumber);
                    oSortedList.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
                    oSortedList = oSortedList.SortMe();
                }

                //create shipemnt node
                myXmlTextWriter.WriteStartElement("ShippingManifest");

                //create header node that we will use inside header file for internal sub-report
                myXmlTextWriter.WriteStartElement("Header", null);
                // The Header element carries the shipment-level fields for the report's internal
                // header sub-report.
                ReportingHelper.GenerateShipmentInfo(myXmlTextWriter, oShipment);
                myXmlTextWriter.WriteEndElement();

                // Line item IDs already written for the current run of work orders in one group.
                // It is cleared whenever the group changes, so duplicates are only caught within
                // consecutive orders of the same group.
                ArrayList arLineItemIDsAdded = new ArrayList();

                myXmlTextWriter.WriteStartElement("WorkOrders", null);
                // Current group while walking the sorted orders. It starts as a fresh object, so
                // the first order always takes the group-change branch when its group ID differs
                // from that new object's ID.
                WorkOrderGroup clsWorkOrderGroup = new WorkOrderGroup();
                WorkOrderGroupList oWorkOrderGroupList = new WorkOrderGroupList();
                // Filled in step with oWorkOrderGroupList, so index j of both lists refers to one
                // accepted order and the group it was paired with.
                List<WorkOrder> oAcceptedWorkOrders = new List<WorkOrder>();

                if (String.IsNullOrEmpty(ViewID) || ViewID == "0" || ViewID == Guid.Empty.ToString())
                {
                    //create workorder node to create inernal subreport for workorders
                    for (int j = 0; j < oSortedList.Count; j++)
                    {

                        WorkOrder cWorkOrder = oSortedList[j];
                        bool bFound = false;
                        if (clsWorkOrderGroup.ID != cWorkOrder.WorkOrderGroupID)
                        {
                            arLineItemIDsAdded.Clear();
                            // Looks the order's group up in the shipment and overwrites that
                            // group's comment with the order's own comment. If no group matches,
                            // the loop ends holding a new WorkOrderGroup that carries only the
                            // comment.
                            for (int k = 0; k < oShipment.WorkOrderGroups.Count; k++)
                            {
                                clsWorkOrderGroup = oShipment.WorkOrderGroups[k];
                                //get workorderGroup in we are in
                                if (cWorkOrder.WorkOrderGroupID == clsWorkOrderGroup.ID)
                                {
                                    //update comment
                                    clsWorkOrderGroup.Comment = cWorkOrder.Comment;
                                    //workOrderGroup found
                                    break;
                                }
                                else
                                {
                                    //create new and add...; it might be not added because sometimes column SHIPMENT_WORKORDERGROUP has relations
                                    //with workordergoups that is not related with workorder
                                    clsWorkOrderGroup = new WorkOrderGroup();
                                    clsWorkOrderGroup.Comment = cWorkOrder.Comment;
                                }
                            }
                        }
                        else if (cWorkOrder.Comment.Length > 0)
                        {
                            // Later orders of the same group add their comments on new lines. For
                            // example, comments "A" and "B" in one group give "A", a newline, then
                            // "B". Because the group object is shared, every WorkOrder element of
                            // that group written below shows the final combined comment.
                            if (clsWorkOrderGroup.Comment.Length > 0)
                            {
                                clsWorkOrderGroup.Comment += System.Environment.NewLine;
                            }
                            clsWorkOrderGroup.Comment += cWorkOrder.Comment;
                        }

                        //if not added (perhaps workorder in ulity and was repained to preview printed second time
                        for (int k = 0; k < arLineItemIDsAdded.Count; k++)
                        {
                            // IDs are compared as strings, because the list holds boxed values of
                            // LineItemID's type.
                            if (cWorkOrder.LineItemID.ToString() == System.Convert.ToString(arLineItemIDsAdded[k]))
                            {
                                bFound = true;
                                break;
                            }
                        }
                        if (!bFound)
                        {
                            arLineItemIDsAdded.Add(cWorkOrder.LineItemID);

                            clsWorkOrderGroup.WorkOrders.Add(cWorkOrder);
                            oAcceptedWorkOrders.Add(cWorkOrder);
                            // The same group object may be added once for each of its accepted
                            // orders. That is why the parallel oAcceptedWorkOrders list pairs them
                            // by index.
                            oWorkOrderGroupList.Add(clsWorkOrderGroup);
                        }
                    }

                    // Writing happens only after all orders are grouped, so group comments are
                    // complete by the time they are written.
                    for (int j = 0; j < oWorkOrderGroupList.Count; j++)
                    {

                        WorkOrderGroup cWorkOrderGroup = oWorkOrderGroupList[j];
                        // Each entry in the group list writes the work order accepted with it.
                        WorkOrder cWorkOrder = oAcceptedWorkOrders[j];
                        //if process from sales order, need to check quoteID
                        if (QuoteID != Guid.Empty)
                        {
                            // A missing QuoteID is looked up from the line item and stored on the
                            // work order, so it is fetched only once. The returned string must
                            // parse as a Guid, or the Guid constructor throws.
                            if (cWorkOrder.QuoteID == Guid.Empty)
                            {
                                List<string> oLineItemIDs = new List<string>();
                                oLineItemIDs.Add(cWorkOrder.LineItemID.ToString());
                                cWorkOrder.QuoteID = new Guid(m_oDataAccess.GetQuoteIDForLineItems(oLineItemIDs));
                            }
                            if (cWorkOrder.QuoteID != QuoteID)
                                continue;
                        }
                        myXmlTextWriter.WriteStartElement("WorkOrder", null);
                        GenerateWorkOrder(myXmlTextWriter, cWorkOrder, cWorkOrderGroup, oShipment);
                        myXmlTextWriter.WriteEndElement();
                    }
                }
                else
                {
                    // Custom-view path: rows are taken in view order without sorting, and every
                    // view row is considered for each shipment. Quote filtering happens before the
                    // duplicate check here, while the default path applies it only when writing.
                    foreach (ViewItem oViewItem in oView.ViewItems)
                    {
                        ZALDETIA.View.WorkOrderViewTag oWorkOrderViewTag = (ZALDETIA.View.WorkOrderViewTag)oViewItem.Tag;
                        WorkOrder clsWorkOrder = oWorkOrderViewTag.WorkOrder;
                        //if process from sales order, need to check quoteID
                        if (QuoteID != Guid.Empty)
                        {
                            if (clsWorkOrder.QuoteID == Guid.Empty)
                            {
                                List<string> oLineItemIDs = new List<string>();
                                oLineItemIDs.Add(clsWorkOrder.LineItemID.ToString());
                                clsWorkOrder.QuoteID = new Guid(m_oDataAccess.GetQuoteIDForLineItems(oLineItemIDs));
                            }
                            if (clsWorkOrder.QuoteID != QuoteID)
                                continue;
                        }

                        bool bFound = false;
                        if (clsWorkOrderGroup.ID != clsWorkOrder.WorkOrderGroupID)
                        {
                            arLineItemIDsAdded.Clear();
                            // Finds this order's group in the shipment. If none matches, the loop
                            // ends holding a new blank WorkOrderGroup, whose container code,
                            // quantities and comment are then written as that object holds them.
                            for (int k = 0; k < oShipment.WorkOrderGroups.Count; k++)
                            {
                                clsWorkOrderGroup = oShipment.WorkOrderGroups[k];
                                //get workorderGroup in we are in
                                if (clsWorkOrder.WorkOrderGroupID == clsWorkOrderGroup.ID)
                                {
                                    //workOrderGroup found
                                    break;
                                }
                                else
                                {
                                    //create new and add...; it might be not added because sometimes column SHIPMENT_WORKORDERGROUP has relations
                                    //with workordergoups that is not related with workorder
                                    clsWorkOrderGroup = new WorkOrderGroup();
                                }
                            }
                        }

                        for (int k = 0; k < arLineItemIDsAdded.Count; k++)
                        {
                            if (clsWorkOrder.LineItemID.ToString() == System.Convert.ToString(arLineItemIDsAdded[k]))
                            {
                                bFound = true;
                                break;
                            }
                        }
                        if (!bFound)
                        {
                            arLineItemIDsAdded.Add(clsWorkOrder.LineItemID);
                            myXmlTextWriter.WriteStartElement("WorkOrder", null);
                            // This overload writes the standard fields plus the custom view
                            // columns for the row.
                            GenerateWorkOrder(myXmlTextWriter, clsWorkOrderGroup, oViewItem, oView, iStartFrom, oShipment);
                            myXmlTextWriter.WriteEndElement();
                        }
                    }
                }
                //Clear
                arLineItemIDsAdded = null;

                //closing tags of WorkOrders and ShippingManifest
                myXmlTextWriter.WriteEndElement();
                // The first call closes WorkOrders, and this one closes the current
                // ShippingManifest.
                myXmlTextWriter.WriteEndElement();
            }
            //Closing tag of ShippingManifests    
            myXmlTextWriter.WriteEndElement();

            //finish
            myXmlTextWriter.Flush();
            }
            finally
            {
                // The writer is closed even when a lookup or write throws, so the file handle is
                // released. A failure can leave a partial document at Path.
                myXmlTextWriter.Close();
            }
            myXmlTextWriter = null;
        }


        /// <summary>
        /// Replaces oWorkOrderGroupIDs with a new list of every group ID across the shipments,
        /// keeping repeats. It also returns an IN clause. For example, groups g1 and g2 give
        /// "WorkOrderGroupID in('g1','g2')", with the trailing comma replaced by ")". Each list
        /// item must be a Shipment, or the cast throws.
        /// </summary>
        private string GetWorkOrderGroupsFromShipment(System.Collections.ArrayList oShipmentList, ref System.Collections.ArrayList oWorkOrderGroupIDs)
        {
            string strWorkOrderGroupIDs = "WorkOrderGroupID in(";
            oWorkOrderGroupIDs = new System.Collections.ArrayList();
            for (int i = 0; i < oShipmentList.Count; i++)
            {
                ZALDETIA.SchedulerNET.Shipment oShipment = (ZALDETIA.SchedulerNET.Shipment)oShipmentList[i];
                for (int j = 0; j < oShipment.WorkOrderGroups.Count; j++)
                {
                    WorkOrderGroup oWorkOrderGroup = oShipment.WorkOrderGroups[j];
                    oWorkOrderGroupIDs.Add(oWorkOrderGroup.ID);
                    strWorkOrderGroupIDs = strWorkOrderGroupIDs + "'" + oWorkOrderGroup.ID.ToString() + "',";
                }
            }
            strWorkOrderGroupIDs = strWorkOrderGroupIDs.Substring(0, strWorkOrderGroupIDs.Length - 1) + ")";
            return strWorkOrderGroupIDs;
        }
        

        /// <summary>
        /// Writes the standard fields of one work order as child elements of the caller's open
        /// WorkOrder element. Values come from the order, its group and the shipment, with extra
        /// lookups through m_oDataAccess. The element order here is the order the report's data
        /// sees. For internal shipments it overwrites the order's ship-to address fields.
        /// </summary>
        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, WorkOrder order, WorkOrderGroup group, Shipment shipment)
        {
            // Parsed quote header used for several header-field lookups below. When QuoteHeader is
            // empty the document stays empty and is still passed to those lookups. Malformed
            // header XML makes LoadXml throw.
            XmlDocument oDummy = new XmlDocument();
            // With no resolver, loading does not fetch external resources such as DTDs referenced
            // by the header.
            oDummy.XmlResolver = null;
            if (!string.IsNullOrEmpty(order.QuoteHeader)) { oDummy.LoadXml(order.QuoteHeader); }

            myXmlTextWriter.WriteStartElement("SalesOrderNumber", null);
            myXmlTextWriter.WriteString(order.SalesOrderNumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Warehouse", null);
            myXmlTextWriter.WriteString(order.Warehouse);
            myXmlTextWriter.WriteEndElement();

            string strWONumber = order.WorkOrderNumber;
            // Keeps only the part before the first space. For example, "WO1234 A" is written as
            // "WO1234".
            if (strWONumber.IndexOf(" ")>=0)
            {
                strWONumber = strWONumber.Substring(0,strWONumber.IndexOf(" "));
            }
            
            myXmlTextWriter.WriteStartElement("LineItemNumber", null);
            myXmlTextWriter.WriteString(order.LineNumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("WorkOrderNumber", null);
            myXmlTextWriter.WriteString(strWONumber);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Series");
            myXmlTextWriter.WriteString(order.Series); 
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ContainerCode", null);
            myXmlTextWriter.WriteString(group.ContainerCode);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Customer");
            myXmlTextWriter.WriteString(order.ClientBillName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("JobName");
            myXmlTextWriter.WriteString(order.JobName);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("RequestedDate");
            // DateTime.MinValue means no date, so the element is written empty. Otherwise the date
            // uses the current culture's short date format.
            if (order.RequestDate != DateTime.MinValue) { myXmlTextWriter.WriteString(order.RequestDate.ToShortDateString()); }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CompletedDate");
            if (order.CompletedDate != DateTime.MinValue) { myXmlTextWriter.WriteString(order.CompletedDate.ToShortDateString()); }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("OrderDate");
            if (order.OrderDate != DateTime.MinValue) { myXmlTextWriter.WriteString(order.OrderDate.ToShortDateString()); }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("TrackingNumber");
            // Empty text still produces the element, just with no content. The same holds for the
            // two comment fields below.
            if (order.TrackingNumber != "") { myXmlTextWriter.WriteString(order.TrackingNumber); }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Comment");
            if (group.Comment != "") { myXmlTextWriter.WriteString(group.Comment); }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("WOComment");
            if (order.Comment != "") { myXmlTextWriter.WriteString(order.Comment); }
            myXmlTextWriter.WriteEndElement();

            // BillTo takes the Bill* fields and SoldTo takes the Shipping* fields. ShipTo below
            // uses the separate Ship* fields.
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
            myXmlTextWriter.WriteEndElement();

            //need to overwrite ship info if internal freight
            myXmlTextWriter.WriteStartElement("ShipTo");
            // For internal freight, the destination is the receiving branch. Its first row
            // replaces the order's ship-to fields on the work order object itself, and Address3 is
            // blanked. With a branch ID of 0, or no row found, the order's own ship-to address is
            // written.
            if (shipment.IsInternal)
            {
                DataTable dtBranch = null;
                if (shipment.ReceivingBranchID != 0)
                    dtBranch = m_oDataAccess.GetBranch(shipment.ReceivingBranchID);

                if (dtBranch != null && dtBranch.Rows.Count > 0)
                {
                    order.ShipName = dtBranch.Rows[0]["Name"].ToString();
                    order.ShipAddress1 = dtBranch.Rows[0]["Address1"].ToString();
                    order.ShipAddress2 = dtBranch.Rows[0]["Address2"].ToString();
                    order.ShipAddress3 = String.Empty;
                    order.ShipCity = dtBranch.Rows[0]["City"].ToString();
                    order.ShipState = dtBranch.Rows[0]["State"].ToString();
                    order.ShipZip = dtBranch.Rows[0]["Zip"].ToString();
                    order.ShipFax = dtBranch.Rows[0]["Fax"].ToString();
                    order.ShipPhone = dtBranch.Rows[0]["Phone"].ToString();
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
            myXmlTextWriter.WriteStartElement("ShippingComment", null);
            // The shipping comment is written inside ShipTo, after the address fields.
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "shipcomment"));
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShippingMethod");
            myXmlTextWriter.WriteString(order.WOShippingMethod);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("SalesTerms");
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "salesterms"));
            myXmlTextWriter.WriteEndElement();

            //Missing freight, screen &  supplied on line items
            myXmlTextWriter.WriteStartElement("Supplied");
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "supplied"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Screen");
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "screen"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Freight");
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "freight"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("PONumber");
            myXmlTextWriter.WriteString(order.PONumber);
            myXmlTextWriter.WriteEndElement();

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

            // The back-ordered quantity is looked up for this shipment and line item, not taken
            // from the order.
            double doBackOrderQty = m_oDataAccess.GetNumberOfBackOrdersForLineItemOnShipment(shipment.ID,order.LineItemID);
            myXmlTextWriter.WriteStartElement("QuantityBackOrdered"); 
            myXmlTextWriter.WriteString(doBackOrderQty.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("ShippedWOQuantityAllShipments"); 
            myXmlTextWriter.WriteString(order.QuantityShipped.ToString());
            myXmlTextWriter.WriteEndElement();

            // Quantity still to ship across all shipments. For example, 10 ordered with 4 shipped
            // gives 6.
            double doWOQuantityNotShipped = order.Quantity - order.QuantityShipped;
            myXmlTextWriter.WriteStartElement("WOQuantityNotShipped"); 
            myXmlTextWriter.WriteString(doWOQuantityNotShipped.ToString());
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

            // Written raw, without escaping, so the reformatted extra data must already be a
            // well-formed XML fragment at this point in the WorkOrder element.
            myXmlTextWriter.WriteRaw(m_oDataAccess.ReformatExtraData(order.ExtraDataXML.ToString()));

            myXmlTextWriter.WriteStartElement("QuantityManufactured", null);
            myXmlTextWriter.WriteString(group.QuantityManufactured.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CustomerPrice");
            // The "N" format uses the current culture with two decimals and group separators. For
            // example, 1234.5 gives "1,234.50" under en-US.
            myXmlTextWriter.WriteString(order.CustomerPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CustomerExtendedPrice");
            myXmlTextWriter.WriteString(order.CustomerExtendedPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("SalesPerson");
            myXmlTextWriter.WriteString(m_oDataAccess.GetQuoteHeaderFieldValueByXML(oDummy, "salesperson"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("RoomComment");
            myXmlTextWriter.WriteString(order.Room);
            myXmlTextWriter.WriteEndElement();

            // The purchase-order fields are written only in dealer mode, so a report layout that
            // reads them gets nothing otherwise.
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

            // The Assemblies element appears only when split assemblies are enabled and the
            // order's group has at least one sequence. Each sequence is written as one Assembly
            // element.
            if (m_oDataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                List<AssemblySequence> oAssemblySequences = m_oDataAccess.GetAssemblySequencesByWorkOrderGroupID(order.WorkOrderGroupID);
                if (oAssemblySequences.Count > 0)
                {
                    myXmlTextWriter.WriteStartElement("Assemblies");
                    foreach (AssemblySequence oAssemblySequence in oAssemblySequences)
                    {
                        myXmlTextWriter.WriteStartElement("Assembly");

                        myXmlTextWriter.WriteStartElement("Name");
                        myXmlTextWriter.WriteString(oAssemblySequence.AssemblyName);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("SequenceNumber");
                        myXmlTextWriter.WriteString(oAssemblySequence.SequenceNumber.ToString());
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("WorkOrderNumber");
                        myXmlTextWriter.WriteString(oAssemblySequence.WorkOrderNumber);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("Description");
                        myXmlTextWriter.WriteString(oAssemblySequence.AssemblyDescription);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteStartElement("IsLoaded");
                        myXmlTextWriter.WriteString(oAssemblySequence.IsLoaded.ToString());
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }
            }

        }
        //Overload functions:

        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, WorkOrderGroup group, ViewItem oViewItem, IView oView, int iStartFrom, Shipment shipment)
        {
            WorkOrderViewTag oWorkOrderViewTag = (WorkOrderViewTag)oViewItem.Tag;
            WorkOrder cWorkOrder = oWorkOrderViewTag.WorkOrder;
            GenerateWorkOrder(myXmlTextWriter, cWorkOrder, group, shipment);

            int iTempMergedFields = 0;
            // Counts merged fields among the default ones. The field index below is shifted by
            // this count, which lines view fields up with the row's values when those merged
            // fields have no value slot in the row.
            for (int i = 0; i < iStartFrom; i++)
            {
                ViewField clsViewField = (ViewField)oView.Fields[i];
                if (clsViewField.FieldType == ViewFieldType.MergedField)
                {
                    iTempMergedFields++;
                }
            }

            // Number of custom columns appended after the default fields.
            int iLength = oView.Fields.Count - iStartFrom;

            //create dynamic fields from default saved view
            // (we are beginning from when default view stop)
            for (int i = oViewItem.Fields.Count - iLength; i < oViewItem.Fields.Count; i++)
            {
                IViewValue oViewValue = oViewItem.Fields[i];
                ViewField cField = (ViewField)oView.Fields[i + iTempMergedFields];
                // The column name is trimmed and stripped of disallowed characters to form the
                // element name. The value itself is escaped by WriteString.
                myXmlTextWriter.WriteStartElement(EscapeXMLStartElement(cField.Name.Trim()), null);
                myXmlTextWriter.WriteString(oViewValue.Value);
                myXmlTextWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Turns a view column name into an element name by removing markup characters,
        /// spaces, parentheses, slashes, commas and "#". For example, "Qty (Box) #" becomes
        /// "QtyBox".
        /// </summary>
        private string EscapeXMLStartElement(string strValue)
        {
            // Each call removes every occurrence of one character and inserts nothing, so the
            // order of the calls does not change the result.
            strValue = strValue.Replace("&", "");
            strValue = strValue.Replace("<", "");
            strValue = strValue.Replace(">", "");
            strValue = strValue.Replace("\"", "");
            strValue = strValue.Replace("'", "");
            strValue = strValue.Replace(" ", ""); //we can't have spaces
            strValue = strValue.Replace("(", ""); //we can't have parentheses
            strValue = strValue.Replace(")", ""); //we can't have parentheses
            strValue = strValue.Replace("/", ""); //we can't have forward slash
            strValue = strValue.Replace(@"\", ""); //we can't have backslash
            strValue = strValue.Replace(",", ""); //we can't have commas
            strValue = strValue.Replace("#", ""); //we can't have number symbol
            return strValue;
        }

        #endregion
    }
}
