/*
 * Hosts six tracking views (sales order, line item, work order, assembly, assembly sequence,
 * shipment) stacked in one panel and shows one at a time, with a clickable breadcrumb strip above
 * them. Initialize must run first: it stores the data access, configuration and application
 * objects that every handler reads, wires the child views' drill, climb and action events, and
 * passes each child its security flags. A search or drill event goes through one of the SearchFor
 * methods, which switches the visible view, loads the record, hands it to that view and fills the
 * breadcrumb labels, falling back to the main view when nothing is found. Breadcrumb clicks read
 * an ID from whichever view is visible and rerun the matching search. Action events from the
 * children open modal dialogs or call the data access directly; paperwork printing keeps the
 * schedule and sequence IDs in fields so the report callback can build an XML data file from them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using TormeVex.TerminalServer;
using ZALDETIA.Errorhandler;
using ZALDETIA.GeneralUI;
using ZALDETIA.InventoryManager;
using Container = System.ComponentModel.Container;
using ZALDETIA.SchedulerNET.BarCoding;
using ZALDETIA.SchedulerNET.Properties;
using ZALDETIA.TrackingShared;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tracking
{
  /// <summary>
  ///   Summary description for TrackingDisplayControl.
  /// </summary>
  public class TrackingDisplayControl : UserControl
  {
    /// <summary>
    /// Application object supplying the current user, its security checks and the app
    /// configuration; set by Initialize and read by most handlers.
    /// </summary>
    private clsApplicationObject m_clsAppObject;
    /// <summary>
    /// Data access used for dialogs, work order updates, rush marking and report data, while
    /// m_oDataAccess loads the records the views display.
    /// </summary>
    private BaseDataAccess m_oBaseDataAccess;
    private TrackingDataAccess m_oDataAccess;
    /// <summary>
    /// The assembly sequence IDs and master schedule ID of the last paperwork request;
    /// PrintPaperwork sets both before opening the report chooser because GetDataFromView, reached
    /// through the report logic callback, reads them from here.
    /// </summary>
    private List<int> m_alAssemblySeqIDs = new List<int>();
    /// <summary>
    /// True only after ChangeControlView(int) was called with 3; passed as the shipment flag to
    /// StatusStripVisibility, so the shipment breadcrumb label stays shown while the user drills
    /// into records.
    /// </summary>
    private bool m_bShipmentSearch;
    private int m_sMasterScheduleID;
    /// <summary>
    /// Raw text of the last shipment search, replayed when the shipment breadcrumb label is
    /// clicked.
    /// </summary>
    private string m_sShipmentNum;
    private SchedulerConfiguration m_oSchedulerConfig;
    /// <summary>
    ///   Required designer variable.
    /// </summary>
    private Container components;

    /// <summary>
    /// The six view controls all sit in panel_lower docked Fill, so their Visible property alone
    /// decides which one the user sees.
    /// </summary>
    private TrackingDisplayLineItemControl trackingDisplayLineItemControl1;
    private TrackingDisplayWorkOrderControl trackingDisplayWorkOrderControl1;
    private TrackingDisplayAssemblyControl trackingDisplayAssemblyControl1;
    private Panel panel_upper;
    private Panel panel_lower;
    private TrackingDisplayAssemblySequenceControl trackingDisplayAssemblySequenceControl1;
    private StatusStrip statusStripView;
    /// <summary>
    /// Breadcrumb labels in strip order are shipment, sales order, line item, work order, assembly
    /// and sequence, with an arrow separator label between each neighbouring pair.
    /// </summary>
    private ToolStripStatusLabel toolStripStatusLabelSO;
    private ToolStripStatusLabel toolStripStatusLabelSOLISeparator;
    private ToolStripStatusLabel toolStripStatusLabelLI;
    private ToolStripStatusLabel toolStripStatusLabelLIWOSeparator;
    private ToolStripStatusLabel toolStripStatusLabelWO;
    private ToolStripStatusLabel toolStripStatusLabelWOAsmSeparator;
    private ToolStripStatusLabel toolStripStatusLabelAsm;
    private ToolStripStatusLabel toolStripStatusLabelAsmSeqSeparator;
    private ToolStripStatusLabel toolStripStatusLabelSeq;
    private TrackingDisplaySalesOrderControl trackingDisplaySalesOrderControl1;
    private TrackingDisplayShipmentControl trackingDisplayShipmentControl1;
    private ToolStripStatusLabel toolStripStatusLabelShp;
    private ToolStripStatusLabel toolStripStatusLabelShpSeparator;

    /// <summary>
    /// Raised through the private Refresh handler, both when the sales order view asks for a
    /// refresh and after line items have been unlocked.
    /// </summary>
    public event EventHandler OnRefresh;

    /// <summary>
    ///   Constructor
    /// </summary>
    public TrackingDisplayControl()
    {
      //
      // Required for Windows Form Designer support
      //
      InitializeComponent();
    }

    /// <summary>
    /// Forwards to the assembly sequence view only; the visible view is not switched here, so the
    /// selection is seen only if that view is already showing.
    /// </summary>
    public void SelectHighlightedItemonListView(string sPartCode, int sPartSequenceNumber)
    {
      trackingDisplayAssemblySequenceControl1.SelectHighlightedItemonListView(sPartCode, sPartSequenceNumber);
    }

    /// <summary>
    /// Forwards to the sales order view by line item ID, likewise without changing which view is
    /// visible.
    /// </summary>
    public void SelectHighlightedItemonListView(Guid LineItemID)
    {
      trackingDisplaySalesOrderControl1.SelectHighlightedItemonListView(LineItemID);
    }

    /// <summary>
    ///   Initializes the display controls and their events
    /// </summary>
    public void Initialize(BaseDataAccess bda, TrackingDataAccess da, SchedulerConfiguration config, clsApplicationObject ClsAppObject)
    {

      // These four references must be set before any search or event handler runs, since the
      // handlers use them without checks.
      m_oBaseDataAccess = bda;
      m_clsAppObject = ClsAppObject;
      m_oDataAccess = da;
      m_oSchedulerConfig = config;
      statusStripView.Visible = false;

      // Wiring events and then calling ChangeControlView(Main) hides every view and the whole
      // breadcrumb strip, leaving the control blank until the first search.
      InitializeCustomEvents();
      //initialize the display control to the main view
      //this is done here not in the constructor
      //so that user control attributes set in the designer work ok
      ChangeControlView(DisplayOptions.Main);


      // Security rights are read once here and handed to the children, so a change to the user's
      // rights reaches the views only through another Initialize call.
      bool bUnLockLIAllowed = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPUnLockLI");
      bool bManufacturingDetailsDisplayCosting = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "ManufacturingDetailsDisplayCosting");

      bool bEditWorkOrderAllowed = m_clsAppObject.User.ValidateSecurity("MPEditWO");
      // True only when the retention-and-held-items setting is on and the user also holds the
      // MPForceRetentionBillable right.
      bool bEnableForceSoTagPoolPrebilledFiltering = m_clsAppObject.AppConfig.EnableRetentionAndHeldItems && m_clsAppObject.User.ValidateSecurity("MPForceRetentionBillable");

      trackingDisplaySalesOrderControl1.Initialize(m_oDataAccess, bUnLockLIAllowed, m_oSchedulerConfig.AlternateRowColor,
          m_oSchedulerConfig.DisplayBackorderQuantityInTracking, bEnableForceSoTagPoolPrebilledFiltering, m_clsAppObject.AppConfig.ShowAggregateQuoteStatuses, bEditWorkOrderAllowed, true);
      // This right, like bEditWorkOrderAllowed, is passed to both the line item and the work order
      // views.
      bool bCanMarkBackOrderOutSideOfShippingAllowed = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "CanMarkBackOrderOutsideOfShipping");

      trackingDisplayLineItemControl1.Initialize(m_oDataAccess,
     true, m_oSchedulerConfig.AlternateRowColor,
     m_oSchedulerConfig.ResolutionHeight, m_oSchedulerConfig.ResolutionWidth,
     BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpChgStatus"),
              BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPAllowConfirmingOrders"),
      m_oSchedulerConfig.ConfirmationProcess,
      m_oSchedulerConfig.CapacityCompareType, bCanMarkBackOrderOutSideOfShippingAllowed, bEditWorkOrderAllowed, m_oSchedulerConfig.ShipDateBufferDays);


      // Only the work order view receives the return tab right and the return receive, affirm,
      // unaffirm and pricing rights.
      bool bReturnTab = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "ReturnTabInTracking");
      trackingDisplayWorkOrderControl1.Initialize(
        m_clsAppObject,
          m_oDataAccess,
          true, m_oSchedulerConfig.AlternateRowColor,
          m_oSchedulerConfig.ResolutionHeight, m_oSchedulerConfig.ResolutionWidth,
          m_oSchedulerConfig.FENMEROConnectionString, bManufacturingDetailsDisplayCosting,
          BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpChgStatus"),
                  bReturnTab,
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPAllowConfirmingOrders"),
                m_oSchedulerConfig.ConfirmationProcess, m_oSchedulerConfig.CapacityCompareType, m_oSchedulerConfig.UseWorkCalendar,
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPAllowBOMEditing"),
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPReceiveReturns"),
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPAffirmReturns"),
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPUnAffirmReturns"),
                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPAdjustReturnsPricing"),
                m_clsAppObject.AppConfig.DealerSystem, m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory, m_oSchedulerConfig.SharedAppFolderForTerminalServices
                , m_clsAppObject.AppConfig.ShowAssemblyDescription, bCanMarkBackOrderOutSideOfShippingAllowed, bEditWorkOrderAllowed, m_oSchedulerConfig.ShipDateBufferDays);

      // The assembly and assembly sequence views take the whole scheduler configuration, while the
      // shipment view gets only the alternate row colour.
      this.trackingDisplayAssemblyControl1.Initialize(
          m_oDataAccess,
          m_oSchedulerConfig);

      this.trackingDisplayShipmentControl1.Initialize(
          m_oDataAccess,
          m_oSchedulerConfig.AlternateRowColor);

      this.trackingDisplayAssemblySequenceControl1.Initialize(m_oDataAccess, m_oSchedulerConfig, m_clsAppObject, bEditWorkOrderAllowed);
    }

    /// <summary>
    /// Several children share handlers: drill and climb events carrying one ID go to OnDrillUpDown,
    /// while the work order view's DrillDownAssembly and the sequence view's ClimbUp2 go to
    /// OnDrillUpDown2, which also carries a work order ID. Rush, back-order, status, rework and
    /// paperwork events from different views reuse the same handler methods.
    /// </summary>
    private void InitializeCustomEvents()
    {
      //sales order display view control
      trackingDisplaySalesOrderControl1.DrillDown += OnDrillUpDown;
      trackingDisplaySalesOrderControl1.UnlockLI += trackingDisplaySalesOrderControl1_UnlockLI;
      trackingDisplaySalesOrderControl1.LaunchAttributes += trackingDisplaySalesOrderControl1_LaunchAttributes;
      trackingDisplaySalesOrderControl1.MarkWorkOrderRushOrRemoveRush += trackingDisplayLineItemControl1_MarkWorkOrderRushOrRemoveRush;
      // The sales order view's refresh request is passed on to this control's own OnRefresh
      // listeners.
      trackingDisplaySalesOrderControl1.OnRefresh += Refresh;

      //  LineItem display control
      trackingDisplayLineItemControl1.ClimbUp += OnDrillUpDown;
      trackingDisplayLineItemControl1.DrillDown += OnDrillUpDown;
      trackingDisplayLineItemControl1.MarkWorkOrderRushOrRemoveRush += trackingDisplayLineItemControl1_MarkWorkOrderRushOrRemoveRush;
      trackingDisplayLineItemControl1.ChangeWOStatus += trackingDisplayLineItemControl1_ChangeWOStatus;
      trackingDisplayLineItemControl1.ReworkWO += trackingDisplayLineItemControl1_ReworkWO;
      trackingDisplayLineItemControl1.MarkBackOrder += trackingDisplayLineItemControl1_MarkBackOrder;

      //  WorkOrder display view control 
      trackingDisplayWorkOrderControl1.ClimbUp += OnDrillUpDown;
      trackingDisplayWorkOrderControl1.DrillDownAssembly += OnDrillUpDown2;
      trackingDisplayWorkOrderControl1.DrillDownAssemblySequence += OnDrillUpDown;
      trackingDisplayWorkOrderControl1.PrintPaperworkForAssm += trackingDisplayWorkOrderControl1_PrintPaperworkForAssm;
      trackingDisplayWorkOrderControl1.WOComment += trackingDisplayWorkOrderControl1_WOComment;
      trackingDisplayWorkOrderControl1.WOContainer += trackingDisplayWorkOrderControl1_WOContainer;
      trackingDisplayWorkOrderControl1.ChangeWOStatus += trackingDisplayLineItemControl1_ChangeWOStatus;
      trackingDisplayWorkOrderControl1.ReworkAssm += trackingDisplayWorkOrderControl1_ReworkAssm;
      trackingDisplayWorkOrderControl1.MarkWorkOrderRushOrRemoveRush += trackingDisplayLineItemControl1_MarkWorkOrderRushOrRemoveRush;
      trackingDisplayWorkOrderControl1.MarkBackOrder += trackingDisplayLineItemControl1_MarkBackOrder;

      //  Assembly display view control
      trackingDisplayAssemblyControl1.ClimbUp += OnDrillUpDown;
      trackingDisplayAssemblyControl1.DrillDown += OnDrillUpDown;


      //assembly sequence display view control
      trackingDisplayAssemblySequenceControl1.ClimbUp += OnDrillUpDown;
      trackingDisplayAssemblySequenceControl1.ClimbUp2 += OnDrillUpDown2;
      // The sequence view's Rework reuses the assembly rework handler, so its part sequence number
      // reaches the rework form.
      trackingDisplayAssemblySequenceControl1.Rework += trackingDisplayWorkOrderControl1_ReworkAssm;
      trackingDisplayAssemblySequenceControl1.MarkWorkOrderRushOrRemoveRush += trackingDisplayLineItemControl1_MarkWorkOrderRushOrRemoveRush;
      trackingDisplayAssemblySequenceControl1.Paperwork += trackingDisplayWorkOrderControl1_PrintPaperworkForAssm;

      //shipment display control
      trackingDisplayShipmentControl1.DrillDown += OnDrillUpDown;
    }

    /// <summary>
    ///   Back ORder lines
    /// </summary>
    /// <param name="workOrderID"></param>
    private void trackingDisplayLineItemControl1_MarkBackOrder(int workOrderID)
    {
      // The reason is saved only when the dialog ends with OK; the form is disposed in either
      // case.
      FormBackOrderReason formBOR = new FormBackOrderReason();
      formBOR.Initialize(m_oBaseDataAccess);
      if (formBOR.ShowDialog() == DialogResult.OK)
      {
        // The single work order ID is wrapped in a list because the data call takes a list of work
        // orders.
        List<int> workOrderIds = new List<int>();
        workOrderIds.Add(workOrderID);
        m_oBaseDataAccess.AddBackOrderReasonToWorkOrders(workOrderIds, formBOR.BackOrderReasonID, formBOR.BackOrderComment, 0);
      }
      formBOR.Dispose();
    }
    /// <summary>
    /// Passes the part sequence number on to the rework form, which
    /// trackingDisplayLineItemControl1_ReworkWO does not do.
    /// </summary>
    private void trackingDisplayWorkOrderControl1_ReworkAssm(string workOrderNumber, int sequenceNumber, int partSequenceNumber)
    {
      FormReworkOrder formR = new FormReworkOrder();
      formR.Initialize(m_oSchedulerConfig, m_clsAppObject, m_oBaseDataAccess, sequenceNumber, workOrderNumber, partSequenceNumber);
      formR.ShowDialog();
      formR.Dispose();
    }

    private void trackingDisplayWorkOrderControl1_WOContainer(int containerID)
    {
      // ParentForm supplies the dialog icon, so it must be non-null here, which holds only while
      // the control is placed on a form; the attribute and status tree dialogs have the same need.
      FormContainer fc = new FormContainer(this.ParentForm.Icon, m_oBaseDataAccess, m_clsAppObject, containerID, m_oSchedulerConfig);
      fc.ShowDialog();
      fc.Dispose();
    }

    private void trackingDisplayWorkOrderControl1_WOComment(TormeVex.Scheduling.WorkOrder workOrder)
    {
      FormAddEditWorkOrderComment formCom = new FormAddEditWorkOrderComment();
      formCom.Initialize(m_oBaseDataAccess, workOrder.WorkOrderID);
      formCom.ShowDialog();
      // The comment text from the form is copied onto the caller's work order object after the
      // dialog closes, whatever button closed it, so the view holding that object sees the new
      // text.
      workOrder.Comment = formCom.WorkOrderComment.Comment;
      formCom.Dispose();
    }

    private void trackingDisplayWorkOrderControl1_PrintPaperworkForAssm(List<int> alAssemblySequenceIDs, int masterScheduleID)
    {
      List<SchedulerActiveReportTypes> it = new List<SchedulerActiveReportTypes>();
      it.Add(SchedulerActiveReportTypes.AssemblyPaperwork);
      ArrayList alProductionReports = new ArrayList();

      //get only reports associated specifially with the schedule of this line item
      m_sMasterScheduleID = masterScheduleID;
      // Both values must be stored before the chooser opens, because printing or viewing a report
      // calls GetPathFile, which reads them from these fields.
      m_alAssemblySeqIDs = alAssemblySequenceIDs;
      // Only assembly paperwork reports tied to this master schedule are offered in the chooser.
      alProductionReports = m_oBaseDataAccess.GetScheduleReportsForMasterSchedule(m_sMasterScheduleID, it);

      ViewReportingLogic reportLogic = new ViewReportingLogic(m_oBaseDataAccess, m_oSchedulerConfig, m_clsAppObject);
      reportLogic.ViewReportingLogicGetPathFile += GetPathFile;

      ReportChooser formReportChooser = new ReportChooser(alProductionReports);
      // The chooser's print and view requests go to the report logic, which in turn calls
      // GetPathFile for its data file.
      formReportChooser.PrintReports += reportLogic.PrintReportsWithoutCreatingData;
      formReportChooser.ViewReportObject += reportLogic.ViewReportWithoutCreatingData;
      formReportChooser.ShowDialog(this);
      formReportChooser.Close();
      formReportChooser.Dispose();
      // Data source files created while the chooser was open are removed once it has closed.
      reportLogic.DeleteDataSourceFiles();
      reportLogic = null;
    }

    /// <summary>
    /// Callback for the report logic; it passes no view, so GetDataFromView looks one up by the
    /// report's ViewID.
    /// </summary>
    private string GetPathFile(int Type, IActiveReport oIActiveReport)
    {
      return GetDataFromView(Type, oIActiveReport, null);
    }

    /// <summary>
    /// Builds the report's XML data file and returns its path, or an empty string when there is no
    /// data or a step fails. It finds the view (a default assembly view when the ID matches none
    /// and a schedule is set), picks the file location, registers the sequence IDs as a temporary
    /// view filter, loads the view's items for the schedule, renders the XML, and replaces any old
    /// file with the new one. The finally block resets the status flag and purges the filter even
    /// when a step throws.
    /// </summary>
    private string GetDataFromView(int Type, IActiveReport report, IView oIView)
    {
      int iViewID = report.ViewID;
      int iPurgeViewFilterID = 0;
      string strFilePath = "";
      IView iView = null;
      try
      {
        if (oIView == null)
        {
          iView = m_oBaseDataAccess.GetViewByID(iViewID);
          // A default assembly view is generated only when a master schedule ID greater than zero
          // is stored.
          if (iView == null)
          {
            //we didn't find the view, so generate a default view
            if (m_sMasterScheduleID > 0)
            {
              iView = AssemblyView.GenerateDefaultView();
            }
          }
        }

        // The terminal server database directory is used only when the shared folder setting is on
        // and the process runs in a terminal session; every other case writes beside the assembly.
        if ((m_oSchedulerConfig.SharedAppFolderForTerminalServices) &&
            (TerminalServer.IsTerminalSession()))
        {
          strFilePath = m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory + @"\TrackingSchedulePaperwork.xml";
        }
        else
        {
          string assemblyLocation = typeof(TrackingDisplayControl).Assembly.Location;
          // Outside a terminal session the XML goes beside this assembly, in the folder of its
          // location, so "C:\App\Sched.dll" gives "C:\App\TrackingSchedulePaperwork.xml".
          strFilePath = Path.GetDirectoryName(assemblyLocation) + "\\TrackingSchedulePaperwork.xml";
        }

        // The returned filter ID is what the finally block purges; a value of zero means nothing
        // was registered.
        iPurgeViewFilterID = m_oBaseDataAccess.PopulateViewFilterIDs(m_alAssemblySeqIDs);
        // The flag is on only around the item queries, and is cleared both right after them and in
        // finally, so a failing query does not leave it set on the data access object.
        m_oBaseDataAccess.IgnoreWorkOrderMfgStatusForSchedulesPaperwork = true;
        // With a master schedule ID of zero or less, no items are loaded into the view here.
        if (m_sMasterScheduleID > 0)
        {
          var aList = new List<int>();
          aList.Add(m_sMasterScheduleID);
          if (Type == 16) // assembly sequence cut list view
          {
            m_oBaseDataAccess.GetAssemblySequenceCutListViewItemsWithPaging(iView, aList, m_alAssemblySeqIDs, "", iPurgeViewFilterID);
          }
          else
          {
            m_oBaseDataAccess.GetAssemblySequenceViewItemsWithPaging(iView, aList, m_alAssemblySeqIDs, "", iPurgeViewFilterID);
          }
        }
        m_oBaseDataAccess.IgnoreWorkOrderMfgStatusForSchedulesPaperwork = false;

        //generate the XML for the report..
        string strXML = "";
        // XML is rendered only when the view holds at least one item; otherwise strXML stays empty
        // and the method returns an empty path.
        if (iView.ViewItems.Count > 0)
        {
          //use the Catalog's Colum Name instead of the SheetColumns Name..
          //this is critical to get the filters right...
          try
          {
            strXML = iView.GenerateReportXml(null, m_oSchedulerConfig.ViewTagUseColumnName);
          }
          catch (OutOfMemoryException)
          {
            MessageBox.Show(this, "You have run out of sufficient memory to create/view this report. " +
                                  "Try making the report smaller or free up some resources on the computer " +
                                  "and try again.", "Tracking Schedule Paperwork", MessageBoxButtons.OK, MessageBoxIcon.Error);
            // After a memory failure the message is shown and the empty XML makes the method
            // return an empty path rather than write a file.
            strXML = "";
          }

        }
        //delete the file if it already exists..
        if (File.Exists(strFilePath))
        {
          // The old file is removed before anything is written, so a run that yields no XML leaves
          // no earlier data behind at that path.
          File.Delete(strFilePath);
        }

        //save (even if size is huge) the xml to a ADRX file
        if (strXML.Length > 0)
        {
          // Only a SchedulerActiveReport flagged GenerateDataSourceOnly gets data source
          // information added to the XML; any other report is written as rendered.
          var schedulerActiveReport = report as SchedulerActiveReport;
          if (schedulerActiveReport != null && schedulerActiveReport.GenerateDataSourceOnly)
          {
            ReportingHelper.AddDataSourceInfo(ref strXML, schedulerActiveReport, m_clsAppObject.User, m_oBaseDataAccess);
          }

          // File.CreateText creates the file, or overwrites it, as UTF-8 text.
          StreamWriter strw = File.CreateText(strFilePath);
          strw.Write(strXML);
          strw.Flush();
          strw.Close();
        }
        else
        {
          // An empty path signals to the report logic that there is no data file.
          strFilePath = "";
        }
      }
      catch (Exception exc)
      {
        // Any failure is shown in the error dialog and turned into an empty path rather than
        // passed up.
        var eh = new ErrorHandler(exc);
        eh.ShowDialog();
        eh.Dispose();

        strFilePath = "";
      }
      finally
      {
        m_oBaseDataAccess.IgnoreWorkOrderMfgStatusForSchedulesPaperwork = false;
        // Only a positive filter ID was registered; zero, the starting value kept when
        // PopulateViewFilterIDs was never reached, is skipped.
        if (iPurgeViewFilterID > 0)
        {
          m_oBaseDataAccess.PurgeViewFilterIDs(iPurgeViewFilterID);
        }
      }

      return strFilePath;
    }

    /// <summary>
    /// Opens the rework form without a part sequence number, unlike the assembly rework handler.
    /// </summary>
    private void trackingDisplayLineItemControl1_ReworkWO(string workOrderNumber, int sequenceNumber, int partSequenceNumber)
    {
      FormReworkOrder formR = new FormReworkOrder();
      formR.Initialize(m_oSchedulerConfig, m_clsAppObject, m_oBaseDataAccess, sequenceNumber, workOrderNumber);
      formR.ShowDialog();
      formR.Dispose();

    }

    /// <summary>
    /// Null or empty lists are ignored. Each work order is reloaded by ID from the base data
    /// access, so the manager gets records from the database rather than the objects the view
    /// passed in.
    /// </summary>
    private void trackingDisplayLineItemControl1_ChangeWOStatus(List<WorkOrder> alWorkOrders)
    {
      if (alWorkOrders != null)
        if (alWorkOrders.Count > 0)
        {
          WorkOrderList workOrders = new WorkOrderList();
          WorkOrderManager woManager = new WorkOrderManager(m_oBaseDataAccess, m_oSchedulerConfig);

          foreach (WorkOrder wo in alWorkOrders)
            workOrders.Add(m_oBaseDataAccess.GetWorkOrderByWorkOrderID(wo.WorkOrderID));

          woManager.ChangeStatus(workOrders, true);
        }
    }

    private void trackingDisplayLineItemControl1_MarkWorkOrderRushOrRemoveRush(int workOrderID, bool MarkAsRush)
    {
      // Rush and un-rush share this call; MarkAsRush chooses which one is applied.
      m_oBaseDataAccess.RushWorkOrder(workOrderID, MarkAsRush);
    }

    /// <summary>
    /// Builds an in-memory quotation for the attribute dialog: each selected line item gets its own
    /// line item master holding only that line item, plus the unit configuration XML loaded by its
    /// line item ID. Two line items from the same master therefore appear as two masters.
    /// </summary>
    private void trackingDisplaySalesOrderControl1_LaunchAttributes(List<LineItem> alLineItems)
    {
      clsQuotation Quote = new clsQuotation();
      foreach (LineItem lineItem in alLineItems)
      {
        clsLineItem LineItem = new clsLineItem();
        LineItem.Description = lineItem.Description;
        LineItem.Number = lineItem.LineNumber;
        LineItem.LineItemID = lineItem.LineItemID;
        LineItem.ConfiguratorType = lineItem.ConfiguratorType;

        clsLineItemMaster LineItemMaster = new clsLineItemMaster();
        Quote.LineItemMasters.Add(LineItemMaster);
        LineItemMaster.Number = lineItem.LineItemMasterNumber;
        LineItemMaster.Description = lineItem.LineItemMasterName;
        LineItemMaster.LineItems.Add(LineItem);
        LineItemMaster.LineItemMasterID = lineItem.LineItemMasterID;

        string UnitXML = m_oDataAccess.GetLineItemUnitConfigurationXML(lineItem.LineItemID);
        LineItemMaster.UnitConfiguration = UnitXML;
      }

      // The scheduler's attribute primary-key filtering setting is negated before it is passed,
      // and the three nulls and two false values are fixed options for this dialog.
      FormAttributeDisplay f = new FormAttributeDisplay(
        this.ParentForm.Icon,
        Quote,
        m_clsAppObject,
        !m_oSchedulerConfig.UseAttributesPKFiltering,
        m_clsAppObject.AppConfig.ShowNonVisibleAnswersInAttributeDisplay,
        null, null, null, m_oSchedulerConfig.SharedAppFolderForTerminalServices,
        false, false);

      f.ShowDialog(this);
      f.Close();
      f.Dispose();
    }

    /// <summary>
    ///   Unlocks (if locked) the selected LI and deletes all
    ///   related trackX tables.
    /// </summary>
    /// <param name="lineitems">List of LineItem</param>
    private void trackingDisplaySalesOrderControl1_UnlockLI(List<LineItem> lineitems)
    {
      // Nothing is rolled back unless LineItemUnlockAllowed returns true, which needs the user to
      // confirm the status tree dialog.
      if (LineItemUnlockAllowed(lineitems))
      {
        foreach (LineItem lineitem in lineitems)
        {
          // For example master number 100 with line number 1 gives "100-1", which is passed to the
          // rollback with the sales order number, user name and machine ID.
          var lineitemnumber = lineitem.LineItemMasterNumber + "-" + lineitem.LineNumber;
          var sono = lineitem.SalesOrderNumber;
          m_oDataAccess.RollbackLineItemProductionStatus(lineitem.LineItemID,
                                                         ProductionStatus.Unscheduled, lineitemnumber, sono,
                                                         m_clsAppObject.User.UserName, m_clsAppObject.User.MachineID);
        }
        // A single refresh is raised for the whole batch, after every line item has been rolled
        // back to Unscheduled.
        Refresh(this, new EventArgs());
      }
    }

    /// <summary>
    /// Loads each line item's assembly status data, shows it in a status tree dialog and returns
    /// true only when that dialog closes with OK. The status loads run before the try block, so
    /// their exceptions reach the caller; failures inside the try show the error dialog and return
    /// false.
    /// </summary>
    private bool LineItemUnlockAllowed(List<LineItem> lineitems)
    {
      bool result = false;
      List<DataSet> dsets = new List<DataSet>();
      foreach (LineItem li in lineitems)
      {
        dsets.Add(m_oDataAccess.GetLineItemAssemblyStatus(li));
      }
      try
      {
        bool retest = true;
        DialogResult myResult = DialogResult.OK;
        foreach (DataSet ds in dsets)
        {
          // The inner loop stops at the first row whose status is neither Starting nor InProgress;
          // retest starts true and is only ever set true, so the status tree below is shown in
          // every case.
          foreach (DataRow row in ds.Tables[0].Rows)
          {
            int WorkOrderStatus = -1;
            // The Status value is unboxed as a byte first; a column holding any other type throws,
            // which lands in the catch and yields false.
            WorkOrderStatus = Convert.ToInt32((byte)row["Status"]);
            if (WorkOrderStatus != (int)UpdateStatus.Starting && WorkOrderStatus != (int)UpdateStatus.InProgress)
            {
              retest = true;
              break;
            }
          }
        }
        if (retest)
        {
          TrackingLineItemAssemblyStatusTree statusTree = new TrackingLineItemAssemblyStatusTree(lineitems, dsets, this.ParentForm.Icon);
          statusTree.ShowDialog(this);
          myResult = statusTree.DialogResult;
          statusTree.Close();
          statusTree.Dispose();
        }
        // Any result other than OK, such as Cancel or closing the dialog, means no line item is
        // unlocked.
        result = (myResult == DialogResult.OK);
      }
      catch (Exception ex)
      {
        ErrorHandler eh = new ErrorHandler(ex);
        eh.ShowDialog();
        eh.Dispose();
      }
      return result;
    }

    /// <summary>
    ///   Method to change the display views
    ///   background NOT display visibility.
    /// </summary>
    /// <param name="searchOption">int</param>
    public void ChangeControlView(int searchOption)
    {
      // Only option 3, the shipment search in DoSearch, sets the shipment flag; every other value
      // clears it. No view visibility changes here.
      switch (searchOption)
      {
        case 3:
          m_bShipmentSearch = true;
          break;
        default:
          m_bShipmentSearch = false;
          break;
      }
    }

    /// <summary>
    ///   Method to change the display views
    ///   background NOT display visibility.
    /// </summary>
    /// <param name="display">DisplayOptions</param>
    public void ChangeControlView(DisplayOptions display)
    {

      //first revert all the controls to a not visible state
      trackingDisplaySalesOrderControl1.Visible = false;
      trackingDisplayLineItemControl1.Visible = false;
      trackingDisplayWorkOrderControl1.Visible = false;
      trackingDisplayAssemblyControl1.Visible = false;
      trackingDisplayAssemblySequenceControl1.Visible = false;
      trackingDisplayShipmentControl1.Visible = false;

      // Only the main view touches the breadcrumb, hiding the whole strip; the other cases leave
      // the strip for the calling search to set, and a value with no case leaves all views hidden.
      switch (display)
      {
        case DisplayOptions.Main:
          StatusStripVisibility(false, false, false, false, false, false, false);
          break;
        case DisplayOptions.SalesOrder:
          trackingDisplaySalesOrderControl1.Visible = true;
          break;
        case DisplayOptions.LineItem:
          trackingDisplayLineItemControl1.Visible = true;
          break;
        case DisplayOptions.WorkOrder:
          trackingDisplayWorkOrderControl1.Visible = true;
          break;
        case DisplayOptions.Assembly:
          trackingDisplayAssemblyControl1.Visible = true;
          break;
        case DisplayOptions.AssemblySequence:
          trackingDisplayAssemblySequenceControl1.Visible = true;
          break;
        case DisplayOptions.Shipment:
          trackingDisplayShipmentControl1.Visible = true;
          break;
      }
    }
    /// <summary>
    ///   Method to execute search based on user input
    /// </summary>
    /// <param name="searchOption">int</param>
    /// <param name="searchString">text</param>
    public void DoSearch(int searchOption, string searchString)
    {
      // The wait cursor covers the lookup and is set back to default once the switch has run.
      Cursor = Cursors.WaitCursor;

      switch (searchOption)
      {
        case 0:  //Saleorder number search
          SearchForSalesOrderNumBased(searchString);
          break;
        // Option 1 runs the work order search, which itself chooses between a work order and a
        // line item lookup.
        case 1:  //Lineitem number search
          SearchForWorkOrderNumBased(searchString);
          break;
        // Option 2 needs a whole number; text that does not parse does nothing, leaving the
        // current view and breadcrumb as they were, and so does any option value without a case.
        case 2:
          var assemblySequenceNumber = 0;
          if (Int32.TryParse(searchString, out assemblySequenceNumber))
          {
            SearchForAssemblySequenceNumBased(assemblySequenceNumber);
          }
          break;
        case 3:
          SearchForShipmentNumBased(searchString);
          break;
      }
      Cursor = Cursors.Default;
    }

    /// <summary>
    ///   Method to search by sales order
    /// </summary>
    /// <param name="searchString">string/value in the app</param>
    private void SearchForSalesOrderNumBased(string searchString)
    {
      //since we don't know what it is we are searching by make sure all controls are not visible
      ChangeControlView(DisplayOptions.SalesOrder);

      // The view is shown and given the result before the null check, so it receives null when
      // nothing matches; the not-found branch then switches to the main view.
      SalesOrder so = m_oDataAccess.GetSalesOrderNumBased(searchString);
      trackingDisplaySalesOrderControl1.DisplaySalesOrder(so);
      if (so != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + so.SalesOrderNumber;

        StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
        toolStripStatusLabelSO.IsLink = true;
      }
      else
      {
        ChangeControlView(DisplayOptions.Main);
        // On a miss the search text goes into the sales order label with IsLink turned off, so it
        // is not drawn as a link.
        toolStripStatusLabelSO.Text = "SO# " + searchString + " NOT FOUND";
        StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
        toolStripStatusLabelSO.IsLink = false;
      }
    }

    private void SearchForShipmentNumBased(string searchString)
    {
      int shipmentNumber = 0;
      // Text that does not parse and the number 0 both leave shipmentNumber at 0 and fall to the
      // main view; for example "A12" shows the main view while "12" looks up shipment 12.
      Int32.TryParse(searchString, out shipmentNumber);
      if (shipmentNumber != 0)
      {
        Shipment shp = m_oDataAccess.GetShipmentByShipmentNumber(shipmentNumber);
        ChangeControlView(DisplayOptions.Shipment);
        trackingDisplayShipmentControl1.DisplayShipment(shp);
        // Kept so the shipment breadcrumb label can rerun the same search later.
        m_sShipmentNum = searchString;
        toolStripStatusLabelShp.Text = "SHP# " + searchString;
        // The shipment label is shown only when m_bShipmentSearch is set, and the sales order
        // label is hidden.
        StatusStripVisibility(true, m_bShipmentSearch, false, false, false, false, false);
      }
      else
      {
        ChangeControlView(DisplayOptions.Main);
      }
    }

    /// <summary>
    /// The first flag shows or hides the whole strip and the rest apply only when it is true. Each
    /// separator is tied to the label on its right, except the shipment separator, which needs both
    /// the shipment and sales order labels; for example (true, false, true, true, false, false,
    /// false) shows SO, one arrow and LI.
    /// </summary>
    private void StatusStripVisibility(bool StatusStrip, bool Shp, bool SO, bool LI, bool WO, bool Asm, bool Seq)
    {
      statusStripView.Visible = StatusStrip;
      if (StatusStrip)
      {
        toolStripStatusLabelShp.Visible = Shp;
        toolStripStatusLabelShpSeparator.Visible = Shp && SO;
        toolStripStatusLabelSO.Visible = SO;
        toolStripStatusLabelSOLISeparator.Visible = LI;
        toolStripStatusLabelLI.Visible = LI;
        toolStripStatusLabelLIWOSeparator.Visible = WO;
        toolStripStatusLabelWO.Visible = WO;
        toolStripStatusLabelWOAsmSeparator.Visible = Asm;
        toolStripStatusLabelAsm.Visible = Asm;
        toolStripStatusLabelAsmSeqSeparator.Visible = Seq;
        toolStripStatusLabelSeq.Visible = Seq;
      }
    }
    /// <summary>
    ///   Method to search by salse order
    /// </summary>
    /// <param name="QuoteID">ID of the row in the App</param>
    private void SearchForSalesOrderIDBased(Guid QuoteID)
    {
      //since we don't know what it is we are searching by make sure all controls are not visible
      ChangeControlView(DisplayOptions.SalesOrder);

      // Unlike the number search, a miss here returns to the main view with no not-found text.
      SalesOrder SalesOrder = m_oDataAccess.GetSalesOrderIDBased(QuoteID);
      trackingDisplaySalesOrderControl1.DisplaySalesOrder(SalesOrder);

      if (SalesOrder != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + SalesOrder.SalesOrderNumber;
        StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
        toolStripStatusLabelSO.IsLink = true;
      }
      else
        ChangeControlView(DisplayOptions.Main);
    }

    /// <summary>
    ///   Method to search by lineitem
    /// </summary>
    /// <param name="LineItemID">ID of the row in the App</param>
    private void SearchForLineItemIDBased(Guid LineItemID)
    {
      //since we don't know what it is we are searching by make sure all controls are not visible
      ChangeControlView(DisplayOptions.LineItem);

      // Reached from drill events and the line item breadcrumb; a miss returns to the main view.
      LineItem li = m_oDataAccess.GetLineItemIDBased(LineItemID);
      trackingDisplayLineItemControl1.DisplayLineItem(li);

      if (li != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + li.SalesOrderNumber;
        toolStripStatusLabelLI.Text = "LI " + li.ToString();

        StatusStripVisibility(true, m_bShipmentSearch, true, true, false, false, false);
        toolStripStatusLabelSO.IsLink = true;
        toolStripStatusLabelLI.IsLink = true;
      }
      else
        ChangeControlView(DisplayOptions.Main);
    }

    /// <summary>
    ///   Method to search by workorder
    /// </summary>
    /// <param name="searchString">text ie. >=CatalogPath,OrderNumber:LineNumber<</param>
    private void SearchForWorkOrderNumBased(string searchString)
    {
      WorkOrder wo;
      // A space anywhere in the text makes it a work order number lookup; text without a space is
      // treated as a line item number and loaded as a line item instead.
      if (searchString.IndexOf(" ") >= 0)
      {
        ChangeControlView(DisplayOptions.WorkOrder);

        wo = m_oDataAccess.GetWorkOrderNumBased(searchString);
        trackingDisplayWorkOrderControl1.DisplayWorkOrder(wo);

        if (wo != null)
        {
          toolStripStatusLabelSO.Text = "SO# " + wo.SalesOrderNumber;
          toolStripStatusLabelLI.Text = "LI " + wo.LineItemNumber;
          toolStripStatusLabelWO.Text = "WO# " + wo.WorkOrderNumber;

          StatusStripVisibility(true, m_bShipmentSearch, true, true, true, false, false);
          toolStripStatusLabelSO.IsLink = true;
          toolStripStatusLabelLI.IsLink = true;
          toolStripStatusLabelWO.IsLink = true;
        }
        else
        {
          ChangeControlView(DisplayOptions.Main);
          toolStripStatusLabelSO.Text = "WO# " + searchString + " NOT FOUND";
          StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
          toolStripStatusLabelSO.IsLink = false;
        }
      }
      else
      {
        // For example "1000-1" becomes "1000-1 1of" before the line item lookup; trimming happens
        // here, after the space test.
        searchString = searchString.Trim() + " 1of";
        ChangeControlView(DisplayOptions.LineItem);

        LineItem li = m_oDataAccess.GetLineItemNumBased(searchString);
        trackingDisplayLineItemControl1.DisplayLineItem(li);

        if (li != null)
        {
          toolStripStatusLabelSO.Text = "SO# " + li.SalesOrderNumber;
          toolStripStatusLabelLI.Text = "LI " + li.ToString();

          StatusStripVisibility(true, m_bShipmentSearch, true, true, false, false, false);
          toolStripStatusLabelSO.IsLink = true;
          toolStripStatusLabelLI.IsLink = true;
        }
        else
        {
          ChangeControlView(DisplayOptions.Main);
          // The not-found text keeps the "WO#" prefix and includes the appended " 1of".
          toolStripStatusLabelSO.Text = "WO# " + searchString + " NOT FOUND";
          StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
          toolStripStatusLabelSO.IsLink = false;
        }
      }
    }

    /// <summary>
    ///   Method to search by workorder
    /// </summary>
    /// <param name="WorkOrderID">ID of the row in the App</param>
    private void SearchForWorkOrderIDBased(int WorkOrderID)
    {
      // Unlike the number search, a miss simply returns to the main view with no not-found text.
      ChangeControlView(DisplayOptions.WorkOrder);

      WorkOrder wo = m_oDataAccess.GetWorkOrderIDBased(WorkOrderID);
      trackingDisplayWorkOrderControl1.DisplayWorkOrder(wo);

      if (wo != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + wo.SalesOrderNumber;
        toolStripStatusLabelLI.Text = "LI " + wo.LineItemNumber;
        toolStripStatusLabelWO.Text = "WO# " + wo.WorkOrderNumber;

        StatusStripVisibility(true, m_bShipmentSearch, true, true, true, false, false);
        toolStripStatusLabelSO.IsLink = true;
        toolStripStatusLabelLI.IsLink = true;
        toolStripStatusLabelWO.IsLink = true;
      }
      else
        ChangeControlView(DisplayOptions.Main);
    }

    /// <summary>
    ///   Method to search by assembly
    /// </summary>
    /// <param name="AssemblyID">ID of the assembly</param>
    /// <param name="WorkOrderID">ID of the work order</param>
    private void SearchForAssemblyIDBased(int AssemblyID, int WorkOrderID)
    {
      ChangeControlView(DisplayOptions.Assembly);

      // Assembly and work order are loaded separately and the breadcrumb depends on the work
      // order: with no work order the main view is shown even if the assembly was found, and with
      // a work order but no assembly the strip stops at the work order label.
      Assembly assm = m_oDataAccess.GetAssembly(AssemblyID);

      // OnDrillUpDown passes 0 for the work order ID, while OnDrillUpDown2 and the assembly
      // breadcrumb pass the ID they carry.
      WorkOrder wo = m_oDataAccess.GetWorkOrderIDBased(WorkOrderID);

      trackingDisplayAssemblyControl1.DisplayAssembly(assm, wo);

      if (wo != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + wo.SalesOrderNumber;
        toolStripStatusLabelLI.Text = "LI " + wo.LineItemNumber;
        toolStripStatusLabelWO.Text = "WO# " + wo.WorkOrderNumber;

        toolStripStatusLabelSO.IsLink = true;
        toolStripStatusLabelLI.IsLink = true;
        toolStripStatusLabelWO.IsLink = true;

        if (assm != null)
        {
          StatusStripVisibility(true, m_bShipmentSearch, true, true, true, true, false);
          toolStripStatusLabelAsm.Text = "Assembly " + assm.AssemblyName;
          toolStripStatusLabelAsm.IsLink = true;
        }
        else
          StatusStripVisibility(true, m_bShipmentSearch, true, true, true, false, false);
      }
      else
        ChangeControlView(DisplayOptions.Main);
    }

    /// <summary>
    /// Method to search by assembly sequence
    /// </summary>
    /// <param name="searchString">assembly sequence number</param>
    private void SearchForAssemblySequenceNumBased(int searchString)
    {
      // The sequence number was already parsed as an integer by DoSearch.
      ChangeControlView(DisplayOptions.AssemblySequence);

      AssemblySequence aseq = m_oDataAccess.GetAssemblySequenceNumBased(searchString);
      trackingDisplayAssemblySequenceControl1.DisplayAssemblySequence(aseq);

      if (aseq != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + aseq.SalesOrderNumber;
        toolStripStatusLabelLI.Text = "LI " + aseq.LineItemNumber;
        toolStripStatusLabelWO.Text = "WO# " + aseq.WorkOrderNumber;
        // A found sequence must carry a non-null Assembly, since its name is read without a check.
        toolStripStatusLabelAsm.Text = "Assembly " + aseq.Assembly.AssemblyName;
        toolStripStatusLabelSeq.Text = "Sequence# " + aseq.SequenceNumber.ToString();

        toolStripStatusLabelSO.IsLink = true;
        toolStripStatusLabelLI.IsLink = true;
        toolStripStatusLabelWO.IsLink = true;
        toolStripStatusLabelAsm.IsLink = true;
        toolStripStatusLabelSeq.IsLink = true;
        StatusStripVisibility(true, m_bShipmentSearch, true, true, true, true, true);
      }
      else
      {
        ChangeControlView(DisplayOptions.Main);
        // The not-found text goes into the sales order label, the only label left showing.
        toolStripStatusLabelSO.Text = "Sequence# " + searchString + " NOT FOUND";
        StatusStripVisibility(true, m_bShipmentSearch, true, false, false, false, false);
        toolStripStatusLabelSO.IsLink = false;
      }

    }

    /// <summary>
    /// Method to search by assembly sequence
    /// </summary>
    /// <param name="AssemblySequenceID">ID of the row in the App</param>
    private void SearchForAssemblySequenceIDBased(int AssemblySequenceID)
    {
      ChangeControlView(DisplayOptions.AssemblySequence);

      AssemblySequence aseq = m_oDataAccess.GetAssemblySequenceIDBased(AssemblySequenceID);
      trackingDisplayAssemblySequenceControl1.DisplayAssemblySequence(aseq);

      if (aseq != null)
      {
        toolStripStatusLabelSO.Text = "SO# " + aseq.SalesOrderNumber;
        toolStripStatusLabelLI.Text = "LI " + aseq.LineItemNumber;
        toolStripStatusLabelWO.Text = "WO# " + aseq.WorkOrderNumber;
        toolStripStatusLabelAsm.Text = "Assembly " + aseq.Assembly.AssemblyName;
        toolStripStatusLabelSeq.Text = "Sequence# " + aseq.SequenceNumber.ToString();

        toolStripStatusLabelSO.IsLink = true;
        toolStripStatusLabelLI.IsLink = true;
        toolStripStatusLabelWO.IsLink = true;
        toolStripStatusLabelAsm.IsLink = true;
        toolStripStatusLabelSeq.IsLink = true;
        StatusStripVisibility(true, m_bShipmentSearch, true, true, true, true, true);
      }
      else
        ChangeControlView(DisplayOptions.Main);
    }

    /// <summary>
    /// raises the OnRefresh event
    /// </summary>
    private void Refresh(object sender, EventArgs e)
    {
      // A private overload of Refresh with handler arguments; it forwards the sender unchanged to
      // OnRefresh listeners and does nothing when there are none.
      if (OnRefresh != null)
        OnRefresh(sender, e);
    }

    /// <summary>
    ///   Method for drilling up and down the views
    /// </summary>
    private void OnDrillUpDown(DisplayOptions display, string SearchID)
    {
      // SearchID must be a Guid string for the sales order and line item cases and an integer
      // string for the others, since malformed text throws from new Guid or Convert.ToInt32.
      // Shipment, Main and any other value fall to the main view.
      Cursor = Cursors.WaitCursor;
      switch (display)
      {
        case DisplayOptions.SalesOrder:
          SearchForSalesOrderIDBased(new Guid(SearchID));
          break;
        case DisplayOptions.LineItem:
          SearchForLineItemIDBased(new Guid(SearchID));
          break;
        case DisplayOptions.WorkOrder:
          SearchForWorkOrderIDBased(Convert.ToInt32(SearchID));
          break;
        case DisplayOptions.Assembly:
          // Only the assembly ID arrives by this path, so work order ID 0 is passed.
          SearchForAssemblyIDBased(Convert.ToInt32(SearchID), 0);
          break;
        case DisplayOptions.AssemblySequence:
          SearchForAssemblySequenceIDBased(Convert.ToInt32(SearchID));
          break;
        default:
          ChangeControlView(DisplayOptions.Main);
          break;
      }
      Cursor = Cursors.Default;
    }

    /// <summary>
    /// Same routing as OnDrillUpDown, except that SearchID2 is used as the work order ID in the
    /// assembly case and ignored in the others.
    /// </summary>
    private void OnDrillUpDown2(DisplayOptions display, string SearchID1, string SearchID2)
    {
      Cursor = Cursors.WaitCursor;
      switch (display)
      {
        case DisplayOptions.SalesOrder:
          SearchForSalesOrderIDBased(new Guid(SearchID1));
          break;
        case DisplayOptions.LineItem:
          SearchForLineItemIDBased(new Guid(SearchID1));
          break;
        case DisplayOptions.WorkOrder:
          SearchForWorkOrderIDBased(Convert.ToInt32(SearchID1));
          break;
        case DisplayOptions.Assembly:
          SearchForAssemblyIDBased(Convert.ToInt32(SearchID1), Convert.ToInt32(SearchID2));
          break;
        case DisplayOptions.AssemblySequence:
          SearchForAssemblySequenceIDBased(Convert.ToInt32(SearchID1));
          break;
        default:
          ChangeControlView(DisplayOptions.Main);
          break;
      }
      Cursor = Cursors.Default;
    }

    private void toolStripStatusLabelSO_Click(object sender, EventArgs e)
    {
      // Asks the visible view for its quote ID, checking views in this fixed order; if none is
      // visible, Guid.Empty is searched.
      Guid QuoteID = Guid.Empty;
      if (trackingDisplaySalesOrderControl1.Visible)
        QuoteID = trackingDisplaySalesOrderControl1.GetQuoteID();
      else if (trackingDisplayLineItemControl1.Visible)
        QuoteID = trackingDisplayLineItemControl1.GetQuoteID();
      else if (trackingDisplayWorkOrderControl1.Visible)
        QuoteID = trackingDisplayWorkOrderControl1.GetQuoteID();
      else if (trackingDisplayAssemblyControl1.Visible)
        QuoteID = trackingDisplayAssemblyControl1.GetQuoteID();
      else if (trackingDisplayAssemblySequenceControl1.Visible)
        QuoteID = trackingDisplayAssemblySequenceControl1.GetQuoteID();
      else if (trackingDisplayShipmentControl1.Visible)
        QuoteID = trackingDisplayShipmentControl1.GetQuoteID();

      SearchForSalesOrderIDBased(QuoteID);
    }

    private void toolStripStatusLabelLI_Click(object sender, EventArgs e)
    {
      // The sales order and shipment views are not asked here; with none of these four views
      // visible, Guid.Empty is searched.
      Guid LineItemID = Guid.Empty;
      if (trackingDisplayLineItemControl1.Visible)
        LineItemID = trackingDisplayLineItemControl1.GetLineItemID();
      else if (trackingDisplayWorkOrderControl1.Visible)
        LineItemID = trackingDisplayWorkOrderControl1.GetLineItemID();
      else if (trackingDisplayAssemblyControl1.Visible)
        LineItemID = trackingDisplayAssemblyControl1.GetLineItemID();
      else if (trackingDisplayAssemblySequenceControl1.Visible)
        LineItemID = trackingDisplayAssemblySequenceControl1.GetLineItemID();

      SearchForLineItemIDBased(LineItemID);
    }

    private void toolStripStatusLabelWO_Click(object sender, EventArgs e)
    {
      // Falls back to work order ID 0 when none of the three views is visible.
      Int32 WorkOrderID = 0;
      if (trackingDisplayWorkOrderControl1.Visible)
        WorkOrderID = trackingDisplayWorkOrderControl1.GetWorkOrderID();
      else if (trackingDisplayAssemblyControl1.Visible)
        WorkOrderID = trackingDisplayAssemblyControl1.GetWorkOrderID();
      else if (trackingDisplayAssemblySequenceControl1.Visible)
        WorkOrderID = trackingDisplayAssemblySequenceControl1.GetWorkOrderID();

      SearchForWorkOrderIDBased(WorkOrderID);
    }

    private void toolStripStatusLabelAsm_Click(object sender, EventArgs e)
    {
      Int32 AssemblyID = 0;
      Int32 WorkOrderID = 0;
      // Both IDs come from the same visible view, so the assembly search gets a work order that
      // matches and can fill the breadcrumb.
      if (trackingDisplayAssemblyControl1.Visible)
      {
        AssemblyID = trackingDisplayAssemblyControl1.GetAssemblyID();
        WorkOrderID = trackingDisplayAssemblyControl1.GetWorkOrderID();
      }
      else if (trackingDisplayAssemblySequenceControl1.Visible)
      {
        AssemblyID = trackingDisplayAssemblySequenceControl1.GetAssemblyID();
        WorkOrderID = trackingDisplayAssemblySequenceControl1.GetWorkOrderID();
      }

      SearchForAssemblyIDBased(AssemblyID, WorkOrderID);
    }
    private void toolStripStatusLabelSeq_Click(object sender, EventArgs e)
    {
      // Only the sequence view is asked; otherwise ID 0 is searched.
      Int32 AssemblySequenceID = 0;
      if (trackingDisplayAssemblySequenceControl1.Visible)
      {
        AssemblySequenceID = trackingDisplayAssemblySequenceControl1.GetAssemblySequenceID();
      }

      SearchForAssemblySequenceIDBased(AssemblySequenceID);
    }

    private void toolStripStatusLabelShp_Click(object sender, EventArgs e)
    {
      // Replays the last shipment search text; before any shipment search the field is null, which
      // Int32.TryParse rejects, so the main view is shown.
      SearchForShipmentNumBased(m_sShipmentNum);
    }



    /// <summary>
    ///   Release resources
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      // Disposes the designer component container; the child views belong to Controls and are
      // disposed by base.Dispose.
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary>
    /// Builds a 25-pixel top panel holding the breadcrumb strip, whose link labels alternate with
    /// arrow image separators, and a fill panel holding the six views, each docked Fill on top of
    /// the others. The work order view has a 720 by 600 minimum size, and the lower panel scrolls
    /// when a view is larger than the space.
    /// </summary>
    private void InitializeComponent()
    {
      this.panel_upper = new System.Windows.Forms.Panel();
      this.statusStripView = new System.Windows.Forms.StatusStrip();
      this.toolStripStatusLabelShp = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelShpSeparator = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelSO = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelSOLISeparator = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelLI = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelLIWOSeparator = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelWO = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelWOAsmSeparator = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelAsm = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelAsmSeqSeparator = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabelSeq = new System.Windows.Forms.ToolStripStatusLabel();
      this.panel_lower = new System.Windows.Forms.Panel();
      this.trackingDisplayShipmentControl1 = new ZALDETIA.TrackingShared.TrackingDisplayShipmentControl();
      this.trackingDisplaySalesOrderControl1 = new ZALDETIA.TrackingShared.TrackingDisplaySalesOrderControl();
      this.trackingDisplayLineItemControl1 = new ZALDETIA.TrackingShared.TrackingDisplayLineItemControl();
      this.trackingDisplayWorkOrderControl1 = new ZALDETIA.TrackingShared.TrackingDisplayWorkOrderControl();
      this.trackingDisplayAssemblyControl1 = new ZALDETIA.SchedulerNET.Tracking.TrackingDisplayAssemblyControl();
      this.trackingDisplayAssemblySequenceControl1 = new ZALDETIA.SchedulerNET.Tracking.TrackingDisplayAssemblySequenceControl();
      this.panel_upper.SuspendLayout();
      this.statusStripView.SuspendLayout();
      this.panel_lower.SuspendLayout();
      this.SuspendLayout();
      // 
      // panel_upper
      // 
      this.panel_upper.AutoScroll = true;
      this.panel_upper.BackColor = System.Drawing.SystemColors.ActiveCaption;
      this.panel_upper.Controls.Add(this.statusStripView);
      this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
      this.panel_upper.Location = new System.Drawing.Point(0, 0);
      this.panel_upper.Name = "panel_upper";
      this.panel_upper.Size = new System.Drawing.Size(592, 25);
      this.panel_upper.TabIndex = 4;
      // 
      // statusStripView
      // 
      this.statusStripView.BackColor = System.Drawing.Color.Transparent;
      this.statusStripView.Dock = System.Windows.Forms.DockStyle.Top;
      this.statusStripView.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabelShp,
            this.toolStripStatusLabelShpSeparator,
            this.toolStripStatusLabelSO,
            this.toolStripStatusLabelSOLISeparator,
            this.toolStripStatusLabelLI,
            this.toolStripStatusLabelLIWOSeparator,
            this.toolStripStatusLabelWO,
            this.toolStripStatusLabelWOAsmSeparator,
            this.toolStripStatusLabelAsm,
            this.toolStripStatusLabelAsmSeqSeparator,
            this.toolStripStatusLabelSeq});
      this.statusStripView.Location = new System.Drawing.Point(0, 0);
      this.statusStripView.Name = "statusStripView";
      this.statusStripView.Size = new System.Drawing.Size(592, 24);
      this.statusStripView.SizingGrip = false;
      this.statusStripView.TabIndex = 0;
      this.statusStripView.Text = "statusStrip1";
      // 
      // toolStripStatusLabelShp
      // 
      this.toolStripStatusLabelShp.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
      this.toolStripStatusLabelShp.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelShp.IsLink = true;
      this.toolStripStatusLabelShp.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelShp.Name = "toolStripStatusLabelShp";
      this.toolStripStatusLabelShp.Size = new System.Drawing.Size(75, 19);
      this.toolStripStatusLabelShp.Text = "SHP # 1";
      this.toolStripStatusLabelShp.Click += new System.EventHandler(this.toolStripStatusLabelShp_Click);
      // 
      // toolStripStatusLabelShpSeparator
      // 
      this.toolStripStatusLabelShpSeparator.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelShpSeparator.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowRightGrey;
      this.toolStripStatusLabelShpSeparator.Name = "toolStripStatusLabelShpSeparator";
      this.toolStripStatusLabelShpSeparator.Size = new System.Drawing.Size(16, 19);
      // 
      // toolStripStatusLabelSO
      // 
      this.toolStripStatusLabelSO.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.toolStripStatusLabelSO.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelSO.IsLink = true;
      this.toolStripStatusLabelSO.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelSO.Name = "toolStripStatusLabelSO";
      this.toolStripStatusLabelSO.Size = new System.Drawing.Size(64, 19);
      this.toolStripStatusLabelSO.Text = "SO # 1";
      this.toolStripStatusLabelSO.Click += new System.EventHandler(this.toolStripStatusLabelSO_Click);
      // 
      // toolStripStatusLabelSOLISeparator
      // 
      this.toolStripStatusLabelSOLISeparator.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelSOLISeparator.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowRightGrey;
      this.toolStripStatusLabelSOLISeparator.Name = "toolStripStatusLabelSOLISeparator";
      this.toolStripStatusLabelSOLISeparator.Size = new System.Drawing.Size(16, 19);
      // 
      // toolStripStatusLabelLI
      // 
      this.toolStripStatusLabelLI.BackColor = System.Drawing.Color.Transparent;
      this.toolStripStatusLabelLI.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.toolStripStatusLabelLI.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelLI.IsLink = true;
      this.toolStripStatusLabelLI.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelLI.Name = "toolStripStatusLabelLI";
      this.toolStripStatusLabelLI.Size = new System.Drawing.Size(77, 19);
      this.toolStripStatusLabelLI.Text = "LI 100-1";
      this.toolStripStatusLabelLI.Click += new System.EventHandler(this.toolStripStatusLabelLI_Click);
      // 
      // toolStripStatusLabelLIWOSeparator
      // 
      this.toolStripStatusLabelLIWOSeparator.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelLIWOSeparator.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowRightGrey;
      this.toolStripStatusLabelLIWOSeparator.Name = "toolStripStatusLabelLIWOSeparator";
      this.toolStripStatusLabelLIWOSeparator.Size = new System.Drawing.Size(16, 19);
      // 
      // toolStripStatusLabelWO
      // 
      this.toolStripStatusLabelWO.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.toolStripStatusLabelWO.IsLink = true;
      this.toolStripStatusLabelWO.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelWO.Name = "toolStripStatusLabelWO";
      this.toolStripStatusLabelWO.Size = new System.Drawing.Size(136, 19);
      this.toolStripStatusLabelWO.Text = "WO# 1000 1of1";
      this.toolStripStatusLabelWO.Click += new System.EventHandler(this.toolStripStatusLabelWO_Click);
      // 
      // toolStripStatusLabelWOAsmSeparator
      // 
      this.toolStripStatusLabelWOAsmSeparator.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelWOAsmSeparator.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowRightGrey;
      this.toolStripStatusLabelWOAsmSeparator.Name = "toolStripStatusLabelWOAsmSeparator";
      this.toolStripStatusLabelWOAsmSeparator.Size = new System.Drawing.Size(16, 19);
      // 
      // toolStripStatusLabelAsm
      // 
      this.toolStripStatusLabelAsm.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.toolStripStatusLabelAsm.IsLink = true;
      this.toolStripStatusLabelAsm.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelAsm.Name = "toolStripStatusLabelAsm";
      this.toolStripStatusLabelAsm.Size = new System.Drawing.Size(125, 19);
      this.toolStripStatusLabelAsm.Text = "Assembly Unit";
      this.toolStripStatusLabelAsm.Click += new System.EventHandler(this.toolStripStatusLabelAsm_Click);
      // 
      // toolStripStatusLabelAsmSeqSeparator
      // 
      this.toolStripStatusLabelAsmSeqSeparator.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelAsmSeqSeparator.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowRightGrey;
      this.toolStripStatusLabelAsmSeqSeparator.Name = "toolStripStatusLabelAsmSeqSeparator";
      this.toolStripStatusLabelAsmSeqSeparator.Size = new System.Drawing.Size(16, 19);
      // 
      // toolStripStatusLabelSeq
      // 
      this.toolStripStatusLabelSeq.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.toolStripStatusLabelSeq.IsLink = true;
      this.toolStripStatusLabelSeq.LinkColor = System.Drawing.SystemColors.ActiveCaptionText;
      this.toolStripStatusLabelSeq.Name = "toolStripStatusLabelSeq";
      this.toolStripStatusLabelSeq.Size = new System.Drawing.Size(135, 19);
      this.toolStripStatusLabelSeq.Text = "Sequence #300";
      this.toolStripStatusLabelSeq.Click += new System.EventHandler(this.toolStripStatusLabelSeq_Click);
      // 
      // panel_lower
      // 
      this.panel_lower.AutoScroll = true;
      this.panel_lower.Controls.Add(this.trackingDisplayShipmentControl1);
      this.panel_lower.Controls.Add(this.trackingDisplaySalesOrderControl1);
      this.panel_lower.Controls.Add(this.trackingDisplayLineItemControl1);
      this.panel_lower.Controls.Add(this.trackingDisplayWorkOrderControl1);
      this.panel_lower.Controls.Add(this.trackingDisplayAssemblyControl1);
      this.panel_lower.Controls.Add(this.trackingDisplayAssemblySequenceControl1);
      this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
      this.panel_lower.Location = new System.Drawing.Point(0, 25);
      this.panel_lower.Name = "panel_lower";
      this.panel_lower.Size = new System.Drawing.Size(592, 543);
      this.panel_lower.TabIndex = 5;
      // 
      // trackingDisplayShipmentControl1
      // 
      this.trackingDisplayShipmentControl1.BackColor = System.Drawing.SystemColors.Window;
      this.trackingDisplayShipmentControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplayShipmentControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplayShipmentControl1.Name = "trackingDisplayShipmentControl1";
      this.trackingDisplayShipmentControl1.Size = new System.Drawing.Size(592, 543);
      this.trackingDisplayShipmentControl1.TabIndex = 5;
      // 
      // trackingDisplaySalesOrderControl1
      // 
      this.trackingDisplaySalesOrderControl1.AutoScroll = true;
      this.trackingDisplaySalesOrderControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplaySalesOrderControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplaySalesOrderControl1.Name = "trackingDisplaySalesOrderControl1";
      this.trackingDisplaySalesOrderControl1.Size = new System.Drawing.Size(592, 543);
      this.trackingDisplaySalesOrderControl1.TabIndex = 0;
      // 
      // trackingDisplayLineItemControl1
      // 
      this.trackingDisplayLineItemControl1.AutoScroll = true;
      this.trackingDisplayLineItemControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplayLineItemControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplayLineItemControl1.Name = "trackingDisplayLineItemControl1";
      this.trackingDisplayLineItemControl1.Size = new System.Drawing.Size(592, 543);
      this.trackingDisplayLineItemControl1.TabIndex = 1;
      // 
      // trackingDisplayWorkOrderControl1
      // 
      this.trackingDisplayWorkOrderControl1.AutoScroll = true;
      this.trackingDisplayWorkOrderControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplayWorkOrderControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplayWorkOrderControl1.MinimumSize = new System.Drawing.Size(720, 600);
      this.trackingDisplayWorkOrderControl1.Name = "trackingDisplayWorkOrderControl1";
      this.trackingDisplayWorkOrderControl1.Size = new System.Drawing.Size(720, 600);
      this.trackingDisplayWorkOrderControl1.TabIndex = 2;
      // 
      // trackingDisplayAssemblyControl1
      // 
      this.trackingDisplayAssemblyControl1.AutoScroll = true;
      this.trackingDisplayAssemblyControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplayAssemblyControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplayAssemblyControl1.Name = "trackingDisplayAssemblyControl1";
      this.trackingDisplayAssemblyControl1.Size = new System.Drawing.Size(592, 543);
      this.trackingDisplayAssemblyControl1.TabIndex = 3;
      // 
      // trackingDisplayAssemblySequenceControl1
      // 
      this.trackingDisplayAssemblySequenceControl1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.trackingDisplayAssemblySequenceControl1.Location = new System.Drawing.Point(0, 0);
      this.trackingDisplayAssemblySequenceControl1.Name = "trackingDisplayAssemblySequenceControl1";
      this.trackingDisplayAssemblySequenceControl1.Size = new System.Drawing.Size(592, 543);
      this.trackingDisplayAssemblySequenceControl1.TabIndex = 4;
      // 
      // TrackingDisplayControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.panel_lower);
      this.Controls.Add(this.panel_upper);
      this.Name = "TrackingDisplayControl";
      this.Size = new System.Drawing.Size(592, 568);
      this.panel_upper.ResumeLayout(false);
      this.panel_upper.PerformLayout();
      this.statusStripView.ResumeLayout(false);
      this.statusStripView.PerformLayout();
      this.panel_lower.ResumeLayout(false);
      this.ResumeLayout(false);

    }

    #endregion


  }
}
