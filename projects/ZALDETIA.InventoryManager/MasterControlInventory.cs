/*
 * Hosts an inventory dashboard as a user control: a toolbar of commands, a tab control (tcMaster)
 * in which each page hosts one feature control, and a header text showing the current page. The
 * host calls Initialize, sets DataAccess and then calls InitialLoad, which reads the user's rights
 * and enables or hides commands to match. Most commands either open a modal dialog or open a tab
 * keyed by its Tag text, and focus that tab instead if IsPanelItemExist already finds it. Tabs are
 * owner-drawn with a close box; clicking that box disposes the hosted control and removes the
 * page. A background thread recalculates manufactured item costs, sends progress back to the UI
 * thread through Invoke, and stops when a shared flag is set.
 */
namespace ZALDETIA.InventoryManager
{
	using System;
	using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Resources;
    using System.Reflection;
    using System.Threading;

	using System.Data;
	using System.Data.SqlClient;
	
	using System.Windows.Forms;

	using TormeVex;
	using TormeVex.Inventory;
	using ZALDETIA.SchedulerNET;
	using ZALDETIA.TransactionControl;
	using ZALDETIA.User;
	using System.Security.Cryptography;
	using TormeVex.Purchasing;


	public class MasterControlInventory : System.Windows.Forms.UserControl
	{
		private const string APPLICATION_NAME = "Inventory";
		/// <summary>
		/// Header text shown on load and again after the last tab is closed.
		/// </summary>
		public const string DISPLAY_TEXT = "Inventory Dashboard";
	
		#region Forms variables
        private System.ComponentModel.IContainer components;
        private ZALDETIA.Controls.TextControl textControl1;
		private ToolStrip tbrTop;
		private Panel pnlMain;
		private StatusBar sbrBottom;
		private System.Windows.Forms.StatusBarPanel sbrPanelLeft;
		private System.Windows.Forms.StatusBarPanel sbrPanelRight;
		private System.Windows.Forms.Panel pnlData;
		private System.Windows.Forms.MenuItem mnuSearchVendor;
		private System.Windows.Forms.ToolStripButton btnSearch;
		private System.Windows.Forms.ToolStripButton btnNew;
		private System.Windows.Forms.ToolStripDropDownButton btnNewDropDown;
		private System.Windows.Forms.ToolStripMenuItem miNewItem;
		private System.Windows.Forms.ToolStripMenuItem miNewGroup;
		private System.Windows.Forms.ToolStripDropDownButton btnRoutinesDropDown;
		private System.Windows.Forms.ToolStripMenuItem miInventoryAdjustment;
		private System.Windows.Forms.ToolStripMenuItem miInvAdjustmentQtyOnHand;
		private System.Windows.Forms.ToolStripMenuItem miInvAdjustmentQtyScrap;
		private System.Windows.Forms.ToolStripMenuItem miBelowThreshold;
		private System.Windows.Forms.ToolStripMenuItem weeklyUsageToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem miUpdateInventoryClassification;
		private System.Windows.Forms.ToolStripMenuItem miCalculateRollupCosts;
		private ToolStripProgressBar tspbUpdate;
		private ToolStripButton tsbCancelUpdate;
		private ToolStripLabel tslblProgress;
		private ToolStripDropDownButton btnReportsDropDown;
		private ToolStripMenuItem tsmnuReports;
		private ToolStripMenuItem tsmnuStandardCostReport;
		private ToolStripMenuItem tsmnuMassMaintenance;
		private ToolStripMenuItem tsmnuTransferRequest;
		private System.Windows.Forms.TabControl tcMaster;
		
		#endregion
        #region Private Variables
		/// <summary>
		/// Data access object supplied through DataAccess; it is passed to every child control and
		/// used for every lookup, so it must be set before any command runs.
		/// </summary>
		private ZALDETIA.SchedulerNET.BaseDataAccess m_oDA;
		/// <summary>
		/// Application object from Initialize; its User is the identity checked for every
		/// permission.
		/// </summary>
		private ZALDETIA.ApplicationObject.clsApplicationObject oAppObject = null;
		/// <summary>
		/// Scheduler configuration from Initialize; SetSecurityToControl reads it during
		/// InitialLoad, so Initialize must run first.
		/// </summary>
		private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oSchedulerConfig = null;
		/// <summary>
		/// Cancel flag set on the UI thread by the Cancel Update button and read by the cost update
		/// worker after each row; the worker resets it to false when its loop ends.
		/// </summary>
		private bool m_CancelUpdate = false;
		/// <summary>
		/// The cost update worker; miCalculateRollupCosts_Click checks it so that only one update
		/// runs at a time.
		/// </summary>
		private Thread m_UpdateThread = null;
		/// <summary>
		/// Permission flags filled by SetUserSecurity; they start false, so every guarded command
		/// stays disabled until the rights have been read.
		/// </summary>
		private bool m_bInventoryItemAdd;
		private bool m_bInventoryGroupAdd;
		private bool m_bInventoryReorderPointView;
		private bool m_bReportView;
		private bool m_bInventoryItemView;
		private bool m_bInventoryAdjustment;
		private Icon m_oIcon;
		/// <summary>
		/// The single non-modal search window, or null when none is open; btnSearch_Click reuses it
		/// and Search_FormClosed clears it.
		/// </summary>
		private ZALDETIA.InventoryManager.CommonLibrary.FormSearch m_frmSearch = null;
        #endregion
        #region Private Constants
		/// <summary>
		/// Side length in pixels at 96 DPI of the square close box drawn on each tab; drawing and
		/// hit testing both scale it by the screen DPI.
		/// </summary>
		private const int CLOSE_SIZE = 10;

		#endregion

		/// <summary>
		/// Signature used with Control.Invoke to run UpdateProgressBar on the UI thread.
		/// </summary>
		private delegate void ProgressBarUIUpdate(int Target, int Progress);

		/// <summary>
		/// Raised by the cost update worker with (row count, rows reached); InitialLoad attaches
		/// its only handler.
		/// </summary>
		private event ProgressBarUpdate OnProgressBarUpdate;

		/// <summary>
		/// Raised through OnDisplayPurchaseOrder when a child control asks for a purchase order;
		/// the host's handler returns the form it opened.
		/// </summary>
		public event ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler DisplayPurchaseOrder;

		#region Public Events

		/// <summary>
		/// Only stores the host's objects and touches no controls; InitialLoad depends on these
		/// values being present.
		/// </summary>
		public void Initialize(Icon oIcon,ZALDETIA.ApplicationObject.clsApplicationObject AppObject, ZALDETIA.SchedulerNET.SchedulerConfiguration schedulerConfiguration)
		{
            m_oSchedulerConfig = schedulerConfiguration;

            oAppObject = AppObject;

			m_oIcon = oIcon;
		}

        /// <summary>
        /// Guards InitialLoad so its setup runs once; a repeated call does nothing and so never
        /// attaches the progress handler twice.
        /// </summary>
        bool m_InitialLoad = true;
		public void InitialLoad()
		{
            if (m_InitialLoad)
            {
                SetUserSecurity();
                OnProgressBarUpdate += new ProgressBarUpdate(MasterControlInventory_OnProgressBarUpdate);
                // The progress bar stays hidden with a 0..1 range until a cost update shows it.
                tspbUpdate.Minimum = 0;
                tspbUpdate.Maximum = 1;
                tspbUpdate.Visible = false;
                m_InitialLoad = false;
            }
		}

		#endregion  

		#region constructors

		/// <summary>
		/// Tags the two adjustment menu items with their QuantityAdjustType so that the one shared
		/// handler, miInvAdjustmentQty_Click, can tell them apart.
		/// </summary>
		public MasterControlInventory()
		{
			InitializeComponent();
			miInvAdjustmentQtyOnHand.Tag = QuantityAdjustType.OnHandQuantity;
			miInvAdjustmentQtyScrap.Tag = QuantityAdjustType.ScrapQuantity;
		}

		#endregion

		public ZALDETIA.SchedulerNET.BaseDataAccess DataAccess
		{
			get
			{
				return m_oDA;
			}
			set
			{
				m_oDA = value;
			}
		}

		#region private methods
		void MasterControlInventory_OnProgressBarUpdate(int Target, int Progress)
		{
			// Runs on the worker thread; Invoke blocks the worker until the UI thread has applied
			// the update, because toolbar items may only be changed on the thread that owns them.
			ProgressBarUIUpdate delegateProgressBarUpdate = new ProgressBarUIUpdate(UpdateProgressBar);

			Invoke(delegateProgressBarUpdate, new object[] {Target, Progress});
		}
		private void UpdateProgressBar(int Target, int Progress)
		{
			// Example: Target 250, Progress 40 shows the bar with Maximum 250 and Value 40 and
			// sets the label to "40/250". Progress 0 below the target changes nothing. Progress at
			// or above Target, as on the last row, on the (0,0) sent for an empty table or on the
			// (1,1) sent by cancel, hides the label, the cancel button and the bar.
			if (Progress < Target)
			{
				if (Progress > 0)
				{
					tspbUpdate.Visible = true;
					tspbUpdate.Maximum = Target;
					tspbUpdate.Value = Progress;
					tslblProgress.Text = Progress.ToString() + "/" + Target.ToString();
				}
			}
			else
			{
				tslblProgress.Visible = false;
				tsbCancelUpdate.Visible = false;
				tspbUpdate.Visible = false;
			}
		}
		private void SetUserSecurity()
		{
			// Flags are applied to the controls twice: the first pass uses the values they already
			// hold (all false on first load) and the second uses the rights just read. If
			// oAppObject is null, the flags keep their previous values.
			SetSecurityToControl();
			if (oAppObject != null)
			{

				m_bInventoryItemAdd = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPInventoryItemAdd"));
				m_bInventoryGroupAdd = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPInventoryGroupAdd"));
				m_bInventoryReorderPointView = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPInventoryReorderPointView"));
				m_bReportView = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPReportView"));
				m_bInventoryItemView = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPInventoryItemView"));
				m_bInventoryAdjustment = (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "TPInventoryAdjustment"));
			}
			SetSecurityToControl();
		}
		private void SetSecurityToControl()
		{
			// Each command is enabled from its own flag. The New button needs either add right.
			// Mass Maintenance and Transfer Request are shown only when the feature is switched on
			// in configuration and the user holds the right; for Transfer Request either of two
			// rights is enough.
			miNewItem.Enabled = m_bInventoryItemAdd;
			miNewGroup.Enabled = m_bInventoryGroupAdd;
			miInventoryAdjustment.Enabled = m_bInventoryAdjustment;
			miBelowThreshold.Enabled = m_bInventoryReorderPointView;
			btnReportsDropDown.Enabled = m_bReportView;
			btnSearch.Enabled = m_bInventoryItemView;
			tsmnuMassMaintenance.Visible = 
				(m_oSchedulerConfig.TrackPointMassMaintenance && 
				(ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "MPTrackPointMassMaintenance")));
			tsmnuTransferRequest.Visible = m_oSchedulerConfig.InventoryTransferRequest && (ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "MPInventoryTransferRequest") || ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(oAppObject.User, "MPInventoryTransferRequestCanComplete"));
			btnNew.Enabled = m_bInventoryItemAdd || m_bInventoryGroupAdd;
		}
		private void DisposeSetupItemMaster(ZALDETIA.ItemMasterControl.SetupItemMaster control)
		{
			// Detaches the three handlers this class adds to an item master control before
			// disposing it, so the disposed control keeps no delegates pointing back to this
			// dashboard.
			control.ShowJournalBasedOnLocation -= new ShowJournalHandler(SetupItemMaster_ShowJournalBasedOnLocation);
			control.ShowChartBasedOnLocation -= new ShowChartHandler(SetupItemMaster_ShowChartBasedOnLocation);
			control.DisplayPurchaseOrder -= new ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler(OnDisplayPurchaseOrder);
			control.Dispose();
		}
		/// <summary>
		/// Find the Panel if exists
		/// </summary>
		/// <param name="text"></param>
		/// <param name="index"></param>
		/// <returns></returns>
        public bool IsPanelItemExist(string text, ref int index)
		{
			// Linear scan comparing each page's Tag text with text; the first match wins. index is
			// written only on a match, so a caller's -1 survives a miss. Every page needs a
			// non-null Tag, and each page created in this class sets one.
			bool bExists = false;

			for (int iPanel = 0; iPanel < tcMaster.TabPages.Count; iPanel++)
			{
				if (tcMaster.TabPages[iPanel].Tag.ToString() == text)
				{
					bExists = true;
					index = iPanel;
					break;
				}
			}
			return bExists;
		}
		private void FormMain_Load(object sender, System.EventArgs e)
		{
            // Shows the default header when the control first loads.
            textControl1.DisplayText = DISPLAY_TEXT;

		}
		private void tspMaster_CloseButtonClick(object oSender, System.Windows.Forms.MouseEventArgs e)
		{
			// Only left clicks are tested, and only against the close box of the currently
			// selected tab.
			if (e.Button == System.Windows.Forms.MouseButtons.Left)
			{
				using (Graphics g = this.CreateGraphics())
				{
					int nX = e.X;
					int nY = e.Y;

					Rectangle rcCloseButton = tcMaster.GetTabRect(tcMaster.SelectedIndex);
					// Same geometry as tcMaster_DrawItem: the box starts 13 scaled pixels left of
					// the tab's right edge and 2 pixels down, and is CLOSE_SIZE scaled on each
					// side. At 144 DPI, 13*144/96 = 19.5, which Convert.ToInt32 rounds to 20, and
					// the side is 10*1.5 = 15.
					rcCloseButton.Offset(rcCloseButton.Width - Convert.ToInt32(13 * g.DpiX / 96), 2);
					rcCloseButton.Width = Convert.ToInt32(CLOSE_SIZE * g.DpiX / 96);
					rcCloseButton.Height = Convert.ToInt32(CLOSE_SIZE * g.DpiY / 96);

					// The comparisons are strict, so a click exactly on the box outline does not
					// close the tab.
					if ((nX > rcCloseButton.X && nX < rcCloseButton.Right) && (nY > rcCloseButton.Y && nY < rcCloseButton.Bottom))
					{
						int iSelectedPageIndex = tcMaster.SelectedIndex;

						// Need to dispose of controls
						IDisposable ctrl = tcMaster.TabPages[iSelectedPageIndex].Controls[0];
						// Each tab holds its feature control as Controls[0]; item master controls
						// go through DisposeSetupItemMaster so their events are detached before
						// disposal.
						if (ctrl != null)
						{
							if (ctrl is ZALDETIA.ItemMasterControl.SetupItemMaster)
							{
								DisposeSetupItemMaster((ZALDETIA.ItemMasterControl.SetupItemMaster)ctrl);
							}
							else
							{
								ctrl.Dispose();
							}
						}
						tcMaster.TabPages.RemoveAt(iSelectedPageIndex);

						// After the removal the tab control has selected another page, and the
						// header follows it; with no pages left the header returns to
						// DISPLAY_TEXT.
						if (tcMaster.TabPages.Count > 0)
						{
							iSelectedPageIndex = tcMaster.SelectedIndex;
							TabPage oTP = tcMaster.TabPages[iSelectedPageIndex];
							textControl1.DisplayText = oTP.Text;
						}
						else
						{
							textControl1.DisplayText = DISPLAY_TEXT;
						}
					}
				}
			}
		}
		private void tspMaster_TabIndexChanged(object sender, System.EventArgs e)
		{
			// Wired to TabIndexChanged, which reports changes to the control's TabIndex property
			// rather than to the selected page; it shows the selected page's caption in a message
			// box.
			int iCurrentIndex = tcMaster.SelectedIndex;
			TormeVex.ZALDETIABox.Show(tcMaster.TabPages[iCurrentIndex].Text, "", MessageBoxButtons.OK);
		}
		private void tspMaster_Click(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when there are no pages, so the header is then left unchanged.
			int iCurrentIndex = tcMaster.SelectedIndex;
			if (iCurrentIndex >= 0)
			{
				TabPage oTP = tcMaster.TabPages[iCurrentIndex];
				textControl1.DisplayText = oTP.Text;
			}

		}
		/// <summary>
		/// Opens or focuses the single "Setup-Journal" tab, whose TransactionMasterControl hosts
		/// journal sub-tabs. The journal builders below rely on this tab being selected on return,
		/// because they read Controls[0] of the selected page right after the call.
		/// </summary>
		private void SetupJournal()
		{
			int index = -1;
			string text = "Setup-Journal";
			if (IsPanelItemExist(text, ref index))
			{
				tcMaster.SelectedIndex = index;
				return;
			}

			TransactionMasterControl itsMasterControl = new TransactionMasterControl();
			itsMasterControl.Initialize(false);
			// Sub-tab close requests from the journal host come back through CloseJournalTab.
			itsMasterControl.TabPageClose += new EventHandler(CloseJournalTab);
			itsMasterControl.Dock = DockStyle.Fill;
			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(itsMasterControl);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
			tcMaster.SelectedIndex = tcMaster.TabPages.Count - 1;
		}

		private void CloseJournalTab(object sender, EventArgs e)
		{
			// Assumes the selected outer tab is the journal tab. sender is the inner journal page,
			// whose Tag is the TagObject built by a journal builder; its ID and text are passed
			// back to close that sub-tab.
			TransactionMasterControl control = (TransactionMasterControl) tcMaster.TabPages[tcMaster.SelectedIndex].Controls[0];
			ZALDETIA.BaseControls.TagObject item = (ZALDETIA.BaseControls.TagObject) ((TabPage) sender).Tag;

			control.CloseTabStripPanelJournal(item.ID, Convert.ToString(item.Object));
		}

        void SetupItemMaster_ShowJournalBasedOnLocation(object sender, ItemLocation itemLoc)
		{
			// Called by an item master control with the item's limited info as sender. It makes
			// sure the journal tab exists, closes any sub-tab already open for the same item and
			// location so that it is rebuilt fresh, and then adds a journal at itemLoc's branch.
			SetupJournal();

			InventoryItemLimitedInfo item = (InventoryItemLimitedInfo) sender;

			TransactionMasterControl control = (TransactionMasterControl) tcMaster.TabPages[tcMaster.SelectedIndex].Controls[0];
			int iSelectedIndex = 0;
			InventoryItem itm = m_oDA.GetInventoryItem(item.ItemID);

			if (control.IsPanelJournalLocationExist(item.ItemID, item.Location, ref iSelectedIndex))
			{
				control.CloseTabPageFromIndex(iSelectedIndex);
			}

			// The three journal builders differ only in the branch ID passed, the boolean argument
			// and the TagObject label; here the branch comes from the chosen location and the flag
			// is false.
			TransactionControl transctrlJournal = new TransactionControl(m_oDA, m_oSchedulerConfig, oAppObject, item.ItemID, itemLoc.BranchID, false);
			// The toggle events loop back into this class, so a journal can open the item master
			// view or the all-locations view of its item as further sub-tabs.
			transctrlJournal.ToggleItemMasterEvent += CreateItemMasterTab;
			transctrlJournal.ToggleAllLocationsEvent += CreateAllLocationsTab;

			// The sub-tab is added only when the item lookup finds the item; otherwise the
			// transaction control is built but never shown.
			if (itm != null)
			{
				ZALDETIA.BaseControls.TagObject obj = new ZALDETIA.BaseControls.TagObject(itm.ItemID, item.Location);
				control.AddTabStripPanelJournal(itm.Code, -1, obj, transctrlJournal);
			}
		}

		private void CreateItemMasterTab(int itemID)
		{
			// No existing sub-tab is looked up or closed here, so each toggle adds another
			// sub-tab.
			SetupJournal();
			TransactionMasterControl control = (TransactionMasterControl) tcMaster.TabPages[tcMaster.SelectedIndex].Controls[0];

			InventoryItem itm = m_oDA.GetInventoryItem(itemID);

			// Branch 0 with the flag true, in contrast to CreateAllLocationsTab, which passes
			// branch 0 with the flag false.
			TransactionControl transctrlJournal = new TransactionControl(m_oDA, m_oSchedulerConfig, oAppObject, itemID, 0, true);
			transctrlJournal.ToggleItemMasterEvent += CreateItemMasterTab;
			transctrlJournal.ToggleAllLocationsEvent += CreateAllLocationsTab;

			if (itm != null)
			{
				// The label "Item Master" takes the place of a location in the TagObject, and
				// CloseJournalTab later passes it back as the location text.
				ZALDETIA.BaseControls.TagObject obj = new ZALDETIA.BaseControls.TagObject(itm.ItemID, "Item Master");
				control.AddTabStripPanelJournal(itm.Code, -1, obj, transctrlJournal);
			}
		}

		private void CreateAllLocationsTab(int itemID)
		{
			SetupJournal();
			TransactionMasterControl control = (TransactionMasterControl) tcMaster.TabPages[tcMaster.SelectedIndex].Controls[0];

			InventoryItem itm = m_oDA.GetInventoryItem(itemID);

			TransactionControl transctrlJournal = new TransactionControl(m_oDA, m_oSchedulerConfig, oAppObject, itemID, 0, false);
			transctrlJournal.ToggleItemMasterEvent += CreateItemMasterTab;
			transctrlJournal.ToggleAllLocationsEvent += CreateAllLocationsTab;

			if (itm != null)
			{
				ZALDETIA.BaseControls.TagObject obj = new ZALDETIA.BaseControls.TagObject(itm.ItemID, "All Locations");
				control.AddTabStripPanelJournal(itm.Code, -1, obj, transctrlJournal);
			}
		}

        void SetupItemMaster_ShowChartBasedOnLocation(object sender, ItemLocation itemLoc)
		{
			// Shows a modal chart for the item using the full item's ItemLocations and the chosen
			// branch; the form is disposed once the dialog closes.
			InventoryItemLimitedInfo item = (InventoryItemLimitedInfo) sender;
			InventoryItem itm = m_oDA.GetInventoryItem(item.ItemID);

			ChartForm frmChart = new ChartForm(m_oSchedulerConfig);
			frmChart.Initialize(item.Code, item.ItemID, itm.ItemLocations, itemLoc.Branch);
			frmChart.ShowDialog(this);
			frmChart.Dispose();
		}
		private void miBelowThreshold_Click(object sender, System.EventArgs e)
		{
            InventoryManagerClick();
		}

        private void InventoryManagerClick()
        {
            // Opens or focuses the "Inventory Management" tab. The null group list is cast so that
            // the list overload of Initialize is chosen.
            int index = -1;
            string text = "Inventory Management";
            if (IsPanelItemExist(text, ref index))
            {
                tcMaster.SelectedIndex = index;
                return;
            }

            ZALDETIA.ItemMasterControl.SetupItemMaster oSIM = new ZALDETIA.ItemMasterControl.SetupItemMaster(oAppObject, m_oSchedulerConfig);
            oSIM.DataAccess = m_oDA;
            oSIM.m_oSchedulerConfig = m_oSchedulerConfig;
            oSIM.Initialize((List<InventoryItemGroup>)null);

            // The journal, chart and purchase order handlers attached here are the ones
            // DisposeSetupItemMaster detaches when the tab is closed.
            oSIM.ShowJournalBasedOnLocation += new ShowJournalHandler(SetupItemMaster_ShowJournalBasedOnLocation);
            oSIM.ShowChartBasedOnLocation += new ShowChartHandler(SetupItemMaster_ShowChartBasedOnLocation);
            oSIM.Dock = DockStyle.Fill;

            oSIM.DisplayPurchaseOrder += new ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler(OnDisplayPurchaseOrder);

            TabPage tspi = new TabPage();
            tspi.Name = "oTSPI";
            tspi.UseVisualStyleBackColor = true;
            tspi.Text = text;
            tspi.Tag = text;
            tspi.Controls.Add(oSIM);

            tcMaster.TabPages.Add(tspi);
            index = tcMaster.TabPages.IndexOf(tspi);
            tcMaster.SelectedIndex = index;
            textControl1.DisplayText = text;
        }

		private ZALDETIA.ItemMasterControl.SetupItemMaster SetupInventory(List<InventoryItemGroup> alItemMasterGroups)
		{
			// Opens the "Set Up Inventory" tab or reuses it, and returns its control so callers
			// can add or edit items in it. When the tab already exists, alItemMasterGroups is
			// ignored.
			int index = -1;

			string text = "Set Up Inventory";
            ZALDETIA.ItemMasterControl.SetupItemMaster oSIM = null;
            if (IsPanelItemExist(text, ref index))
            {
                tcMaster.SelectedIndex = index;
                oSIM = (ZALDETIA.ItemMasterControl.SetupItemMaster)tcMaster.TabPages[index].Controls[0];
                return oSIM;
            }

			oSIM = new ZALDETIA.ItemMasterControl.SetupItemMaster(oAppObject, m_oSchedulerConfig);
			oSIM.DataAccess = m_oDA;
			oSIM.Initialize(true, alItemMasterGroups);
			oSIM.Dock = DockStyle.Fill;

			// Only the journal and chart events are attached here; no purchase order handler is
			// added.
			oSIM.ShowJournalBasedOnLocation += new ShowJournalHandler(SetupItemMaster_ShowJournalBasedOnLocation);
			oSIM.ShowChartBasedOnLocation += new ShowChartHandler(SetupItemMaster_ShowChartBasedOnLocation);

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(oSIM);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
			return oSIM;

		}

		private void ViewReport(TormeVex.ActiveReport Report, List<InventoryItemGroupLimitedInfo> Groups, List<Branch> selectedItemLocations)
		{
            // Handler for ChooseReport.ViewReport. Report XML is written to a new GUID-named file
            // in the folder that holds this assembly. The generator is chosen by report name, and
            // the result is shown in a modal Invoice dialog; the file is deleted afterwards.
            bool bRet=true;
			this.Cursor = Cursors.WaitCursor;

			string sXmlFilePath = typeof(MasterControlInventory).Assembly.Location;
			// The folder is everything before the last backslash of the assembly's path.
			string tempDirectory = sXmlFilePath.Substring(0, sXmlFilePath.LastIndexOf("\\"));
			string xmlFile = tempDirectory + "\\" + Guid.NewGuid() + ".xml";

            Branch location = null;
            // With no selected locations, location stays null and the three named reports pass
            // branch 0.
            if (selectedItemLocations.Count > 0)
            {
                location = selectedItemLocations[0];
            }

		    switch (Report.Name)
			{
                case "InventoryWIP":
                    // The three named reports use only the first group, so Groups must hold at
                    // least one entry for them.
                    bRet = m_oDA.GenerateReportInventoryWIPXml(ref xmlFile, m_oSchedulerConfig.ResolutionWidth,
                         m_oSchedulerConfig.ResolutionHeight, Groups[0].GroupID, (location == null ? 0 : location.BranchID));

					break;

				case "InventoryCommittedPresent":
                    bRet = m_oDA.GenerateReportInventoryCommittedXml(ref xmlFile, (byte)Enumerations.CommittedDelPending.Present, m_oSchedulerConfig.ResolutionWidth,
                            m_oSchedulerConfig.ResolutionHeight, Groups[0].GroupID, (location == null ? 0 :
                                    location.BranchID));

					break;

				case "InventoryCommittedFuture":
                    // Differs from the Present case only in the CommittedDelPending value passed.
                    bRet = m_oDA.GenerateReportInventoryCommittedXml(ref xmlFile, (byte)Enumerations.CommittedDelPending.Future, 
                             m_oSchedulerConfig.ResolutionWidth, m_oSchedulerConfig.ResolutionHeight, Groups[0].GroupID, 
                                    (location == null ? 0 : location.BranchID));

					break;

                default:
                    // For each of the groups returned from the selection dialog, obtain the 
                    // entire group hierarchy below that group and consolidate it into one structure.
                    List<InventoryItemGroup> grps = new List<InventoryItemGroup>();
                    foreach (InventoryItemGroupLimitedInfo g in Groups)
                    {
                        InventoryItemGroup iig = m_oDA.GetInventoryItemGroup(g.GroupID, true);
                        grps.Add(iig);
                    }

                    // Any other report name goes through the reflection-loaded creator, which
                    // receives every selected group expanded into its subtree together with all
                    // selected locations.
                    IReportCreator oReportGenerator = CreateReportObject();
                    
                    // The using block scopes the timer to the XML generation call alone.
                    using (ZALDETIA.View.ViewPerformanceTimer tmr = new ZALDETIA.View.ViewPerformanceTimer("ViewReport", "Finished generating report XML for inventory report"))
                        oReportGenerator.GenerateInventoryReportXML(xmlFile, grps, selectedItemLocations);

                    break;
			}

			// After the XML Report has been generated, lauch the Invoice form and pass the file information.
			if (bRet)
			{
				// Runs only when generation reported success; when it fails, no dialog opens and
				// this method does not delete the file.
				ZALDETIA.Reporting.Invoice oInvoice = new ZALDETIA.Reporting.Invoice();
				oInvoice.Initialize(oAppObject, null, null);
				oInvoice.DisplayReport(xmlFile, Report.Name, Report.Definition, Report.RecordSetPattern,
					new ActiveReportList(m_oDA.GetAllActiveReportsInv(null).ToArray()), Report.LayoutType, 
					Report.ScriptReferences);
                // The wait cursor is cleared before the modal dialog so it does not stay up while
                // the user reads the report.
                this.Cursor = Cursors.Default;
				oInvoice.ShowDialog(this);
				oInvoice.Dispose();

				// When closing the invoice form, delete the xml file.
				System.IO.FileInfo oFile = new System.IO.FileInfo(xmlFile);
				// Deletion happens only after the Invoice dialog has closed and been disposed.
				if (oFile.Exists)
					oFile.Delete();
				oFile = null;
			}

			this.Cursor = Cursors.Default;
		}

        private IReportCreator CreateReportObject()
        {
            // Both the assembly name and the class name come from the scheduler configuration.
            string assemblyName;
            string typeName;
            assemblyName = m_oSchedulerConfig.InventoryReportAssembly;
            typeName = m_oSchedulerConfig.InventoryReportClass;
            
            IReportCreator report = null;
            //time to use some reflection
            Assembly assem = Assembly.Load(assemblyName);
            if (assem != null) 
            {
                // The second argument makes the type name lookup ignore case. A null result raises
                // an ApplicationException naming the assembly and type, and a class that does not
                // implement IReportCreator fails on the cast.
                report = (IReportCreator)assem.CreateInstance(typeName, true);
                if (report == null) 
                {
                    throw new ApplicationException("Could not create Inventory Report object " + assemblyName + "." + typeName);
                }
            }
            return report;
        }

		private void miNewGroup_Click(object sender, System.EventArgs e)
		{
			// A new group with GroupID 0 is handed to the modal add-group form; nothing is read
			// back from it afterwards.
			InventoryItemGroup oItemGroup = new InventoryItemGroup();
			oItemGroup.GroupID = 0;
			ZALDETIA.ItemMasterControl.FormAddInventoryGroup oFormAddInventoryGroup = new ZALDETIA.ItemMasterControl.FormAddInventoryGroup();
			oFormAddInventoryGroup.InitializeAdditionalData(m_oDA, oItemGroup, oAppObject);
			oFormAddInventoryGroup.ShowDialog();
			oFormAddInventoryGroup.Dispose();
		}


		private void miNewItem_Click(object sender, System.EventArgs e)
		{
			// Opens or reuses the "Set Up Inventory" tab and starts a blank new item in it.
			ZALDETIA.ItemMasterControl.SetupItemMaster ctrl = SetupInventory(new List<InventoryItemGroup>());
			InventoryItem item = new InventoryItem();
			ctrl.NewItemMaster(item);
		}


		private ZALDETIA.VendorControl.SetupVendor SetupVendorMasterSearch(List<VendorLimitedInfo> vendorInfoList)
		{
			// Shares the "Set Up Vendors" tab with SetupVendorMasterAll. The search variant clears
			// the control's search results and adds the vendors to them, while the all variant
			// appends to the all-vendor list without clearing. Whichever variant creates the tab
			// decides how its new control is initialized.
			int index = -1;

			string text = "Set Up Vendors";
			ZALDETIA.VendorControl.SetupVendor oSV = null;
			if (IsPanelItemExist(text, ref index))
			{
				tcMaster.SelectedIndex = index;
				oSV = (ZALDETIA.VendorControl.SetupVendor)tcMaster.TabPages[index].Controls[0];
				oSV.ClearSearch();
				foreach (VendorLimitedInfo vendor in vendorInfoList)
				{
					oSV.AddVendorToSearchResultList(vendor);
				}
				return oSV;
			}

			oSV = new ZALDETIA.VendorControl.SetupVendor(oAppObject, m_oSchedulerConfig, m_oDA);
			oSV.InitializeSearch(vendorInfoList);
			oSV.Dock = DockStyle.Fill;

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(oSV);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
			return oSV;

		}

		private ZALDETIA.VendorControl.SetupVendor SetupVendorMasterAll(List<VendorLimitedInfo> vendorInfoList)
		{
			// The tab Tag is the same as in SetupVendorMasterSearch, so both variants find and
			// fill the same control.
			int index = -1;
			string text = "Set Up Vendors";

			ZALDETIA.VendorControl.SetupVendor oSV = null;
			if (IsPanelItemExist(text, ref index))
			{
				tcMaster.SelectedIndex = index;
				oSV = (ZALDETIA.VendorControl.SetupVendor)tcMaster.TabPages[index].Controls[0];
				foreach (VendorLimitedInfo vendor in vendorInfoList)
				{
					oSV.AddVendorToAllVendorList(vendor);
				}
				return oSV;
			}

			oSV = new ZALDETIA.VendorControl.SetupVendor(oAppObject, m_oSchedulerConfig, m_oDA);
			oSV.InitializeAll(vendorInfoList);
			oSV.Dock = DockStyle.Fill;

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(oSV);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
			return oSV;

		}

		public void VendorSearch()
		{
			// The form takes its icon from ParentForm, so this control must be hosted in a form.
			FormVendorSearch oFormVendorSearch = new FormVendorSearch(this.ParentForm.Icon, m_oDA);
			if (oFormVendorSearch.ShowDialog(this) == DialogResult.OK)
			{
				List<int> vendorIDs = oFormVendorSearch.SelectedItemIDs;
				List<VendorLimitedInfo> vendorInfoList = new List<VendorLimitedInfo>();
				// Limited info is fetched for each selected ID and merged into one list, in
				// selection order.
				for (int i = 0; i < vendorIDs.Count; i++)
				{
					vendorInfoList.AddRange(m_oDA.GetAllVendorsLimitedInfo(Convert.ToInt32(vendorIDs[i])));
				}
				SetupVendorMasterSearch(vendorInfoList);
			}

			// The form is closed and disposed whether or not the user confirmed.
			oFormVendorSearch.Close();
			oFormVendorSearch.Dispose();
			oFormVendorSearch = null;
		}
		public void VendorShow()
		{
			// Loads every vendor into the all-vendor view of the shared vendor tab.
			SetupVendorMasterAll(m_oDA.GetAllVendorsLimitedInfo());
		}
		public void InventoryCountShow()
		{
            // Opens or focuses the "Setup-Inventory Count" tab.
            int index = -1;
            string text = "Setup-Inventory Count";
			if (IsPanelItemExist(text, ref index))
			{
				tcMaster.SelectedIndex = index;
				return;
			}

            InventoryCountUI.ctrlInventoryCounts ctrlICs = new InventoryCountUI.ctrlInventoryCounts();
            ctrlICs.Initialize(m_oDA, oAppObject);
            ctrlICs.Dock = DockStyle.Fill;

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
            tspi.Controls.Add(ctrlICs);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
		}

		public void InventoryTransferRequestShow()
		{
			// Opens or focuses the "Transfer Request" tab; it is reached from
			// tsmnuTransferRequest.
			int index = -1;
			string text = "Transfer Request";
			
			if (IsPanelItemExist(text, ref index))
			{
				tcMaster.SelectedIndex = index;
				return;
			}

			ZALDETIA.ItemMasterControl.CtrlInventoryTransferRequest ctrlTransferRequest = new ZALDETIA.ItemMasterControl.CtrlInventoryTransferRequest();
			ctrlTransferRequest.Initialize(m_oDA, oAppObject);
			ctrlTransferRequest.Dock = DockStyle.Fill;

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(ctrlTransferRequest);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
		}

		private void miInvAdjustmentQty_Click(object sender, System.EventArgs e)
		{
			// Both adjustment items share this handler; the Tag set in the constructor picks the
			// on-hand or scrap adjustment, and the using block disposes the modal form.
			ToolStripMenuItem mi = (ToolStripMenuItem)sender;
			using (ZALDETIA.ItemMasterControl.FormMultipleAdjustment oFormMultipleAdjustment = new ZALDETIA.ItemMasterControl.FormMultipleAdjustment(m_oDA, oAppObject, null, (QuantityAdjustType)mi.Tag, this.ParentForm.Icon))
			{
				oFormMultipleAdjustment.ShowDialog(this);
			}
		}
		private void btnNew_Click(object sender, System.EventArgs e)
		{
			// The button is enabled when the user holds either add right, but a click acts only
			// with the item add right and always creates an item, never a group.
			if (m_bInventoryItemAdd)
			{
				miNewItem_Click(null, EventArgs.Empty);
			}
		}

		private void btnReports_Click(object sender, EventArgs e)
		{
			// ChooseReport raises ViewReport for the chosen report, so this class's ViewReport
			// builds and shows the report while the chooser is still open.
			this.Cursor = Cursors.WaitCursor;

			ChooseReport frmReport = new ChooseReport(m_oDA, oAppObject);
			frmReport.ViewReport += new ChooseReport.OnViewReportHandler(ViewReport);

            this.Cursor = Cursors.Default;
			frmReport.ShowDialog(this);
			frmReport.Dispose();
		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
            // Keeps at most one non-modal search window: the first click creates and shows it, and
            // later clicks restore and activate it.
            if (m_frmSearch == null)
			{
				this.Cursor = Cursors.WaitCursor;
				m_frmSearch = new ZALDETIA.InventoryManager.CommonLibrary.FormSearch(m_oDA, CallMenuTypes.ItemMasterView);
				this.Cursor = Cursors.Default;

				m_frmSearch.DisplayPurchaseOrder += new ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler(OnDisplayPurchaseOrder);

				// Search_FormClosed handles the results and the cleanup, and sets m_frmSearch back
				// to null.
				m_frmSearch.FormClosed += new FormClosedEventHandler(Search_FormClosed);
                m_frmSearch.Show(this);
                m_frmSearch.Focus();
                
            }
            else
            {
                if (m_frmSearch.WindowState == FormWindowState.Minimized)
                {
                    m_frmSearch.WindowState = FormWindowState.Normal;
                }
                m_frmSearch.Activate();
            }
        }

		private void Search_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
			if (m_frmSearch != null)
			{
				// On OK, the "Set Up Inventory" tab is opened or reused and each selected item is
				// loaded for editing, in selection order; isMessageShowed is reset on the control
				// first.
				if (m_frmSearch.DialogResult == DialogResult.OK)
				{
					List<int> oItemMasterIDs = m_frmSearch.SelectedItemMasterIDs;
					ZALDETIA.ItemMasterControl.SetupItemMaster ctrlSIM = SetupInventory(new List<InventoryItemGroup>());
					ctrlSIM.isMessageShowed = false;
					if (oItemMasterIDs != null && oItemMasterIDs.Count > 0)
					{
						foreach (int iID in oItemMasterIDs)
						{
							InventoryItem oItem = m_oDA.GetInventoryItem(iID);
							ctrlSIM.EditItemMaster(oItem);
						}
					}
				}

				// Handlers are detached and the form disposed whatever the result, and the null
				// lets the next click create a fresh window.
				m_frmSearch.FormClosed -= new FormClosedEventHandler(Search_FormClosed);

				m_frmSearch.DisplayPurchaseOrder -= new ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler(OnDisplayPurchaseOrder);
				m_frmSearch.Dispose();
				m_frmSearch = null;
			}

		}


		private void miUpdateInventoryClassification_Click(object sender, EventArgs e)
		{
			// Takes a date range from a modal form; on OK the classification update runs
			// synchronously on the UI thread under a wait cursor.
			ZALDETIA.ItemMasterControl.FormUpdateInventoryClassification ownd = new ZALDETIA.ItemMasterControl.FormUpdateInventoryClassification();
			if (ownd.ShowDialog(this) == DialogResult.OK)
			{
				this.Cursor = Cursors.WaitCursor;

				m_oDA.UpdateInventoryClassification(ownd.StartDate, ownd.EndDate);

				this.Cursor = Cursors.Default;
			}
			ownd.Dispose();
		}

		private void weeklyUsageToolStripMenuItem_Click(object sender, EventArgs e)
		{
            // Opens or focuses the "Weekly Usage" tab, an item master control started in its
            // weekly usage mode.
            int index = -1;
            string text = "Weekly Usage";
            if (IsPanelItemExist(text, ref index))
            {
                tcMaster.SelectedIndex = index;
                return;
            }

			ZALDETIA.ItemMasterControl.SetupItemMaster ctlSIM = new ZALDETIA.ItemMasterControl.SetupItemMaster(oAppObject, m_oSchedulerConfig);
			ctlSIM.DataAccess = m_oDA;
			ctlSIM.m_oSchedulerConfig = m_oSchedulerConfig;
			ctlSIM.Initialize(SetupItemMasterControlType.WeeklyUsage);
			ctlSIM.Dock = DockStyle.Fill;
			ctlSIM.DisplayPurchaseOrder += new ZALDETIA.SchedulerNET.DisplayPurchaseOrderHandler(OnDisplayPurchaseOrder);

			TabPage tspi = new TabPage();
			tspi.Name = "oTSPI";
			tspi.UseVisualStyleBackColor = true;
			tspi.Text = text;
			tspi.Tag = text;
			tspi.Controls.Add(ctlSIM);

			tcMaster.TabPages.Add(tspi);
			index = tcMaster.TabPages.IndexOf(tspi);
			tcMaster.SelectedIndex = index;
			textControl1.DisplayText = text;
		}

		/// <summary>
		/// Relays a child control's request to the host's handler and returns the form the host
		/// opened, or null when the host has no subscriber.
		/// </summary>
		private ZALDETIA.SchedulerNET.FormEditPurchaseOrder OnDisplayPurchaseOrder(DisplayPurchaseOrderEventInfo purchaseOrderInfo)
		{
			if (DisplayPurchaseOrder != null)
			{
				return DisplayPurchaseOrder(purchaseOrderInfo);
			}
			else
				return null;
		}

		#region Update Manufactured Item Costs
		private void miCalculateRollupCosts_Click(object sender, EventArgs e)
		{
			// A click while the previous worker is still alive is ignored.
			if (m_UpdateThread != null && m_UpdateThread.IsAlive)
				return;

			DialogResult dr = MessageBox.Show("This will update the cost for all manufactured parts and will run in the background.  " + "\n"
				+ "You can cancel at any time by clicking the 'Cancel Update' button in the toolbar" + "\n"
				+ "Would you like to continue?", this.ParentForm.Text, MessageBoxButtons.YesNo);
			
			if (dr == DialogResult.Yes)
			{
				tspbUpdate.Visible = true;
				tslblProgress.Visible = true;
				tspbUpdate.Minimum = 0;
				// The 0..1000 range is a placeholder; the first progress update sets Maximum to
				// the row count.
				tspbUpdate.Maximum = 1000;
				tsbCancelUpdate.Visible = true;
				System.Windows.Forms.Application.DoEvents();

				Thread childthread = new Thread(new ThreadStart(UpdateManufacturedItemCosts));
				// As a background thread, the worker does not keep the process alive at exit.
				childthread.IsBackground = true;
				childthread.Start();
				m_UpdateThread = childthread;
			}

		}
		private void UpdateManufacturedItemCosts()
		{
			// Loads every manufactured item master into one DataSet and walks its rows. A cost is
			// computed from the BOM part mapping only for rows with a non-empty MultilevelBom, and
			// only rows whose CostMethod is ItemMasterBom get the new Cost value and a cost
			// history entry. The whole DataSet is saved after the loop, whether it completed or
			// was cancelled.
			double dCost = 0;
			string BOMPartID;
			string MultilevelBOM;
			int CostMethod;
			string ItemMasterID;

			int iProgress = 0;
			DataSet dsItemMasters = m_oDA.GetAllItemMastersManufactured();
			foreach (DataRow oRow in dsItemMasters.Tables[0].Rows)
			{
				iProgress++;
				dCost = 0;

				// Progress is reported before the row is processed, so on the last row Progress
				// equals Target and the bar is hidden while that row is still being costed.
				OnProgressBarUpdate(dsItemMasters.Tables[0].Rows.Count, iProgress);
                System.Windows.Forms.Application.DoEvents();

				BOMPartID = oRow["Code"].ToString();
				CostMethod = Convert.ToInt32(oRow["CostMethod"]);
				if ((oRow["MultilevelBom"] != DBNull.Value) && (oRow["MultilevelBom"].ToString().Length > 0))
				{
					ItemMasterID = oRow["ID"].ToString();
					MultilevelBOM = oRow["MultilevelBom"].ToString();
					dCost = m_oDA.GetItemMasterBomPartMappingCost(BOMPartID, MultilevelBOM);
					if (CostMethod == (int)CostMethods.ItemMasterBom)
					{
						oRow["Cost"] = dCost;
						m_oDA.InsertItemMasterCostHistoryItem(ItemMasterID, (CostMethods)(byte)CostMethod, dCost);
					}
				}

				// Cancel is checked after the row is processed. For example, with 3 rows and
				// cancel pressed during row 2, rows 1 and 2 are processed, the loop breaks, and
				// their changes are still saved.
				if (m_CancelUpdate)
					break;
			}
			// With no rows the loop never reports, so (0,0) is sent to hide the progress display.
			if (dsItemMasters.Tables[0].Rows.Count == 0)
				OnProgressBarUpdate(0, 0);
			// Reset so that the next run does not start already cancelled.
			m_CancelUpdate = false;

			m_oDA.SaveAllItemMastersManufactured(dsItemMasters);
		}
		private void tsbCancelUpdate_Click(object sender, EventArgs e)
		{
			// Sets the flag the worker reads after its current row, then hides the progress
			// display at once by sending (1,1), where Progress reaches Target.
			m_CancelUpdate = true;

			ProgressBarUIUpdate delegateProgressBarUpdate = new ProgressBarUIUpdate(UpdateProgressBar);
			Invoke(delegateProgressBarUpdate, new object[] { 1, 1 });
		}
		#endregion Update Manufactured Item Costs
		
		private void tsmnuStandardCostReport_Click(object sender, EventArgs e)
		{
			// Modal standard cost form, disposed once it closes.
			ZALDETIA.ItemMasterControl.FormStandardCostReport frmStandardCost = new ZALDETIA.ItemMasterControl.FormStandardCostReport();
			frmStandardCost.Initialize(m_oDA, m_oSchedulerConfig);
			frmStandardCost.ShowDialog();
			frmStandardCost.Dispose();
		}
		private void tsmnuMassMaintenance_Click(object sender, EventArgs e)
		{
			// The edit-tree argument is true when the user can use the PK tools or holds the
			// MPEditPartTreeInfo right.
			TrackPointMaintenance.FormMaintenanceMain oMM = new TrackPointMaintenance.FormMaintenanceMain(m_oSchedulerConfig, m_oIcon, m_oDA.User
				, (m_oDA.UserCanAccessPKTools || ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(m_oDA.User, "MPEditPartTreeInfo")), oAppObject.AppConfig);
			oMM.ShowDialog();
			oMM.Dispose();
		}

		private void tsmnuTransferRequest_Click(object sender, EventArgs e)
		{
			this.InventoryTransferRequestShow();
		}


		private void tcMaster_DrawItem(object sender, DrawItemEventArgs e)
		{
			// Owner-draw for each tab: the background, the caption 2 pixels in from the corner,
			// then the close box at the same scaled place the click handler tests. The extra
			// Graphics only supplies the DPI, and any exception while painting is caught and
			// ignored.
			try
			{
				using (Graphics g = this.CreateGraphics())
				{
					// Draw background
					Rectangle rcBackground = tcMaster.GetTabRect(e.Index);
					// The selected tab is filled with the Control color and the others with
					// ControlLightLight.
					using (Brush brushBackground = new SolidBrush(e.State == DrawItemState.Selected ? SystemColors.Control : SystemColors.ControlLightLight))
					{
						e.Graphics.FillRectangle(brushBackground, rcBackground);
					}

					// Draw Text
					e.Graphics.DrawString(tcMaster.TabPages[e.Index].Text, this.Font, SystemBrushes.ControlText, rcBackground.X + 2, rcBackground.Y + 2);

					// Draw close button
					using (Pen penCloseButton = new Pen(Color.White))
					{
						rcBackground.Offset(rcBackground.Width - Convert.ToInt32(13 * g.DpiX / 96), 2);
						rcBackground.Width = Convert.ToInt32(CLOSE_SIZE * g.DpiX / 96);
						rcBackground.Height = Convert.ToInt32(CLOSE_SIZE * g.DpiY / 96);
						e.Graphics.DrawRectangle(penCloseButton, rcBackground);
					}

					// Draw close button background
					using (Brush b = new SolidBrush(SystemColors.ControlDark))
					{
						e.Graphics.FillRectangle(b, rcBackground);
					}

					// Draw the X
					using (Pen penX = new Pen(Color.Black))
					{
						// The X is two diagonals inset 3 pixels from the box corners; at 96 DPI
						// the 10-pixel box gives strokes spanning 4 pixels each way.
						Point p1 = new Point(rcBackground.X + 3, rcBackground.Y + 3);
						Point p2 = new Point(rcBackground.X + rcBackground.Width - 3, rcBackground.Y + rcBackground.Height - 3);
						e.Graphics.DrawLine(penX, p1, p2);
						p1 = new Point(rcBackground.X + 3, rcBackground.Y + rcBackground.Height - 3);
						p2 = new Point(rcBackground.X + rcBackground.Width - 3, rcBackground.Y + 3);
						e.Graphics.DrawLine(penX, p1, p2);
					}
					e.Graphics.Dispose();
				}
			}
			catch (Exception)
			{
			}
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The tab pages' hosted controls are child controls, so base.Dispose disposes them
			// along with tcMaster.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
          System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MasterControlInventory));
          this.textControl1 = new ZALDETIA.Controls.TextControl();
          this.mnuSearchVendor = new System.Windows.Forms.MenuItem();
          this.tbrTop = new System.Windows.Forms.ToolStrip();
          this.btnNew = new System.Windows.Forms.ToolStripButton();
          this.btnNewDropDown = new System.Windows.Forms.ToolStripDropDownButton();
          this.miNewItem = new System.Windows.Forms.ToolStripMenuItem();
          this.miNewGroup = new System.Windows.Forms.ToolStripMenuItem();
          this.btnRoutinesDropDown = new System.Windows.Forms.ToolStripDropDownButton();
          this.miInventoryAdjustment = new System.Windows.Forms.ToolStripMenuItem();
          this.miInvAdjustmentQtyOnHand = new System.Windows.Forms.ToolStripMenuItem();
          this.miInvAdjustmentQtyScrap = new System.Windows.Forms.ToolStripMenuItem();
          this.miBelowThreshold = new System.Windows.Forms.ToolStripMenuItem();
          this.weeklyUsageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
          this.miCalculateRollupCosts = new System.Windows.Forms.ToolStripMenuItem();
          this.miUpdateInventoryClassification = new System.Windows.Forms.ToolStripMenuItem();
          this.tsmnuMassMaintenance = new System.Windows.Forms.ToolStripMenuItem();
          this.tsmnuTransferRequest = new System.Windows.Forms.ToolStripMenuItem();
          this.btnReportsDropDown = new System.Windows.Forms.ToolStripDropDownButton();
          this.tsmnuReports = new System.Windows.Forms.ToolStripMenuItem();
          this.tsmnuStandardCostReport = new System.Windows.Forms.ToolStripMenuItem();
          this.btnSearch = new System.Windows.Forms.ToolStripButton();
          this.tslblProgress = new System.Windows.Forms.ToolStripLabel();
          this.tspbUpdate = new System.Windows.Forms.ToolStripProgressBar();
          this.tsbCancelUpdate = new System.Windows.Forms.ToolStripButton();
          this.pnlMain = new System.Windows.Forms.Panel();
          this.pnlData = new System.Windows.Forms.Panel();
          this.tcMaster = new System.Windows.Forms.TabControl();
          this.sbrBottom = new System.Windows.Forms.StatusBar();
          this.sbrPanelLeft = new System.Windows.Forms.StatusBarPanel();
          this.sbrPanelRight = new System.Windows.Forms.StatusBarPanel();
          this.tbrTop.SuspendLayout();
          this.pnlMain.SuspendLayout();
          this.pnlData.SuspendLayout();
          ((System.ComponentModel.ISupportInitialize)(this.sbrPanelLeft)).BeginInit();
          ((System.ComponentModel.ISupportInitialize)(this.sbrPanelRight)).BeginInit();
          this.SuspendLayout();
          // 
          // textControl1
          // 
          this.textControl1.BackColor = System.Drawing.SystemColors.GrayText;
          resources.ApplyResources(this.textControl1, "textControl1");
          this.textControl1.Name = "textControl1";
          // 
          // mnuSearchVendor
          // 
          this.mnuSearchVendor.Index = -1;
          resources.ApplyResources(this.mnuSearchVendor, "mnuSearchVendor");
          // 
          // tbrTop
          // 
          this.tbrTop.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
          this.tbrTop.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnNew,
            this.btnNewDropDown,
            this.btnRoutinesDropDown,
            this.btnReportsDropDown,
            this.btnSearch,
            this.tslblProgress,
            this.tspbUpdate,
            this.tsbCancelUpdate});
          resources.ApplyResources(this.tbrTop, "tbrTop");
          this.tbrTop.Name = "tbrTop";
          // 
          // btnNew
          // 
          this.btnNew.Image = global::ZALDETIA.InventoryManager.Properties.Resources.XPNew;
          this.btnNew.Name = "btnNew";
          resources.ApplyResources(this.btnNew, "btnNew");
          this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
          // 
          // btnNewDropDown
          // 
          this.btnNewDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None;
          this.btnNewDropDown.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miNewItem,
            this.miNewGroup});
          resources.ApplyResources(this.btnNewDropDown, "btnNewDropDown");
          this.btnNewDropDown.Name = "btnNewDropDown";
          // 
          // miNewItem
          // 
          this.miNewItem.Name = "miNewItem";
          resources.ApplyResources(this.miNewItem, "miNewItem");
          this.miNewItem.Click += new System.EventHandler(this.miNewItem_Click);
          // 
          // miNewGroup
          // 
          this.miNewGroup.Name = "miNewGroup";
          resources.ApplyResources(this.miNewGroup, "miNewGroup");
          this.miNewGroup.Click += new System.EventHandler(this.miNewGroup_Click);
          // 
          // btnRoutinesDropDown
          // 
          this.btnRoutinesDropDown.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miInventoryAdjustment,
            this.miBelowThreshold,
            this.weeklyUsageToolStripMenuItem,
            this.miCalculateRollupCosts,
            this.miUpdateInventoryClassification,
            this.tsmnuMassMaintenance,
            this.tsmnuTransferRequest});
          this.btnRoutinesDropDown.Image = global::ZALDETIA.InventoryManager.Properties.Resources.XPSoftware;
          resources.ApplyResources(this.btnRoutinesDropDown, "btnRoutinesDropDown");
          this.btnRoutinesDropDown.Name = "btnRoutinesDropDown";
          // 
          // miInventoryAdjustment
          // 
          this.miInventoryAdjustment.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miInvAdjustmentQtyOnHand,
            this.miInvAdjustmentQtyScrap});
          this.miInventoryAdjustment.Name = "miInventoryAdjustment";
          resources.ApplyResources(this.miInventoryAdjustment, "miInventoryAdjustment");
          // 
          // miInvAdjustmentQtyOnHand
          // 
          this.miInvAdjustmentQtyOnHand.Name = "miInvAdjustmentQtyOnHand";
          resources.ApplyResources(this.miInvAdjustmentQtyOnHand, "miInvAdjustmentQtyOnHand");
          this.miInvAdjustmentQtyOnHand.Click += new System.EventHandler(this.miInvAdjustmentQty_Click);
          // 
          // miInvAdjustmentQtyScrap
          // 
          this.miInvAdjustmentQtyScrap.Name = "miInvAdjustmentQtyScrap";
          resources.ApplyResources(this.miInvAdjustmentQtyScrap, "miInvAdjustmentQtyScrap");
          this.miInvAdjustmentQtyScrap.Click += new System.EventHandler(this.miInvAdjustmentQty_Click);
          // 
          // miBelowThreshold
          // 
          this.miBelowThreshold.Name = "miBelowThreshold";
          resources.ApplyResources(this.miBelowThreshold, "miBelowThreshold");
          this.miBelowThreshold.Click += new System.EventHandler(this.miBelowThreshold_Click);
          // 
          // weeklyUsageToolStripMenuItem
          // 
          this.weeklyUsageToolStripMenuItem.Name = "weeklyUsageToolStripMenuItem";
          resources.ApplyResources(this.weeklyUsageToolStripMenuItem, "weeklyUsageToolStripMenuItem");
          this.weeklyUsageToolStripMenuItem.Click += new System.EventHandler(this.weeklyUsageToolStripMenuItem_Click);
          // 
          // miCalculateRollupCosts
          // 
          this.miCalculateRollupCosts.Name = "miCalculateRollupCosts";
          resources.ApplyResources(this.miCalculateRollupCosts, "miCalculateRollupCosts");
          this.miCalculateRollupCosts.Click += new System.EventHandler(this.miCalculateRollupCosts_Click);
          // 
          // miUpdateInventoryClassification
          // 
          this.miUpdateInventoryClassification.Name = "miUpdateInventoryClassification";
          resources.ApplyResources(this.miUpdateInventoryClassification, "miUpdateInventoryClassification");
          this.miUpdateInventoryClassification.Click += new System.EventHandler(this.miUpdateInventoryClassification_Click);
          // 
          // tsmnuMassMaintenance
          // 
          this.tsmnuMassMaintenance.Name = "tsmnuMassMaintenance";
          resources.ApplyResources(this.tsmnuMassMaintenance, "tsmnuMassMaintenance");
          this.tsmnuMassMaintenance.Click += new System.EventHandler(this.tsmnuMassMaintenance_Click);
          // 
          // tsmnuTransferRequest
          // 
          this.tsmnuTransferRequest.Name = "tsmnuTransferRequest";
          resources.ApplyResources(this.tsmnuTransferRequest, "tsmnuTransferRequest");
          this.tsmnuTransferRequest.Click += new System.EventHandler(this.tsmnuTransferRequest_Click);
          // 
          // btnReportsDropDown
          // 
          this.btnReportsDropDown.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuReports,
            this.tsmnuStandardCostReport});
          this.btnReportsDropDown.Image = global::ZALDETIA.InventoryManager.Properties.Resources.XPPaperwork;
          resources.ApplyResources(this.btnReportsDropDown, "btnReportsDropDown");
          this.btnReportsDropDown.Name = "btnReportsDropDown";
          // 
          // tsmnuReports
          // 
          this.tsmnuReports.Name = "tsmnuReports";
          resources.ApplyResources(this.tsmnuReports, "tsmnuReports");
          this.tsmnuReports.Click += new System.EventHandler(this.btnReports_Click);
          // 
          // tsmnuStandardCostReport
          // 
          this.tsmnuStandardCostReport.Name = "tsmnuStandardCostReport";
          resources.ApplyResources(this.tsmnuStandardCostReport, "tsmnuStandardCostReport");
          this.tsmnuStandardCostReport.Click += new System.EventHandler(this.tsmnuStandardCostReport_Click);
          // 
          // btnSearch
          // 
          this.btnSearch.Image = global::ZALDETIA.InventoryManager.Properties.Resources.XPSearch;
          this.btnSearch.Name = "btnSearch";
          resources.ApplyResources(this.btnSearch, "btnSearch");
          this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
          // 
          // tslblProgress
          // 
          this.tslblProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
          this.tslblProgress.Name = "tslblProgress";
          resources.ApplyResources(this.tslblProgress, "tslblProgress");
          // 
          // tspbUpdate
          // 
          this.tspbUpdate.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
          this.tspbUpdate.Name = "tspbUpdate";
          resources.ApplyResources(this.tspbUpdate, "tspbUpdate");
          // 
          // tsbCancelUpdate
          // 
          this.tsbCancelUpdate.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
          this.tsbCancelUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
          resources.ApplyResources(this.tsbCancelUpdate, "tsbCancelUpdate");
          this.tsbCancelUpdate.Name = "tsbCancelUpdate";
          this.tsbCancelUpdate.Click += new System.EventHandler(this.tsbCancelUpdate_Click);
          // 
          // pnlMain
          // 
          this.pnlMain.Controls.Add(this.pnlData);
          this.pnlMain.Controls.Add(this.sbrBottom);
          this.pnlMain.Controls.Add(this.textControl1);
          resources.ApplyResources(this.pnlMain, "pnlMain");
          this.pnlMain.Name = "pnlMain";
          // 
          // pnlData
          // 
          this.pnlData.Controls.Add(this.tcMaster);
          resources.ApplyResources(this.pnlData, "pnlData");
          this.pnlData.Name = "pnlData";
          // 
          // tcMaster
          // 
          resources.ApplyResources(this.tcMaster, "tcMaster");
          this.tcMaster.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
          this.tcMaster.HotTrack = true;
          this.tcMaster.Name = "tcMaster";
          this.tcMaster.SelectedIndex = 0;
          this.tcMaster.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.tcMaster_DrawItem);
          this.tcMaster.TabIndexChanged += new System.EventHandler(this.tspMaster_TabIndexChanged);
          this.tcMaster.Click += new System.EventHandler(this.tspMaster_Click);
          this.tcMaster.MouseClick += new System.Windows.Forms.MouseEventHandler(this.tspMaster_CloseButtonClick);
          // 
          // sbrBottom
          // 
          resources.ApplyResources(this.sbrBottom, "sbrBottom");
          this.sbrBottom.Name = "sbrBottom";
          this.sbrBottom.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.sbrPanelLeft,
            this.sbrPanelRight});
          this.sbrBottom.ShowPanels = true;
          this.sbrBottom.SizingGrip = false;
          // 
          // sbrPanelLeft
          // 
          this.sbrPanelLeft.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
          this.sbrPanelLeft.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
          resources.ApplyResources(this.sbrPanelLeft, "sbrPanelLeft");
          // 
          // sbrPanelRight
          // 
          this.sbrPanelRight.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
          resources.ApplyResources(this.sbrPanelRight, "sbrPanelRight");
          // 
          // MasterControlInventory
          // 
          resources.ApplyResources(this, "$this");
          this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
          this.Controls.Add(this.pnlMain);
          this.Controls.Add(this.tbrTop);
          this.Name = "MasterControlInventory";
          this.Load += new System.EventHandler(this.FormMain_Load);
          this.tbrTop.ResumeLayout(false);
          this.tbrTop.PerformLayout();
          this.pnlMain.ResumeLayout(false);
          this.pnlData.ResumeLayout(false);
          ((System.ComponentModel.ISupportInitialize)(this.sbrPanelLeft)).EndInit();
          ((System.ComponentModel.ISupportInitialize)(this.sbrPanelRight)).EndInit();
          this.ResumeLayout(false);
          this.PerformLayout();

		}
		#endregion
	}
}
