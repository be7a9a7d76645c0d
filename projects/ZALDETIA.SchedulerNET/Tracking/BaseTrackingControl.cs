using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.TrackingShared;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>
    /// Hosts the search pane on the left and the results display on the right, and passes search,
    /// clear, refresh and highlight requests between the two.
    /// </summary>
    public class BaseTrackingControl : UserControl
    {
        #region Variables

        clsApplicationObject m_clsAppObject = null;

        //Private variables used to store the search option and string
        private int m_searchOption;
        private string m_searchString;

        private BaseDataAccess m_oBaseDataAccess = null;
        private TrackingDataAccess m_oDataAccess = null;
        private SchedulerConfiguration m_oSchedulerConfig = null;

        public TrackingSearchControl trackingSearchControl1;
        private TrackingDisplayControl trackingDisplayControl1;
        private SplitContainer splitContainerTracking;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        #endregion Variables

        #region Control Creation

        public BaseTrackingControl()
        {
            InitializeComponent();

            // The Graphics object exists only to read DpiX and is disposed at once; this runs
            // after InitializeComponent, so these values replace the designer's splitter distance
            // of 162.
            using (Graphics graphics = this.CreateGraphics())
            {
                // Scales the 190-pixel width designed at 96 DPI to the screen's actual DPI, so at
                // 144 DPI both the splitter position and the minimum width become 285 pixels and
                // the search pane keeps its proportion.
                splitContainerTracking.SplitterDistance = Convert.ToInt32(190.0F * graphics.DpiX / 96.0F);
                splitContainerTracking.Panel1MinSize = Convert.ToInt32(190.0F * graphics.DpiX / 96.0F);
            }
        }

        /// <summary>
        /// Sets the appropriate tracking display to the search option passed in.
        /// </summary>
        /// <param name="intSearchOption"></param>
        /// <param name="sSearchString"></param>
        public void SelectTrackingDisplay(int intSearchOption, string sSearchString)
        {
            // Goes through the search control rather than the display, so the search pane shows
            // the same option and string as the results.
            trackingSearchControl1.SelectTrackingDisplay(intSearchOption, sSearchString);
        }

        /// <summary>
        /// Selects the a highlighted list item in the display data control
        /// </summary>
        /// <param name="sPartCode"></param>
        /// <param name="sPartSequenceNumber"></param>
        public void SelectHighlightedItemonListView(string sPartCode, int sPartSequenceNumber)
        {
            trackingDisplayControl1.SelectHighlightedItemonListView(sPartCode, sPartSequenceNumber);
        }

        /// <summary>
        /// Selects the a highlighted list item in the display data control
        /// </summary>
        /// <param name="LineItemID"></param>
        public void SelectHighlightedItemonListView(Guid LineItemID)
        {
            trackingDisplayControl1.SelectHighlightedItemonListView(LineItemID);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion Control Creation

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.trackingDisplayControl1 = new TrackingDisplayControl();
            this.trackingSearchControl1 = new TrackingSearchControl();
            this.splitContainerTracking = new System.Windows.Forms.SplitContainer();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTracking)).BeginInit();
            this.splitContainerTracking.Panel1.SuspendLayout();
            this.splitContainerTracking.Panel2.SuspendLayout();
            this.splitContainerTracking.SuspendLayout();
            this.SuspendLayout();
            // 
            // trackingDisplayControl1
            // 
            this.trackingDisplayControl1.AutoScroll = true;
            this.trackingDisplayControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.trackingDisplayControl1.Location = new System.Drawing.Point(0, 0);
            this.trackingDisplayControl1.Name = "trackingDisplayControl1";
            this.trackingDisplayControl1.Size = new System.Drawing.Size(601, 568);
            this.trackingDisplayControl1.TabIndex = 1;
            this.trackingDisplayControl1.OnRefresh += new System.EventHandler(this.Refresh);
            // 
            // trackingSearchControl1
            // 
            this.trackingSearchControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.trackingSearchControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.trackingSearchControl1.Location = new System.Drawing.Point(0, 0);
            this.trackingSearchControl1.Name = "trackingSearchControl1";
            this.trackingSearchControl1.Size = new System.Drawing.Size(162, 568);
            this.trackingSearchControl1.TabIndex = 1;
            // 
            // splitContainerTracking
            // 
            this.splitContainerTracking.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerTracking.Location = new System.Drawing.Point(0, 0);
            this.splitContainerTracking.Name = "splitContainerTracking";
            // 
            // splitContainerTracking.Panel1
            // 
            this.splitContainerTracking.Panel1.Controls.Add(this.trackingSearchControl1);
            // 
            // splitContainerTracking.Panel2
            // 
            this.splitContainerTracking.Panel2.Controls.Add(this.trackingDisplayControl1);
            this.splitContainerTracking.Size = new System.Drawing.Size(767, 568);
            this.splitContainerTracking.SplitterDistance = 162;
            this.splitContainerTracking.TabIndex = 2;
            // 
            // BaseTrackingControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerTracking);
            this.Name = "BaseTrackingControl";
            this.Size = new System.Drawing.Size(767, 568);
            this.splitContainerTracking.Panel1.ResumeLayout(false);
            this.splitContainerTracking.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTracking)).EndInit();
            this.splitContainerTracking.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        #region Initialization

        /// <summary>
        /// Initializes the user control
        /// </summary>
        /// <param name="da"></param>
        /// <param name="config"></param>
        /// <param name="ClsAppObject"></param>
        public void Initialize(BaseDataAccess da, SchedulerConfiguration config, clsApplicationObject ClsAppObject)
        {
            m_clsAppObject = ClsAppObject;
            m_oBaseDataAccess = da;
            m_oSchedulerConfig = config;

            // Initialize must run before any search, because this data access object is built from
            // the passed-in configuration and connection, and the display control needs it.
            m_oDataAccess = new TrackingDataAccess(m_oBaseDataAccess.FENMEROConnectionString, m_oSchedulerConfig.ResolutionHeight, m_oSchedulerConfig.ResolutionWidth,
                                                    m_oSchedulerConfig.CommandTimeOut, ClsAppObject.User, m_oSchedulerConfig.DealerSystem, m_oSchedulerConfig.UseWorkCalendar,
                                                    m_oSchedulerConfig.StartDateAutoOverRide, m_oSchedulerConfig.ShipDateBufferDays);

            // Wiring the search and clear events comes before the search control is initialized,
            // so nothing that control raises while it sets itself up is lost.
            InitializeCustomEvents();
            // Each search type is gated by its own user permission, passed in the order sales
            // order, work order, sequence number, shipment, which must match the parameter order
            // of the search control.
            trackingSearchControl1.Initialize(BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPTrackSearchSO"),
                                                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPTrackSearchWO"),
                                                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPTrackSearchSeqNumber"),
                                                BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPTrackSearchShipment"));

            trackingDisplayControl1.Initialize(m_oBaseDataAccess, m_oDataAccess, m_oSchedulerConfig, m_clsAppObject);
        }

        /// <summary>
        /// This method initializes the "customized" events
        /// </summary>
        private void InitializeCustomEvents()
        {
            //I'm not trying to reinvent the C# original onclick event (i tried that and it wont work because it doesn't pass the search string)
            trackingSearchControl1.Search += new SearchClick(OnSearch);
            trackingSearchControl1.ClearClick += new ClearClick(trackingSearchControl1_ClearClick);
        }

        void trackingSearchControl1_ClearClick()
        {
            // Clearing resets the display to show nothing; the stored search is kept, so a later
            // refresh brings the last results back.
            trackingDisplayControl1.ChangeControlView(DisplayOptions.None);
        }

        /// <summary>
        /// Called when the form's search is clicked
        /// </summary>
        /// <param name="searchOption"></param>
        /// <param name="searchString"></param>
        private void OnSearch(int searchOption, string searchString)
        {
            trackingDisplayControl1.DoSearch(searchOption, searchString);

            //Let's store the search string and the option given
            m_searchOption = searchOption;
            // The option and string are stored only after DoSearch returns, so if the search
            // throws, a later refresh repeats the previous successful search.
            m_searchString = searchString;
        }

        /// <summary>
        /// event handler where we're going to reload our data
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Refresh(object sender, EventArgs e)
        {
            //Refresh search
            trackingDisplayControl1.DoSearch(m_searchOption, m_searchString);
        }
        #endregion Initialization

    }
}
