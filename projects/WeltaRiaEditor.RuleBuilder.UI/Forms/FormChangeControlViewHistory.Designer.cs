using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	public class FormChangeControlViewHistory : Form
	{
		#region Private Fields
		private WeltaRiaEditor.TemplatesLogicCore.PKChangeControl m_oChangeControl;
		private ChangeControlChangeList m_alChanges;
		private IContainer components;
		private Panel pnlButtons;
		private Button btnClose;
		private Panel pnlDetailsComments;
		private Panel pnlSearchCriteria;
		private GroupBox gbxSearchCriteria;
		private Panel pnlResults;
		private TableLayoutPanel tlpSearchCriteria;
		private Label label1;
		private Label label2;
		private Label lblProjectID;
		private Label lblUser;
		private Label lblMachineName;
		private Label lblType;
		private Label lblDetails;
		private Label lblComments;
		private Button btnSearch;
		private ComboBox cboType;
		private TextBox txtDetailsSearch;
		private TextBox txtCommentsSearch;
		private TextBox txtProjectID;
		private TextBox txtUser;
		private TextBox txtMachineName;
		private DateTimePicker dtpFromDate;
		private DateTimePicker dtpToDate;
		private SplitContainer splDetailsComments;
		private GroupBox gbxDetails;
		private System.Windows.Forms.GroupBox gbxComments;
		private System.Windows.Forms.TextBox txtDetails;
		private System.Windows.Forms.TextBox txtComments;
		private iGrid iGridViewHistory;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col0CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col0ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col1CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col1ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col2CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col2ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col3CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col3ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col4CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col4ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col5CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col5ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col6CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col6ColHdrStyle;
		private TenTec.Windows.iGridLib.iGCellStyle iGrid1Col7CellStyle;
		private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1Col7ColHdrStyle;
		private TextBox txtRecordID;
		private Label lblRecordID;
		private ToolTip toolTip1;
		private Label labelResultCount;
		#endregion

		#region Constructor
		public FormChangeControlViewHistory()
		{
			this.InitializeComponent();
		}
		#endregion

		#region Public Methods

		public void Initialize(Icon icon, WeltaRiaEditor.TemplatesLogicCore.PKChangeControl changeControl)
		{
			this.Icon = icon;
			this.m_oChangeControl = changeControl;

			this.cboType.Items.Add(string.Empty);
			foreach (ChangeControlObjectTypes objType in Enum.GetValues(typeof(ChangeControlObjectTypes)))
			{
				if (objType != ChangeControlObjectTypes.None)
				{
					this.cboType.Items.Add(objType);
				}
			}
			this.cboType.SelectedIndex = 0;

			this.dtpFromDate.Value = DateTime.Today.AddDays(-31);

			this.ClearSearchResults();

			if (!changeControl.UsesProjectAndComment)
			{
				splDetailsComments.Panel2Collapsed = true;
				this.iGridViewHistory.Cols["ProjectName"].Visible = false;
				this.iGridViewHistory.Cols["Comments"].Visible = false;

				this.lblComments.Visible = false;
				this.txtCommentsSearch.Visible = false;
				this.lblProjectID.Visible = false;
				this.txtProjectID.Visible = false;

				this.tlpSearchCriteria.SetColumnSpan(txtDetailsSearch, 5);
			}
		}

		public void Initialize(Icon icon, WeltaRiaEditor.TemplatesLogicCore.PKChangeControl changeControl, ChangeControlObjectTypes defaultedObjectType, Int32? recordID, bool runSearchImmediately)
		{
			this.Initialize(icon, changeControl);

			if (defaultedObjectType != ChangeControlObjectTypes.None)
			{
				this.cboType.SelectedIndex = this.cboType.FindStringExact(defaultedObjectType.ToString());
			}

			if (recordID.HasValue)
			{
				this.txtRecordID.Text = recordID.ToString();
			}
			
			if (runSearchImmediately)
			{
				this.RunSearch();
			}
		}

		#endregion

		#region Protected Methods

		protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			TormeVex.UIHelper.ScaleRemainingControls(this, factor);
		}
		#endregion
		#region UI Events
		private void btnSearch_Click(object sender, EventArgs e)
		{
			Cursor originalCursor = Cursor.Current;
			try
			{
				Cursor.Current = Cursors.WaitCursor;

				this.RunSearch();
			}
			finally
			{
				Cursor.Current = originalCursor;
			}
		}

		private void RunSearch()
		{
			ChangeControlSearchFilter filter = new ChangeControlSearchFilter();
			this.ClearSearchResults();

			filter.StartDate = this.dtpFromDate.Value.Date;
			filter.EndDate = this.dtpToDate.Value.Date.AddDays(1);

			if (!String.IsNullOrEmpty(this.txtProjectID.Text))
			{
				filter.ProjectName = this.txtProjectID.Text;
			}

			if (!String.IsNullOrEmpty(this.txtUser.Text))
			{
				filter.UserName = this.txtUser.Text;
			}

			if (!String.IsNullOrEmpty(this.txtMachineName.Text))
			{
				filter.MachineName = this.txtMachineName.Text;
			}

			if (this.cboType.SelectedIndex > 0)
			{
				filter.ObjectTypeID = (int)this.cboType.SelectedItem;
			}

			if (!String.IsNullOrEmpty(this.txtDetailsSearch.Text))
			{
				filter.Details = this.txtDetailsSearch.Text;
			}

			if (!String.IsNullOrEmpty(this.txtCommentsSearch.Text))
			{
				filter.Comments = this.txtCommentsSearch.Text;
			}

			if (!String.IsNullOrEmpty(this.txtRecordID.Text))
			{
				int nRecordID;
				if (Int32.TryParse(this.txtRecordID.Text, out nRecordID))
				{
					filter.RecordID = nRecordID;
				}
				else
				{
					MessageBox.Show(this, Strings.RecordIDMustBeAnInteger, this.Text);
					return;
				}
			}

			this.m_alChanges = m_oChangeControl.SearchChangeControlHistory(filter);
			this.LoadSearchResults();
		}

		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);

			if (this.Owner != null && this.StartPosition == FormStartPosition.Manual)
			{
				int cascadeOffset = this.Owner.OwnedForms.Length * 38;
				Point newLocation = new Point(
					(this.Owner.Left + (this.Owner.Width / 2) - (this.Width / 2)) + cascadeOffset,
					(this.Owner.Top + (this.Owner.Height / 2) - (this.Height / 2)) + cascadeOffset);

				this.Location = newLocation;
			}
		}

		private void iGridViewHistory_SelectionChanged(object sender, EventArgs e)
		{
			if (this.iGridViewHistory.SelectedRows.Count == 1)
			{
				ChangeControlChange selectedChange = (ChangeControlChange)this.iGridViewHistory.SelectedRows[0].Tag;
				this.txtComments.Text = selectedChange.Comments;
				this.txtDetails.Text = selectedChange.Details;
			}
			else
			{
				this.txtComments.Text = string.Empty;
				this.txtDetails.Text = string.Empty;
			}
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		private void iGridViewHistory_ColHdrClick(object sender, iGColHdrClickEventArgs e)
		{
			this.SetIGridArrow(iGBool.False);
		}

		private void ClearSearchResults()
		{
			this.iGridViewHistory.Rows.Clear();
			this.SetIGridArrow(iGBool.True);
			this.txtComments.Text = string.Empty;
			this.txtDetails.Text = string.Empty;
			this.labelResultCount.Text = Strings.ChangeHistorySearchInstruction;
		}

		private void SetIGridArrow(iGBool flag)
		{
			for (int i = 0; i <= 7; ++i)
			{
				this.iGridViewHistory.Cols[i].ColHdrStyle.SortInfoVisible = flag;
			}
		}

		private void LoadSearchResults()
		{
			this.labelResultCount.Text = String.Format(Strings.ChangeHistorySearchResultCount, this.m_alChanges.Count);

			foreach (ChangeControlChange change in this.m_alChanges)
			{
				string userName;
				if (String.IsNullOrEmpty(change.WindowsUserName))
				{
					userName = change.FENMEROUserName;
				}
				else
				{
					userName = String.Format(Strings.ParadigmAndWindowsUserNames, change.FENMEROUserName, change.WindowsUserName);
				}

				iGRow oRow = this.iGridViewHistory.Rows.Add();

				oRow.Cells["ChangeDate"].Value = change.ChangeDate;
				oRow.Cells["ProjectName"].Value = change.ProjectName;
				oRow.Cells["FENMEROUserName"].Value = userName;
				oRow.Cells["WindowMachineName"].Value = change.WindowsMachineName;
				oRow.Cells["Action"].Value = change.Action;
				oRow.Cells["ObjectType"].Value = change.ObjectType;
				oRow.Cells["Details"].Value = change.Details;
				oRow.Cells["Comments"].Value = change.Comments;

				oRow.Tag = change;
			}
		}
		#endregion

		#region Component Designer

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormChangeControlViewHistory));
			TenTec.Windows.iGridLib.iGColPattern iGColPattern1 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern2 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern3 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern4 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern5 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern6 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern7 = new TenTec.Windows.iGridLib.iGColPattern();
			TenTec.Windows.iGridLib.iGColPattern iGColPattern8 = new TenTec.Windows.iGridLib.iGColPattern();
			this.iGrid1Col0CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col0ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col1CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col1ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col2CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col2ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col3CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col3ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col4CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col4ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col5CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col5ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col6CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col6ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.iGrid1Col7CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
			this.iGrid1Col7ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
			this.pnlButtons = new System.Windows.Forms.Panel();
			this.labelResultCount = new System.Windows.Forms.Label();
			this.btnClose = new System.Windows.Forms.Button();
			this.pnlDetailsComments = new System.Windows.Forms.Panel();
			this.splDetailsComments = new System.Windows.Forms.SplitContainer();
			this.gbxDetails = new System.Windows.Forms.GroupBox();
			this.txtDetails = new System.Windows.Forms.TextBox();
			this.gbxComments = new System.Windows.Forms.GroupBox();
			this.txtComments = new System.Windows.Forms.TextBox();
			this.pnlSearchCriteria = new System.Windows.Forms.Panel();
			this.gbxSearchCriteria = new System.Windows.Forms.GroupBox();
			this.tlpSearchCriteria = new System.Windows.Forms.TableLayoutPanel();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.lblUser = new System.Windows.Forms.Label();
			this.lblComments = new System.Windows.Forms.Label();
			this.btnSearch = new System.Windows.Forms.Button();
			this.txtCommentsSearch = new System.Windows.Forms.TextBox();
			this.txtUser = new System.Windows.Forms.TextBox();
			this.dtpFromDate = new System.Windows.Forms.DateTimePicker();
			this.dtpToDate = new System.Windows.Forms.DateTimePicker();
			this.lblType = new System.Windows.Forms.Label();
			this.cboType = new System.Windows.Forms.ComboBox();
			this.lblRecordID = new System.Windows.Forms.Label();
			this.txtRecordID = new System.Windows.Forms.TextBox();
			this.lblDetails = new System.Windows.Forms.Label();
			this.txtDetailsSearch = new System.Windows.Forms.TextBox();
			this.lblMachineName = new System.Windows.Forms.Label();
			this.txtMachineName = new System.Windows.Forms.TextBox();
			this.lblProjectID = new System.Windows.Forms.Label();
			this.txtProjectID = new System.Windows.Forms.TextBox();
			this.pnlResults = new System.Windows.Forms.Panel();
			this.iGridViewHistory = new TenTec.Windows.iGridLib.iGrid();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.pnlButtons.SuspendLayout();
			this.pnlDetailsComments.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splDetailsComments)).BeginInit();
			this.splDetailsComments.Panel1.SuspendLayout();
			this.splDetailsComments.Panel2.SuspendLayout();
			this.splDetailsComments.SuspendLayout();
			this.gbxDetails.SuspendLayout();
			this.gbxComments.SuspendLayout();
			this.pnlSearchCriteria.SuspendLayout();
			this.gbxSearchCriteria.SuspendLayout();
			this.tlpSearchCriteria.SuspendLayout();
			this.pnlResults.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iGridViewHistory)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlButtons
			// 
			this.pnlButtons.Controls.Add(this.labelResultCount);
			this.pnlButtons.Controls.Add(this.btnClose);
			resources.ApplyResources(this.pnlButtons, "pnlButtons");
			this.pnlButtons.Name = "pnlButtons";
			// 
			// labelResultCount
			// 
			resources.ApplyResources(this.labelResultCount, "labelResultCount");
			this.labelResultCount.Name = "labelResultCount";
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// pnlDetailsComments
			// 
			this.pnlDetailsComments.Controls.Add(this.splDetailsComments);
			resources.ApplyResources(this.pnlDetailsComments, "pnlDetailsComments");
			this.pnlDetailsComments.Name = "pnlDetailsComments";
			// 
			// splDetailsComments
			// 
			resources.ApplyResources(this.splDetailsComments, "splDetailsComments");
			this.splDetailsComments.Name = "splDetailsComments";
			// 
			// splDetailsComments.Panel1
			// 
			this.splDetailsComments.Panel1.Controls.Add(this.gbxDetails);
			// 
			// splDetailsComments.Panel2
			// 
			this.splDetailsComments.Panel2.Controls.Add(this.gbxComments);
			// 
			// gbxDetails
			// 
			this.gbxDetails.Controls.Add(this.txtDetails);
			resources.ApplyResources(this.gbxDetails, "gbxDetails");
			this.gbxDetails.Name = "gbxDetails";
			this.gbxDetails.TabStop = false;
			// 
			// txtDetails
			// 
			resources.ApplyResources(this.txtDetails, "txtDetails");
			this.txtDetails.Name = "txtDetails";
			this.txtDetails.ReadOnly = true;
			// 
			// gbxComments
			// 
			this.gbxComments.Controls.Add(this.txtComments);
			resources.ApplyResources(this.gbxComments, "gbxComments");
			this.gbxComments.Name = "gbxComments";
			this.gbxComments.TabStop = false;
			// 
			// txtComments
			// 
			resources.ApplyResources(this.txtComments, "txtComments");
			this.txtComments.Name = "txtComments";
			this.txtComments.ReadOnly = true;
			// 
			// pnlSearchCriteria
			// 
			this.pnlSearchCriteria.Controls.Add(this.gbxSearchCriteria);
			resources.ApplyResources(this.pnlSearchCriteria, "pnlSearchCriteria");
			this.pnlSearchCriteria.Name = "pnlSearchCriteria";
			// 
			// gbxSearchCriteria
			// 
			this.gbxSearchCriteria.Controls.Add(this.tlpSearchCriteria);
			resources.ApplyResources(this.gbxSearchCriteria, "gbxSearchCriteria");
			this.gbxSearchCriteria.Name = "gbxSearchCriteria";
			this.gbxSearchCriteria.TabStop = false;
			// 
			// tlpSearchCriteria
			// 
			resources.ApplyResources(this.tlpSearchCriteria, "tlpSearchCriteria");
			this.tlpSearchCriteria.Controls.Add(this.label1, 0, 0);
			this.tlpSearchCriteria.Controls.Add(this.label2, 0, 1);
			this.tlpSearchCriteria.Controls.Add(this.lblUser, 2, 1);
			this.tlpSearchCriteria.Controls.Add(this.lblComments, 4, 2);
			this.tlpSearchCriteria.Controls.Add(this.btnSearch, 6, 0);
			this.tlpSearchCriteria.Controls.Add(this.txtCommentsSearch, 5, 2);
			this.tlpSearchCriteria.Controls.Add(this.txtUser, 3, 1);
			this.tlpSearchCriteria.Controls.Add(this.dtpFromDate, 1, 0);
			this.tlpSearchCriteria.Controls.Add(this.dtpToDate, 1, 1);
			this.tlpSearchCriteria.Controls.Add(this.lblType, 2, 0);
			this.tlpSearchCriteria.Controls.Add(this.cboType, 3, 0);
			this.tlpSearchCriteria.Controls.Add(this.lblRecordID, 4, 0);
			this.tlpSearchCriteria.Controls.Add(this.txtRecordID, 5, 0);
			this.tlpSearchCriteria.Controls.Add(this.lblDetails, 0, 2);
			this.tlpSearchCriteria.Controls.Add(this.txtDetailsSearch, 1, 2);
			this.tlpSearchCriteria.Controls.Add(this.lblMachineName, 4, 1);
			this.tlpSearchCriteria.Controls.Add(this.txtMachineName, 5, 1);
			this.tlpSearchCriteria.Controls.Add(this.lblProjectID, 2, 2);
			this.tlpSearchCriteria.Controls.Add(this.txtProjectID, 3, 2);
			this.tlpSearchCriteria.Name = "tlpSearchCriteria";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.toolTip1.SetToolTip(this.label1, resources.GetString("label1.ToolTip"));
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.toolTip1.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
			// 
			// lblUser
			// 
			resources.ApplyResources(this.lblUser, "lblUser");
			this.lblUser.Name = "lblUser";
			this.toolTip1.SetToolTip(this.lblUser, resources.GetString("lblUser.ToolTip"));
			// 
			// lblComments
			// 
			resources.ApplyResources(this.lblComments, "lblComments");
			this.lblComments.Name = "lblComments";
			this.toolTip1.SetToolTip(this.lblComments, resources.GetString("lblComments.ToolTip"));
			// 
			// btnSearch
			// 
			resources.ApplyResources(this.btnSearch, "btnSearch");
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.UseVisualStyleBackColor = true;
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// txtCommentsSearch
			// 
			resources.ApplyResources(this.txtCommentsSearch, "txtCommentsSearch");
			this.txtCommentsSearch.Name = "txtCommentsSearch";
			this.toolTip1.SetToolTip(this.txtCommentsSearch, resources.GetString("txtCommentsSearch.ToolTip"));
			// 
			// txtUser
			// 
			resources.ApplyResources(this.txtUser, "txtUser");
			this.txtUser.Name = "txtUser";
			this.toolTip1.SetToolTip(this.txtUser, resources.GetString("txtUser.ToolTip"));
			// 
			// dtpFromDate
			// 
			resources.ApplyResources(this.dtpFromDate, "dtpFromDate");
			this.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpFromDate.Name = "dtpFromDate";
			this.toolTip1.SetToolTip(this.dtpFromDate, resources.GetString("dtpFromDate.ToolTip"));
			// 
			// dtpToDate
			// 
			resources.ApplyResources(this.dtpToDate, "dtpToDate");
			this.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpToDate.Name = "dtpToDate";
			this.toolTip1.SetToolTip(this.dtpToDate, resources.GetString("dtpToDate.ToolTip"));
			// 
			// lblType
			// 
			resources.ApplyResources(this.lblType, "lblType");
			this.lblType.Name = "lblType";
			this.toolTip1.SetToolTip(this.lblType, resources.GetString("lblType.ToolTip"));
			// 
			// cboType
			// 
			resources.ApplyResources(this.cboType, "cboType");
			this.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboType.FormattingEnabled = true;
			this.cboType.Name = "cboType";
			this.cboType.Sorted = true;
			this.toolTip1.SetToolTip(this.cboType, resources.GetString("cboType.ToolTip"));
			// 
			// lblRecordID
			// 
			resources.ApplyResources(this.lblRecordID, "lblRecordID");
			this.lblRecordID.Name = "lblRecordID";
			this.toolTip1.SetToolTip(this.lblRecordID, resources.GetString("lblRecordID.ToolTip"));
			// 
			// txtRecordID
			// 
			resources.ApplyResources(this.txtRecordID, "txtRecordID");
			this.txtRecordID.Name = "txtRecordID";
			this.toolTip1.SetToolTip(this.txtRecordID, resources.GetString("txtRecordID.ToolTip"));
			// 
			// lblDetails
			// 
			resources.ApplyResources(this.lblDetails, "lblDetails");
			this.lblDetails.Name = "lblDetails";
			this.lblDetails.Tag = "";
			this.toolTip1.SetToolTip(this.lblDetails, resources.GetString("lblDetails.ToolTip"));
			// 
			// txtDetailsSearch
			// 
			resources.ApplyResources(this.txtDetailsSearch, "txtDetailsSearch");
			this.txtDetailsSearch.Name = "txtDetailsSearch";
			this.toolTip1.SetToolTip(this.txtDetailsSearch, resources.GetString("txtDetailsSearch.ToolTip"));
			// 
			// lblMachineName
			// 
			resources.ApplyResources(this.lblMachineName, "lblMachineName");
			this.lblMachineName.Name = "lblMachineName";
			this.toolTip1.SetToolTip(this.lblMachineName, resources.GetString("lblMachineName.ToolTip"));
			// 
			// txtMachineName
			// 
			resources.ApplyResources(this.txtMachineName, "txtMachineName");
			this.txtMachineName.Name = "txtMachineName";
			this.toolTip1.SetToolTip(this.txtMachineName, resources.GetString("txtMachineName.ToolTip"));
			// 
			// lblProjectID
			// 
			resources.ApplyResources(this.lblProjectID, "lblProjectID");
			this.lblProjectID.Name = "lblProjectID";
			this.toolTip1.SetToolTip(this.lblProjectID, resources.GetString("lblProjectID.ToolTip"));
			// 
			// txtProjectID
			// 
			resources.ApplyResources(this.txtProjectID, "txtProjectID");
			this.txtProjectID.Name = "txtProjectID";
			this.toolTip1.SetToolTip(this.txtProjectID, resources.GetString("txtProjectID.ToolTip"));
			// 
			// pnlResults
			// 
			this.pnlResults.Controls.Add(this.iGridViewHistory);
			resources.ApplyResources(this.pnlResults, "pnlResults");
			this.pnlResults.Name = "pnlResults";
			// 
			// iGridViewHistory
			// 
			this.iGridViewHistory.Appearance = TenTec.Windows.iGridLib.iGControlPaintAppearance.Office2010;
			this.iGridViewHistory.AutoResizeCols = true;
			this.iGridViewHistory.BorderColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.iGridViewHistory.BorderStyle = TenTec.Windows.iGridLib.iGBorderStyle.Flat;
			iGColPattern1.CellStyle = this.iGrid1Col0CellStyle;
			iGColPattern1.ColHdrStyle = this.iGrid1Col0ColHdrStyle;
			iGColPattern1.Key = "ChangeDate";
			resources.ApplyResources(iGColPattern1, "iGColPattern1");
			iGColPattern2.CellStyle = this.iGrid1Col1CellStyle;
			iGColPattern2.ColHdrStyle = this.iGrid1Col1ColHdrStyle;
			iGColPattern2.Key = "ProjectName";
			resources.ApplyResources(iGColPattern2, "iGColPattern2");
			iGColPattern3.CellStyle = this.iGrid1Col2CellStyle;
			iGColPattern3.ColHdrStyle = this.iGrid1Col2ColHdrStyle;
			iGColPattern3.Key = "FENMEROUserName";
			resources.ApplyResources(iGColPattern3, "iGColPattern3");
			iGColPattern4.CellStyle = this.iGrid1Col3CellStyle;
			iGColPattern4.ColHdrStyle = this.iGrid1Col3ColHdrStyle;
			iGColPattern4.Key = "WindowMachineName";
			resources.ApplyResources(iGColPattern4, "iGColPattern4");
			iGColPattern5.CellStyle = this.iGrid1Col4CellStyle;
			iGColPattern5.ColHdrStyle = this.iGrid1Col4ColHdrStyle;
			iGColPattern5.Key = "Action";
			resources.ApplyResources(iGColPattern5, "iGColPattern5");
			iGColPattern6.CellStyle = this.iGrid1Col5CellStyle;
			iGColPattern6.ColHdrStyle = this.iGrid1Col5ColHdrStyle;
			iGColPattern6.Key = "ObjectType";
			resources.ApplyResources(iGColPattern6, "iGColPattern6");
			iGColPattern7.CellStyle = this.iGrid1Col6CellStyle;
			iGColPattern7.ColHdrStyle = this.iGrid1Col6ColHdrStyle;
			iGColPattern7.Key = "Details";
			resources.ApplyResources(iGColPattern7, "iGColPattern7");
			iGColPattern8.CellStyle = this.iGrid1Col7CellStyle;
			iGColPattern8.ColHdrStyle = this.iGrid1Col7ColHdrStyle;
			iGColPattern8.Key = "Comments";
			resources.ApplyResources(iGColPattern8, "iGColPattern8");
			this.iGridViewHistory.Cols.AddRange(new TenTec.Windows.iGridLib.iGColPattern[] {
            iGColPattern1,
            iGColPattern2,
            iGColPattern3,
            iGColPattern4,
            iGColPattern5,
            iGColPattern6,
            iGColPattern7,
            iGColPattern8});
			this.iGridViewHistory.DefaultAutoGroupRow.Height = 16;
			this.iGridViewHistory.DefaultRow.Height = ((int)(resources.GetObject("resource.Height")));
			this.iGridViewHistory.DefaultRow.NormalCellHeight = ((int)(resources.GetObject("resource.NormalCellHeight")));
			resources.ApplyResources(this.iGridViewHistory, "iGridViewHistory");
			this.iGridViewHistory.GridLines.GroupRows = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.GridLines.Horizontal = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.GridLines.HorizontalExtended = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.GridLines.HorizontalLastRow = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.GridLines.Vertical = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.GridLines.VerticalLastCol = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.SystemColors.ControlDark, 0, System.Drawing.Drawing2D.DashStyle.Solid);
			this.iGridViewHistory.Header.Height = ((int)(resources.GetObject("iGridViewHistory.Header.Height")));
			this.iGridViewHistory.Name = "iGridViewHistory";
			this.iGridViewHistory.ReadOnly = true;
			this.iGridViewHistory.RowMode = true;
			this.iGridViewHistory.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.SingleRow;
			this.iGridViewHistory.ColHdrClick += new TenTec.Windows.iGridLib.iGColHdrClickEventHandler(this.iGridViewHistory_ColHdrClick);
			this.iGridViewHistory.SelectionChanged += new System.EventHandler(this.iGridViewHistory_SelectionChanged);
			// 
			// FormChangeControlViewHistory
			// 
			this.AcceptButton = this.btnSearch;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlResults);
			this.Controls.Add(this.pnlSearchCriteria);
			this.Controls.Add(this.pnlDetailsComments);
			this.Controls.Add(this.pnlButtons);
			this.Name = "FormChangeControlViewHistory";
			this.pnlButtons.ResumeLayout(false);
			this.pnlButtons.PerformLayout();
			this.pnlDetailsComments.ResumeLayout(false);
			this.splDetailsComments.Panel1.ResumeLayout(false);
			this.splDetailsComments.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splDetailsComments)).EndInit();
			this.splDetailsComments.ResumeLayout(false);
			this.gbxDetails.ResumeLayout(false);
			this.gbxDetails.PerformLayout();
			this.gbxComments.ResumeLayout(false);
			this.gbxComments.PerformLayout();
			this.pnlSearchCriteria.ResumeLayout(false);
			this.gbxSearchCriteria.ResumeLayout(false);
			this.tlpSearchCriteria.ResumeLayout(false);
			this.tlpSearchCriteria.PerformLayout();
			this.pnlResults.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.iGridViewHistory)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion
	}
}
