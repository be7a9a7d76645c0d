/*
 * A Windows Forms user control that places a toolbar above a schedule list view and passes most of
 * its public calls straight to the list view. After construction, Initialize must be called. It
 * stores the application object, data access and configuration, then sets up both child controls
 * and connects their events. The list view's edit requests and the toolbar's report buttons are
 * raised again as this control's own events. Refresh clicks go to m_oMainSchedulesControl, which
 * this class does not assign.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.View;

using TormeVex.Scheduling;

using ZALDETIA.TrackingShared;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised {
  public class AllControl :
    UserControl {
    #region -- Member Variables --

    private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
    private BaseDataAccess m_oDataAccess;
    private SchedulerConfiguration m_oConfig;

    /// <summary>
    /// Handed to the list view by Initialize, and changed later by the ViewType setter and by
    /// RefreshListView.
    /// </summary>
    private ViewTypes m_eViewType;
    /// <summary>
    /// Set to ESTIMATE in the constructor and not changed anywhere in this class. It is handed to
    /// the list view by Initialize.
    /// </summary>
    private AssemblyStatus m_eCurrentStatus;

    internal BaseListViewControl baseListViewControl1;
    private BaseToolBarControl baseToolBarControl1;

    /// <summary>
    /// Must be assigned from outside this class before any refresh click, because OnRefresh calls
    /// it without a null check.
    /// </summary>
    internal MainSchedulesControl m_oMainSchedulesControl;

    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    #endregion // Member Variables

    #region -- Event Handlers --

    public event ExportReportXmlEventHandler ExportReportXml;
    public event DisplayReportsEventHandler DisplayReports;
    public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;

    #endregion // Event Handlers

    #region -- Properties --

    public ViewTypes ViewType {
      set {
        m_eViewType = value;
        // The null check lets the value be stored even when the list view has not been created
        // yet.
        if (this.baseListViewControl1 != null) {
          this.baseListViewControl1.ViewType = m_eViewType;
        }
      }
      get { return m_eViewType; }
    }

    #endregion // Properties

    #region -- Kiosk Functions --

    public void SetItems( List<int> ItemID ) {
      this.baseListViewControl1.SetItems( ItemID );
    }

    /// <summary>
    /// Same as calling the two-argument overload with Status set to true.
    /// </summary>
    public IView GetViewPreference( int gScheduleID ) {
      return baseListViewControl1.GetViewPreference( gScheduleID, true );
    }

    public void SetFocusItems() {
      this.baseListViewControl1.SetFocusItems();
    }

    public IView GetViewPreference( int gScheduleID, bool Status ) {
      return baseListViewControl1.GetViewPreference( gScheduleID, Status );
    }

    #endregion

    public void EnableMenuDisplay() {
      this.baseListViewControl1.EnableMenu();
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing ) {
      if ( disposing && ( components != null ) ) {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    #region -- Constructor --

    public AllControl() {
      InitializeComponent();

      this.m_eCurrentStatus = AssemblyStatus.ESTIMATE;
    }

    #endregion // Constructor

    #region -- Public Methods --

    public void Initialize(
      ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject,
      BaseDataAccess oDataAccess,
      SchedulerConfiguration oConfig,
      bool editMode, ViewTypes viewType ) {
      m_clsAppObject = ClsAppObject;
      m_oDataAccess = oDataAccess;
      m_oConfig = oConfig;
      this.m_eViewType = viewType;

      // InitializeControls reads the fields assigned just above, so those assignments must come
      // first.
      InitializeControls();
    }

    public void StartSearch() {
      baseListViewControl1.StartSearch();
    }

    public List<IViewTag> GetSelectedItems() {
      return this.baseListViewControl1.GetSelectedItems();
    }

    public void SetCurrentView( string currentView ) {
      baseListViewControl1.SetCurrentView( currentView );
    }

    public void SaveUserPreferences( ArrayList alColumns ) {
      this.baseListViewControl1.SaveUserPreferences( alColumns );
    }

    public ArrayList SorterObjects {
      get { return this.baseListViewControl1.SorterObjects; }
    }
    #endregion // Public Methods

    #region -- Private Methods --

    private void InitializeControls() {
      // The list view is initialized first so that the tool strip items it returns on the last
      // line are ready to use.
      baseListViewControl1.Initialize( m_clsAppObject, m_oDataAccess, m_eCurrentStatus, m_eViewType, m_oConfig );
      baseListViewControl1.ViewEditWorkOrder += OnViewEditWorkOrder;

      baseToolBarControl1.ReportXmlButtonClick += OnExportReportXml;
      baseToolBarControl1.ReportButtonClick += OnDisplayReports;
      baseToolBarControl1.RefreshClick += OnRefresh;

      baseToolBarControl1.Initialize( m_clsAppObject );

      // The list view's own tool strip items are appended to the toolbar after the toolbar is
      // initialized.
      baseToolBarControl1.AddItems( baseListViewControl1.GetToolStripItems() );
    }

    /// <summary>
    /// The toolbar fills the top 28 pixels, and the list view starts at y = 28 below it. The
    /// anchors let both stretch when this control is resized.
    /// </summary>
    private void InitializeComponent() {
      baseListViewControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.BaseListViewControl();
      baseToolBarControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.BaseToolBarControl();
      SuspendLayout();
      //
      // baseListViewControl1
      //
      baseListViewControl1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      baseListViewControl1.Location = new System.Drawing.Point( 0, 28 );
      baseListViewControl1.Name = "baseListViewControl1";
      baseListViewControl1.Size = new System.Drawing.Size( 909, 497 );
      baseListViewControl1.TabIndex = 0;
      baseListViewControl1.ViewType = ViewTypes.OVERALL_SCHEDULE;
      //
      // baseToolBarControl1
      //
      baseToolBarControl1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      baseToolBarControl1.Location = new System.Drawing.Point( 0, 0 );
      baseToolBarControl1.Name = "baseToolBarControl1";
      baseToolBarControl1.Size = new System.Drawing.Size( 909, 28 );
      baseToolBarControl1.TabIndex = 1;
      //
      // AllControl
      //
      this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add( this.baseToolBarControl1 );
      this.Controls.Add( this.baseListViewControl1 );
      this.Name = "AllControl";
      this.Size = new System.Drawing.Size( 912, 528 );
      ResumeLayout( false );
    }

    /// <summary>
    /// Each forwarder raises its event only when something has subscribed. Otherwise the request is
    /// silently ignored.
    /// </summary>
    private void OnViewEditWorkOrder( IViewTag Tag ) {
      if ( ViewEditWorkOrder != null ) {
        ViewEditWorkOrder( Tag );
      }
    }

    private void OnExportReportXml() {
      if ( ExportReportXml != null ) {
        ExportReportXml();
      }
    }

    private void OnDisplayReports() {
      if ( DisplayReports != null ) {
        DisplayReports();
      }
    }

    private void OnRefresh( object sender, EventArgs e ) {
      m_oMainSchedulesControl.OnRefresh( sender, e );
    }

    public void ProgressBar( string Value ) {
      this.baseListViewControl1.ProgressBar( Value );
    }

    public void RefreshListView( ZALDETIA.View.IView oIView, ViewTypes viewType, int scheduleID, int scheduleViewID, bool CreateDummy, int PageNumber ) {
      // The new view type is stored in the field directly rather than through the ViewType setter,
      // so the list view receives it only through the RefreshListView call below.
      this.m_eViewType = viewType;
      this.baseListViewControl1.RefreshListView( oIView, this.m_eViewType, scheduleID, scheduleViewID, CreateDummy, PageNumber );
    }
    #endregion // Private Methods
  }
}
