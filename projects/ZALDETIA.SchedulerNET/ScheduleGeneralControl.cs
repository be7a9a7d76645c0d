/*
 * A WinForms user control for editing a schedule's general settings. Callers push values in
 * through typed properties and read them back after the user edits them. Initialize must run
 * first, because it supplies the configuration and the data access object that validation and the
 * security dialog both use. VerifyInput checks the name, the lead time and the security setting,
 * records the result in a shared flag and shows errors through one error provider. It runs when
 * the name or lead time box loses focus, when the workstation lead-time box changes, and on every
 * read of ScheduleName, LeadTime or ValidInput.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.View;
using ZALDETIA.SchedulerNET.ToUser;

namespace ZALDETIA.SchedulerNET
{
	public class ScheduleGeneralControl : UserControl
	{
		/// <summary>
		/// Holds the result of the most recent VerifyInput call; each reader calls VerifyInput
		/// first so the flag is never stale.
		/// </summary>
		private bool m_bValidInput;
		/// <summary>
		/// Null until Initialize runs.
		/// </summary>
		private SchedulerConfiguration m_oSchedConfig;
		/// <summary>
		/// Null until Initialize runs; VerifyInput uses it to look up the security setting, and the
		/// user dialog is built with it.
		/// </summary>
		private BaseDataAccess m_oBaseDataAccess;
		/// <summary>
		/// Null until AssociatedUsers is set; it is passed into the user dialog and replaced by the
		/// dialog's list on OK.
		/// </summary>
		private ItemsToUserList m_oAssociatedUsers;
#region Private Window Generated Code
		/// <summary>
		/// Owns the error provider, so disposing it in Dispose also releases the provider.
		/// </summary>
		private IContainer components;
		private System.Windows.Forms.TextBox txtLeadTime;
		private System.Windows.Forms.Label lblLeadtime;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.ErrorProvider errorProviderGeneral;
		private System.Windows.Forms.Label lblScheduleType;
		private System.Windows.Forms.ComboBox cboScheduleType;
		private System.Windows.Forms.Label lblSequence;
		private System.Windows.Forms.TextBox txtSequence;
		private System.Windows.Forms.Label lblBinningClass;
		private System.Windows.Forms.Label lblBinningAssembly;
		private System.Windows.Forms.TextBox txtBinningClass;
		private System.Windows.Forms.TextBox txtBinningAssembly;
		private System.Windows.Forms.Label lblViews;
		private System.Windows.Forms.ComboBox cboViews;
		private System.Windows.Forms.CheckBox chkLinealOptimization;
		private System.Windows.Forms.CheckBox chkWOSort;
		private System.Windows.Forms.GroupBox gbxGrouping;
		private System.Windows.Forms.TextBox txtGroupingAssemblyInstruction;
		private System.Windows.Forms.CheckBox chkInvisible;
		private System.Windows.Forms.CheckBox chkReleaseLocked;
		private System.Windows.Forms.LinkLabel lnkSecurity;
		private System.Windows.Forms.CheckBox chkLeadTimeFromWorkCenters;
		private Label lblBinsPerCart;
		private TextBox txtBinsPerCart;
		private Label lblDefaultBinsPerCart;
		private Button btnDefaultBinning;
		private CheckBox chkReleaseChildByWorkOrder;
		private Panel pnlGeneral;
		private Panel pnlReleaseLocked;
		private Panel pnlOptimization;
		private Panel pnlHideSchedule;
		private Panel pnlReleaseChildAssemblies;
		private Panel pnlWorkorderSort;
		private Panel pnlSecurity;
		private CheckBox chkShowUnscheduled;
		private Panel pnlShowUnscheduled;
		private Panel pnlSecuritySetting;
		private Label lblSecuritySetting;
		private TextBox tbSecuritySetting;
		/// <summary>
		/// InitializeComponent has to run before the next lines, since they use the controls it
		/// creates.
		/// </summary>
		public ScheduleGeneralControl()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			
			// Gives the Sequence box a starting value of 0 before any caller sets it; empty or
			// non-numeric text also reads back as 0.
			txtSequence.Text = "0";

			// Fills the schedule type list and selects its first entry.
			LoadComboBoxes();
		}

		//UserControl overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Panels docked to Top stack in reverse of the order they are added to Controls, so
		/// pnlGeneral, added last, sits at the top and pnlShowUnscheduled, added first, sits at the
		/// bottom.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.txtLeadTime = new System.Windows.Forms.TextBox();
			this.lblLeadtime = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.errorProviderGeneral = new System.Windows.Forms.ErrorProvider(this.components);
			this.lblScheduleType = new System.Windows.Forms.Label();
			this.cboScheduleType = new System.Windows.Forms.ComboBox();
			this.lblSequence = new System.Windows.Forms.Label();
			this.txtSequence = new System.Windows.Forms.TextBox();
			this.txtBinningClass = new System.Windows.Forms.TextBox();
			this.lblBinningClass = new System.Windows.Forms.Label();
			this.txtBinningAssembly = new System.Windows.Forms.TextBox();
			this.lblBinningAssembly = new System.Windows.Forms.Label();
			this.lblViews = new System.Windows.Forms.Label();
			this.cboViews = new System.Windows.Forms.ComboBox();
			this.chkLinealOptimization = new System.Windows.Forms.CheckBox();
			this.chkWOSort = new System.Windows.Forms.CheckBox();
			this.gbxGrouping = new System.Windows.Forms.GroupBox();
			this.txtGroupingAssemblyInstruction = new System.Windows.Forms.TextBox();
			this.chkInvisible = new System.Windows.Forms.CheckBox();
			this.chkReleaseLocked = new System.Windows.Forms.CheckBox();
			this.lnkSecurity = new System.Windows.Forms.LinkLabel();
			this.chkLeadTimeFromWorkCenters = new System.Windows.Forms.CheckBox();
			this.lblBinsPerCart = new System.Windows.Forms.Label();
			this.txtBinsPerCart = new System.Windows.Forms.TextBox();
			this.lblDefaultBinsPerCart = new System.Windows.Forms.Label();
			this.btnDefaultBinning = new System.Windows.Forms.Button();
			this.chkReleaseChildByWorkOrder = new System.Windows.Forms.CheckBox();
			this.pnlGeneral = new System.Windows.Forms.Panel();
			this.pnlReleaseLocked = new System.Windows.Forms.Panel();
			this.pnlOptimization = new System.Windows.Forms.Panel();
			this.pnlHideSchedule = new System.Windows.Forms.Panel();
			this.pnlReleaseChildAssemblies = new System.Windows.Forms.Panel();
			this.pnlWorkorderSort = new System.Windows.Forms.Panel();
			this.pnlSecurity = new System.Windows.Forms.Panel();
			this.pnlShowUnscheduled = new System.Windows.Forms.Panel();
			this.chkShowUnscheduled = new System.Windows.Forms.CheckBox();
			this.pnlSecuritySetting = new System.Windows.Forms.Panel();
			this.tbSecuritySetting = new System.Windows.Forms.TextBox();
			this.lblSecuritySetting = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.errorProviderGeneral)).BeginInit();
			this.gbxGrouping.SuspendLayout();
			this.pnlGeneral.SuspendLayout();
			this.pnlReleaseLocked.SuspendLayout();
			this.pnlOptimization.SuspendLayout();
			this.pnlHideSchedule.SuspendLayout();
			this.pnlReleaseChildAssemblies.SuspendLayout();
			this.pnlWorkorderSort.SuspendLayout();
			this.pnlSecurity.SuspendLayout();
			this.pnlShowUnscheduled.SuspendLayout();
			this.pnlSecuritySetting.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtLeadTime
			// 
			this.txtLeadTime.Location = new System.Drawing.Point(108, 28);
			this.txtLeadTime.MaxLength = 50;
			this.txtLeadTime.Name = "txtLeadTime";
			this.txtLeadTime.Size = new System.Drawing.Size(68, 20);
			this.txtLeadTime.TabIndex = 3;
			this.txtLeadTime.Leave += new System.EventHandler(this.txtLeadTime_Leave);
			// 
			// lblLeadtime
			// 
			this.lblLeadtime.Location = new System.Drawing.Point(2, 28);
			this.lblLeadtime.Name = "lblLeadtime";
			this.lblLeadtime.Size = new System.Drawing.Size(104, 20);
			this.lblLeadtime.TabIndex = 2;
			this.lblLeadtime.Text = "Lead time (days):";
			this.lblLeadtime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtName
			// 
			this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtName.Location = new System.Drawing.Point(108, 4);
			this.txtName.MaxLength = 50;
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(356, 20);
			this.txtName.TabIndex = 1;
			this.txtName.Leave += new System.EventHandler(this.txtName_Leave);
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(2, 4);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(104, 20);
			this.lblName.TabIndex = 0;
			this.lblName.Text = "Name:";
			this.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// errorProviderGeneral
			// 
			this.errorProviderGeneral.ContainerControl = this;
			// 
			// lblScheduleType
			// 
			this.lblScheduleType.Location = new System.Drawing.Point(2, 51);
			this.lblScheduleType.Name = "lblScheduleType";
			this.lblScheduleType.Size = new System.Drawing.Size(104, 20);
			this.lblScheduleType.TabIndex = 9;
			this.lblScheduleType.Text = "Schedule type:";
			this.lblScheduleType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboScheduleType
			// 
			this.cboScheduleType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.cboScheduleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboScheduleType.Location = new System.Drawing.Point(108, 51);
			this.cboScheduleType.Name = "cboScheduleType";
			this.cboScheduleType.Size = new System.Drawing.Size(356, 21);
			this.cboScheduleType.TabIndex = 10;
			// 
			// lblSequence
			// 
			this.lblSequence.Location = new System.Drawing.Point(2, 75);
			this.lblSequence.Name = "lblSequence";
			this.lblSequence.Size = new System.Drawing.Size(104, 20);
			this.lblSequence.TabIndex = 11;
			this.lblSequence.Text = "Sequence:";
			this.lblSequence.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtSequence
			// 
			this.txtSequence.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtSequence.Location = new System.Drawing.Point(108, 75);
			this.txtSequence.Name = "txtSequence";
			this.txtSequence.Size = new System.Drawing.Size(356, 20);
			this.txtSequence.TabIndex = 12;
			this.txtSequence.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedInt);
			// 
			// txtBinningClass
			// 
			this.txtBinningClass.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtBinningClass.Location = new System.Drawing.Point(108, 123);
			this.txtBinningClass.MaxLength = 50;
			this.txtBinningClass.Name = "txtBinningClass";
			this.txtBinningClass.Size = new System.Drawing.Size(356, 20);
			this.txtBinningClass.TabIndex = 16;
			// 
			// lblBinningClass
			// 
			this.lblBinningClass.Location = new System.Drawing.Point(2, 123);
			this.lblBinningClass.Name = "lblBinningClass";
			this.lblBinningClass.Size = new System.Drawing.Size(104, 20);
			this.lblBinningClass.TabIndex = 15;
			this.lblBinningClass.Text = "Binning class:";
			this.lblBinningClass.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtBinningAssembly
			// 
			this.txtBinningAssembly.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtBinningAssembly.Location = new System.Drawing.Point(108, 99);
			this.txtBinningAssembly.MaxLength = 50;
			this.txtBinningAssembly.Name = "txtBinningAssembly";
			this.txtBinningAssembly.Size = new System.Drawing.Size(356, 20);
			this.txtBinningAssembly.TabIndex = 14;
			// 
			// lblBinningAssembly
			// 
			this.lblBinningAssembly.Location = new System.Drawing.Point(2, 99);
			this.lblBinningAssembly.Name = "lblBinningAssembly";
			this.lblBinningAssembly.Size = new System.Drawing.Size(104, 20);
			this.lblBinningAssembly.TabIndex = 13;
			this.lblBinningAssembly.Text = "Binning assembly:";
			this.lblBinningAssembly.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblViews
			// 
			this.lblViews.Location = new System.Drawing.Point(2, 195);
			this.lblViews.Name = "lblViews";
			this.lblViews.Size = new System.Drawing.Size(104, 20);
			this.lblViews.TabIndex = 21;
			this.lblViews.Text = "Default view:";
			this.lblViews.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboViews
			// 
			this.cboViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.cboViews.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboViews.Location = new System.Drawing.Point(108, 196);
			this.cboViews.Name = "cboViews";
			this.cboViews.Size = new System.Drawing.Size(356, 21);
			this.cboViews.TabIndex = 22;
			// 
			// chkLinealOptimization
			// 
			this.chkLinealOptimization.Location = new System.Drawing.Point(108, 3);
			this.chkLinealOptimization.Name = "chkLinealOptimization";
			this.chkLinealOptimization.Size = new System.Drawing.Size(356, 17);
			this.chkLinealOptimization.TabIndex = 0;
			this.chkLinealOptimization.Text = "Has lineal optimization";
			// 
			// chkWOSort
			// 
			this.chkWOSort.Location = new System.Drawing.Point(108, 3);
			this.chkWOSort.Name = "chkWOSort";
			this.chkWOSort.Size = new System.Drawing.Size(356, 17);
			this.chkWOSort.TabIndex = 0;
			this.chkWOSort.Text = "Apply workorder sort on related schedule (if applicable)";
			this.chkWOSort.CheckedChanged += new System.EventHandler(this.chkWOSort_CheckedChanged);
			// 
			// gbxGrouping
			// 
			this.gbxGrouping.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.gbxGrouping.Controls.Add(this.txtGroupingAssemblyInstruction);
			this.gbxGrouping.Enabled = false;
			this.gbxGrouping.Location = new System.Drawing.Point(124, 21);
			this.gbxGrouping.Name = "gbxGrouping";
			this.gbxGrouping.Size = new System.Drawing.Size(340, 40);
			this.gbxGrouping.TabIndex = 1;
			this.gbxGrouping.TabStop = false;
			this.gbxGrouping.Text = "Grouping assembly instruction";
			// 
			// txtGroupingAssemblyInstruction
			// 
			this.txtGroupingAssemblyInstruction.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtGroupingAssemblyInstruction.Location = new System.Drawing.Point(6, 14);
			this.txtGroupingAssemblyInstruction.MaxLength = 50;
			this.txtGroupingAssemblyInstruction.Name = "txtGroupingAssemblyInstruction";
			this.txtGroupingAssemblyInstruction.Size = new System.Drawing.Size(328, 20);
			this.txtGroupingAssemblyInstruction.TabIndex = 0;
			// 
			// chkInvisible
			// 
			this.chkInvisible.Location = new System.Drawing.Point(108, 3);
			this.chkInvisible.Name = "chkInvisible";
			this.chkInvisible.Size = new System.Drawing.Size(356, 17);
			this.chkInvisible.TabIndex = 0;
			this.chkInvisible.Text = "Hide schedule";
			// 
			// chkReleaseLocked
			// 
			this.chkReleaseLocked.Location = new System.Drawing.Point(108, 3);
			this.chkReleaseLocked.Name = "chkReleaseLocked";
			this.chkReleaseLocked.Size = new System.Drawing.Size(356, 17);
			this.chkReleaseLocked.TabIndex = 0;
			this.chkReleaseLocked.Text = "Release locked";
			// 
			// lnkSecurity
			// 
			this.lnkSecurity.AutoSize = true;
			this.lnkSecurity.Location = new System.Drawing.Point(108, 3);
			this.lnkSecurity.Name = "lnkSecurity";
			this.lnkSecurity.Size = new System.Drawing.Size(107, 13);
			this.lnkSecurity.TabIndex = 1;
			this.lnkSecurity.TabStop = true;
			this.lnkSecurity.Text = "Users security setting";
			this.lnkSecurity.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSecurity_LinkClicked);
			// 
			// chkLeadTimeFromWorkCenters
			// 
			this.chkLeadTimeFromWorkCenters.Location = new System.Drawing.Point(202, 28);
			this.chkLeadTimeFromWorkCenters.Name = "chkLeadTimeFromWorkCenters";
			this.chkLeadTimeFromWorkCenters.Size = new System.Drawing.Size(260, 20);
			this.chkLeadTimeFromWorkCenters.TabIndex = 4;
			this.chkLeadTimeFromWorkCenters.Text = "Set lead time in workstations";
			this.chkLeadTimeFromWorkCenters.UseVisualStyleBackColor = true;
			this.chkLeadTimeFromWorkCenters.CheckedChanged += new System.EventHandler(this.chkLeadTimeFromWorkCenters_CheckedChanged);
			// 
			// lblBinsPerCart
			// 
			this.lblBinsPerCart.Location = new System.Drawing.Point(2, 171);
			this.lblBinsPerCart.Name = "lblBinsPerCart";
			this.lblBinsPerCart.Size = new System.Drawing.Size(104, 20);
			this.lblBinsPerCart.TabIndex = 18;
			this.lblBinsPerCart.Text = "Bins per cart:";
			this.lblBinsPerCart.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtBinsPerCart
			// 
			this.txtBinsPerCart.Location = new System.Drawing.Point(108, 172);
			this.txtBinsPerCart.Name = "txtBinsPerCart";
			this.txtBinsPerCart.Size = new System.Drawing.Size(64, 20);
			this.txtBinsPerCart.TabIndex = 19;
			// 
			// lblDefaultBinsPerCart
			// 
			this.lblDefaultBinsPerCart.Location = new System.Drawing.Point(176, 172);
			this.lblDefaultBinsPerCart.Name = "lblDefaultBinsPerCart";
			this.lblDefaultBinsPerCart.Size = new System.Drawing.Size(288, 20);
			this.lblDefaultBinsPerCart.TabIndex = 20;
			this.lblDefaultBinsPerCart.Text = "Leave blank to use the default";
			this.lblDefaultBinsPerCart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnDefaultBinning
			// 
			this.btnDefaultBinning.Location = new System.Drawing.Point(108, 145);
			this.btnDefaultBinning.Name = "btnDefaultBinning";
			this.btnDefaultBinning.Size = new System.Drawing.Size(116, 24);
			this.btnDefaultBinning.TabIndex = 17;
			this.btnDefaultBinning.Text = "&Use Default Binning";
			this.btnDefaultBinning.UseVisualStyleBackColor = true;
			this.btnDefaultBinning.Click += new System.EventHandler(this.btnDefaultBinning_Click);
			// 
			// chkReleaseChildByWorkOrder
			// 
			this.chkReleaseChildByWorkOrder.Location = new System.Drawing.Point(108, 3);
			this.chkReleaseChildByWorkOrder.Name = "chkReleaseChildByWorkOrder";
			this.chkReleaseChildByWorkOrder.Size = new System.Drawing.Size(356, 17);
			this.chkReleaseChildByWorkOrder.TabIndex = 0;
			this.chkReleaseChildByWorkOrder.Text = "Release child assemblies on same work order";
			// 
			// pnlGeneral
			// 
			this.pnlGeneral.Controls.Add(this.txtBinningClass);
			this.pnlGeneral.Controls.Add(this.lblName);
			this.pnlGeneral.Controls.Add(this.btnDefaultBinning);
			this.pnlGeneral.Controls.Add(this.txtName);
			this.pnlGeneral.Controls.Add(this.lblDefaultBinsPerCart);
			this.pnlGeneral.Controls.Add(this.lblLeadtime);
			this.pnlGeneral.Controls.Add(this.lblBinsPerCart);
			this.pnlGeneral.Controls.Add(this.txtLeadTime);
			this.pnlGeneral.Controls.Add(this.txtBinsPerCart);
			this.pnlGeneral.Controls.Add(this.chkLeadTimeFromWorkCenters);
			this.pnlGeneral.Controls.Add(this.lblScheduleType);
			this.pnlGeneral.Controls.Add(this.cboScheduleType);
			this.pnlGeneral.Controls.Add(this.lblSequence);
			this.pnlGeneral.Controls.Add(this.txtSequence);
			this.pnlGeneral.Controls.Add(this.lblBinningAssembly);
			this.pnlGeneral.Controls.Add(this.cboViews);
			this.pnlGeneral.Controls.Add(this.txtBinningAssembly);
			this.pnlGeneral.Controls.Add(this.lblViews);
			this.pnlGeneral.Controls.Add(this.lblBinningClass);
			this.pnlGeneral.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlGeneral.Location = new System.Drawing.Point(0, 0);
			this.pnlGeneral.Name = "pnlGeneral";
			this.pnlGeneral.Size = new System.Drawing.Size(486, 230);
			this.pnlGeneral.TabIndex = 0;
			// 
			// pnlReleaseLocked
			// 
			this.pnlReleaseLocked.Controls.Add(this.chkReleaseLocked);
			this.pnlReleaseLocked.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlReleaseLocked.Location = new System.Drawing.Point(0, 230);
			this.pnlReleaseLocked.Name = "pnlReleaseLocked";
			this.pnlReleaseLocked.Size = new System.Drawing.Size(486, 23);
			this.pnlReleaseLocked.TabIndex = 1;
			// 
			// pnlOptimization
			// 
			this.pnlOptimization.Controls.Add(this.chkLinealOptimization);
			this.pnlOptimization.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlOptimization.Location = new System.Drawing.Point(0, 253);
			this.pnlOptimization.Name = "pnlOptimization";
			this.pnlOptimization.Size = new System.Drawing.Size(486, 23);
			this.pnlOptimization.TabIndex = 2;
			// 
			// pnlHideSchedule
			// 
			this.pnlHideSchedule.Controls.Add(this.chkInvisible);
			this.pnlHideSchedule.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlHideSchedule.Location = new System.Drawing.Point(0, 276);
			this.pnlHideSchedule.Name = "pnlHideSchedule";
			this.pnlHideSchedule.Size = new System.Drawing.Size(486, 23);
			this.pnlHideSchedule.TabIndex = 3;
			// 
			// pnlReleaseChildAssemblies
			// 
			this.pnlReleaseChildAssemblies.Controls.Add(this.chkReleaseChildByWorkOrder);
			this.pnlReleaseChildAssemblies.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlReleaseChildAssemblies.Location = new System.Drawing.Point(0, 299);
			this.pnlReleaseChildAssemblies.Name = "pnlReleaseChildAssemblies";
			this.pnlReleaseChildAssemblies.Size = new System.Drawing.Size(486, 23);
			this.pnlReleaseChildAssemblies.TabIndex = 4;
			// 
			// pnlWorkorderSort
			// 
			this.pnlWorkorderSort.Controls.Add(this.gbxGrouping);
			this.pnlWorkorderSort.Controls.Add(this.chkWOSort);
			this.pnlWorkorderSort.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlWorkorderSort.Location = new System.Drawing.Point(0, 322);
			this.pnlWorkorderSort.Name = "pnlWorkorderSort";
			this.pnlWorkorderSort.Size = new System.Drawing.Size(486, 64);
			this.pnlWorkorderSort.TabIndex = 5;
			// 
			// pnlSecurity
			// 
			this.pnlSecurity.Controls.Add(this.lnkSecurity);
			this.pnlSecurity.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlSecurity.Location = new System.Drawing.Point(0, 411);
			this.pnlSecurity.Name = "pnlSecurity";
			this.pnlSecurity.Size = new System.Drawing.Size(486, 23);
			this.pnlSecurity.TabIndex = 6;
			// 
			// pnlShowUnscheduled
			// 
			this.pnlShowUnscheduled.Controls.Add(this.chkShowUnscheduled);
			this.pnlShowUnscheduled.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlShowUnscheduled.Location = new System.Drawing.Point(0, 434);
			this.pnlShowUnscheduled.Name = "pnlShowUnscheduled";
			this.pnlShowUnscheduled.Size = new System.Drawing.Size(486, 23);
			this.pnlShowUnscheduled.TabIndex = 7;
			// 
			// chkShowUnscheduled
			// 
			this.chkShowUnscheduled.Location = new System.Drawing.Point(108, 3);
			this.chkShowUnscheduled.Name = "chkShowUnscheduled";
			this.chkShowUnscheduled.Size = new System.Drawing.Size(356, 17);
			this.chkShowUnscheduled.TabIndex = 0;
			this.chkShowUnscheduled.Text = "Show unconfirmed workorders";
			// 
			// pnlSecuritySetting
			// 
			this.pnlSecuritySetting.Controls.Add(this.tbSecuritySetting);
			this.pnlSecuritySetting.Controls.Add(this.lblSecuritySetting);
			this.pnlSecuritySetting.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlSecuritySetting.Location = new System.Drawing.Point(0, 386);
			this.pnlSecuritySetting.Margin = new System.Windows.Forms.Padding(0);
			this.pnlSecuritySetting.Name = "pnlSecuritySetting";
			this.pnlSecuritySetting.Size = new System.Drawing.Size(486, 25);
			this.pnlSecuritySetting.TabIndex = 8;
			// 
			// tbSecuritySetting
			// 
			this.tbSecuritySetting.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.tbSecuritySetting.Location = new System.Drawing.Point(108, 4);
			this.tbSecuritySetting.Name = "tbSecuritySetting";
			this.tbSecuritySetting.Size = new System.Drawing.Size(356, 20);
			this.tbSecuritySetting.TabIndex = 24;
			// 
			// lblSecuritySetting
			// 
			this.lblSecuritySetting.Location = new System.Drawing.Point(2, 4);
			this.lblSecuritySetting.Name = "lblSecuritySetting";
			this.lblSecuritySetting.Size = new System.Drawing.Size(104, 20);
			this.lblSecuritySetting.TabIndex = 22;
			this.lblSecuritySetting.Text = "Security setting:";
			this.lblSecuritySetting.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// ScheduleGeneralControl
			// 
			this.Controls.Add(this.pnlShowUnscheduled);
			this.Controls.Add(this.pnlSecurity);
			this.Controls.Add(this.pnlSecuritySetting);
			this.Controls.Add(this.pnlWorkorderSort);
			this.Controls.Add(this.pnlReleaseChildAssemblies);
			this.Controls.Add(this.pnlHideSchedule);
			this.Controls.Add(this.pnlOptimization);
			this.Controls.Add(this.pnlReleaseLocked);
			this.Controls.Add(this.pnlGeneral);
			this.MinimumSize = new System.Drawing.Size(359, 449);
			this.Name = "ScheduleGeneralControl";
			this.Size = new System.Drawing.Size(486, 495);
			((System.ComponentModel.ISupportInitialize)(this.errorProviderGeneral)).EndInit();
			this.gbxGrouping.ResumeLayout(false);
			this.gbxGrouping.PerformLayout();
			this.pnlGeneral.ResumeLayout(false);
			this.pnlGeneral.PerformLayout();
			this.pnlReleaseLocked.ResumeLayout(false);
			this.pnlOptimization.ResumeLayout(false);
			this.pnlHideSchedule.ResumeLayout(false);
			this.pnlReleaseChildAssemblies.ResumeLayout(false);
			this.pnlWorkorderSort.ResumeLayout(false);
			this.pnlSecurity.ResumeLayout(false);
			this.pnlSecurity.PerformLayout();
			this.pnlShowUnscheduled.ResumeLayout(false);
			this.pnlSecuritySetting.ResumeLayout(false);
			this.pnlSecuritySetting.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion

		#region Public Interface
		/// <summary>
		/// Must be called before validation or the security link is used. The bins-per-cart hint
		/// shows the configured default.
		/// </summary>
		public void Initialize(SchedulerConfiguration oConfig, BaseDataAccess BaseDataAccess)
		{
			m_oSchedConfig = oConfig;
			m_oBaseDataAccess = BaseDataAccess;
            // oConfig is dereferenced here, so passing null throws. When the panel is hidden, the
            // Top-docked panels below it move up to close the gap.
            pnlShowUnscheduled.Visible = m_oSchedConfig.ConfirmationProcess;
			lblDefaultBinsPerCart.Text = "Leave blank to use the default: " + m_oSchedConfig.BinsPerCart.ToString();
		}

		/// <summary>
		/// The index must lie within the schedule type list or the combo box throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		private void EnableDisableScheduleType(bool blnValue, int DefaulData)
		{
			cboScheduleType.Enabled = blnValue;
			cboScheduleType.SelectedIndex = DefaulData;
		}

		public string ScheduleSecuritySetting
		{
			// Trimmed on read only; the setter stores the value as given.
			get { return tbSecuritySetting.Text.Trim(); }
			set { tbSecuritySetting.Text = value; }
		}

		public ItemsToUserList AssociatedUsers
		{
			get
			{
				return m_oAssociatedUsers;
			}
			set
			{
				m_oAssociatedUsers = value;
				// Refreshes the link caption so it reflects the current user list.
				lnkSecurity.Text = ItemsToUserList.GetLinkText(m_oAssociatedUsers);
			}
		}

		public string ScheduleName
		{
			get
			{
				// Reading the name also runs validation, which updates the error icons as a side
				// effect.
				VerifyInput();
				return txtName.Text;
			}
			set { txtName.Text = value; }
		}

		/// <summary>
		/// Returns -1 when any input is invalid, not just the lead time. When lead time comes from
		/// workstations and the box holds no number, the input is valid and TryParse yields 0, so
		/// the result is 0.
		/// </summary>
		public int LeadTime
		{
			get
			{
				VerifyInput();
				int iLeadTime = -1;
				if (m_bValidInput)
				{
					//Don't throw an exception if the input is invalid, because the user is
					//Trying to save.  We want the user to see a nice friendly error.
					int.TryParse(txtLeadTime.Text.Trim(), out iLeadTime);
				}
				
				return iLeadTime;
			}
			// Only writes the text, so no validation runs until the next read.
			set { txtLeadTime.Text = value.ToString(); }
		}

		public bool LeadTimeSetByWorkCenter
		{
			get { return chkLeadTimeFromWorkCenters.Checked; }
			// ReadOnly is set here as well because CheckedChanged does not fire when the value is
			// unchanged.
			set 
			{
				chkLeadTimeFromWorkCenters.Checked = value; 
				txtLeadTime.ReadOnly = value;
			}
		}

		public string GroupingAssemblyInstruction
		{
			get { return txtGroupingAssemblyInstruction.Text.Trim(); }
			set { txtGroupingAssemblyInstruction.Text = value; }
		}

		public ScheduleTypes ScheduleType
		{
			// The cast needs a selected item; LoadComboBoxes selects index 0 so a fresh control
			// returns the first listed type.
			get { return (ScheduleTypes)cboScheduleType.SelectedItem; }
			set { cboScheduleType.SelectedItem = (object)value; }
		}

		public bool ApplySortBasedOnWO
		{
			get { return chkWOSort.Checked; }
			set { chkWOSort.Checked = value;}
		}

		public bool HasLinealOptimization
		{
			get { return chkLinealOptimization.Checked; }
			set { chkLinealOptimization.Checked = value;}
		}

		public bool Invisible
		{
			get { return chkInvisible.Checked; }
			set { chkInvisible.Checked = value;}
		}

		public bool ReleaseLocked
		{
			get { return chkReleaseLocked.Checked; }
			set { chkReleaseLocked.Checked = value;}
		}

		public int Sequence
		{
			get
			{
				// TryParse writes 0 on failure, so a blank box reads back as 0.
				int iSequence = 0;
				int.TryParse(txtSequence.Text.Trim(), out iSequence);
				return iSequence;
			}
			set { txtSequence.Text = value.ToString(); }
		}

		public string BinningAssembly
		{
			// Returned untrimmed, unlike GroupingAssemblyInstruction.
			get { return txtBinningAssembly.Text; }
			set { txtBinningAssembly.Text = value; }
		}

		public string BinningClass
		{
			get { return txtBinningClass.Text; }
			set { txtBinningClass.Text = value; }
		}

		public bool ReleaseChildAssembliesByWorkOrder 
		{
			get { return chkReleaseChildByWorkOrder.Checked; }
			set { chkReleaseChildByWorkOrder.Checked = value; }
		}

		public bool IncludeUnscheduledItems
		{
			get 
			{ 
				return chkShowUnscheduled.Checked; 
			}
			set 
			{ 
				chkShowUnscheduled.Checked = value; 
			}
		}

		/// <summary>
		/// A blank or unparseable box gives 0, because TryParse overwrites the -1 with 0 on
		/// failure. The setter maps any value of 0 or less to a blank box, meaning "use the
		/// default", so 0 and -5 both come back as 0.
		/// </summary>
		public int BinsPerCart
		{
			get 
			{
				int binsPerCart = -1;
				int.TryParse(txtBinsPerCart.Text, out binsPerCart);
				return binsPerCart;
			}
			set 
			{
				if (value <= 0)
				{
					txtBinsPerCart.Text = "";
				}
				else
				{
					txtBinsPerCart.Text = value.ToString(); 
				}
			}
		}

		public List<IView> Views
		{
			// Write-only. value must not be null because its Count is read. Rebuilding the list
			// drops any selection, so set Views before DefaultView.
			set
			{
				cboViews.BeginUpdate();
				cboViews.Items.Clear();

				// The generated default view is always the first item, ahead of the supplied
				// views.
				IView oView = WorkOrderView.GenerateDefaultView();
				cboViews.Items.Add(oView);

				for (int i = 0; i < value.Count; i++)
				{
					oView = value[i];
					cboViews.Items.Add(oView);
				}

				cboViews.EndUpdate();
			}
		}

		public int DefaultView
		{
			get 
			{
				// 0 is returned when no view is selected. The setter leaves the selection
				// unchanged if no view has the given ID.
				int iView = 0;
				if (cboViews.SelectedItem != null)
				{
					iView = ((IView)cboViews.SelectedItem).ID;
				}
				
				return iView; 
			}
			set 
			{
				// A linear search where the first item with a matching ID wins. With two views
				// that share an ID, the later one can never be selected this way.
				for (int i = 0; i < cboViews.Items.Count; i++)
				{
					IView oView = (IView)cboViews.Items[i];
					if (oView.ID == value)
					{
						cboViews.SelectedIndex = i;
						break;
					}
				}
			}
		}

		public bool ValidInput
		{
			get
			{
				// Re-runs validation so the answer reflects the current text and refreshes the
				// error icons.
				VerifyInput();
				return m_bValidInput;
			}
		}

		#endregion Public Interface

		#region Private Methods

		/// <summary>
		/// Starts as valid and lets each check clear it. Each field's error is set or cleared on
		/// every call, so errors from an earlier pass disappear once fixed.
		/// </summary>
		private void VerifyInput()
		{
			m_bValidInput = true;
			// Only the length is checked, so a name of only spaces counts as present.
			if (txtName.Text.Length <= 0)
			{
				m_bValidInput = false;
				errorProviderGeneral.SetError(txtName, "Name is a required field");
			}
			else
			{
				errorProviderGeneral.SetError(txtName, "");
			}

			// Serves only as the TryParse output target. When the workstation box is checked, the
			// || short-circuits, TryParse never runs, and any lead-time text passes.
			int iLeadTime = 0;
			//Check whether we can bypass it being a number if the lead times are set dynamically based on work centers.

			if (chkLeadTimeFromWorkCenters.Checked || int.TryParse(txtLeadTime.Text.Trim(), out iLeadTime))
			{
				errorProviderGeneral.SetError(txtLeadTime, "");
			}
			else
			{
				errorProviderGeneral.SetError(txtLeadTime, "Lead Time must be a valid integer.");
				m_bValidInput = false;
			}
			// Uses m_oBaseDataAccess, so Initialize must run before validation whenever a security
			// setting is entered.
			if(!string.IsNullOrEmpty(tbSecuritySetting?.Text) && !m_oBaseDataAccess.DoesSecuritySettingExist(tbSecuritySetting.Text))
			{
				errorProviderGeneral.SetError(tbSecuritySetting, "Security setting is invalid. Enter a security setting that exists or leave it blank.");
				m_bValidInput = false;
			}
			else
			{
				errorProviderGeneral.SetError(tbSecuritySetting, "");
			}
		}

		/// <summary>
		/// A key is kept only if the current text with that key added at the end still parses as an
		/// int. For "12", typing 'a' gives "12a" and the key is dropped. For "2147483647", typing
		/// '0' overflows and is dropped too. Char 8 is backspace and is always allowed.
		/// </summary>
		private void KeyPressedInt(object sender, KeyPressEventArgs e)
		{
			TextBox txtTest = (TextBox)sender;

			if (e.KeyChar != (char)8)
			{
				string strText = txtTest.Text + e.KeyChar.ToString();
				try
				{
					int.Parse(strText);
				}
				catch
				{
					e.Handled = true;  //don't allow in the char
				}
			}

		}

		/// <summary>
		/// Refreshes the error icons as soon as the user leaves the name box.
		/// </summary>
		private void txtName_Leave(object sender, EventArgs e)
		{
			VerifyInput();
		}

		/// <summary>
		/// Refreshes the error icons as soon as the user leaves the lead time box.
		/// </summary>
		private void txtLeadTime_Leave(object sender, EventArgs e)
		{
			VerifyInput();
		}

		private void LoadComboBoxes()
		{			
			// Items follow the enum's declared order, so index 0 below is the first value other
			// than LinealOptimization.
			foreach(ScheduleTypes s in Enum.GetValues(typeof(ScheduleTypes)))
			{				
				// Lineal optimization is kept out of the type list; it is chosen with its own
				// checkbox instead.
				if (s != ScheduleTypes.LinealOptimization)
				{
					cboScheduleType.Items.Add(s);
				}
			}
			// Ensures ScheduleType has a selected item to cast from before any caller sets it.
			cboScheduleType.SelectedIndex = 0;

		}
		#endregion Private Methods

		private void chkWOSort_CheckedChanged(object sender, EventArgs e)
		{
			// The designer starts the group disabled, which matches the unchecked default of the
			// sort box.
			gbxGrouping.Enabled = chkWOSort.Checked;
			if (gbxGrouping.Enabled)
			{
				// Moves focus to the instruction box so the user can type into it straight away.
				txtGroupingAssemblyInstruction.Focus();
			}
			else
			{
				// Clearing the text when sort is off means GroupingAssemblyInstruction returns
				// empty for schedules without workorder sort.
				txtGroupingAssemblyInstruction.Text = "";
			}

		}

		private void lnkSecurity_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// The dialog receives the current list, which may still be null. The using block
			// disposes the dialog whether it was confirmed or cancelled.
			using (FormItemsToUser frmUsers = new FormItemsToUser(m_oBaseDataAccess,ItemType.Schedule, AssociatedUsers))
			{
				if (frmUsers.ShowDialog(this) == DialogResult.OK)
				{
					// Assigning through the property rather than the field also refreshes the link
					// caption; on cancel the earlier list is kept.
					AssociatedUsers = frmUsers.ItemsToUserList;
				}
			}
		}

		private void chkLeadTimeFromWorkCenters_CheckedChanged(object sender, EventArgs e)
		{
			// The box is made read-only rather than disabled. Validation re-runs so that the
			// lead-time error clears when the value comes from workstations and returns when it
			// doesn't.
			txtLeadTime.ReadOnly = chkLeadTimeFromWorkCenters.Checked;
			VerifyInput();
		}

		private void btnDefaultBinning_Click(object sender, EventArgs e)
		{
			// Starts as Yes so that empty fields are filled without any prompt.
			DialogResult dlgRes = DialogResult.Yes;

			// Asks before overwriting only when either binning field already has text.
			if (this.txtBinningAssembly.Text.Length > 0 || this.txtBinningClass.Text.Length > 0)
			{
				dlgRes = MessageBox.Show("This will overwrite the Binning Assembly & Class fields.  Would you like to continue?",
					"Binning", MessageBoxButtons.YesNo);
			}

			if (dlgRes == DialogResult.Yes)
			{
				// Writes fixed assembly and class names; neither is checked against anything here.
				this.txtBinningAssembly.Text = "Scheduler.BinLogic";
				this.txtBinningClass.Text = "ZALDETIA.SchedulerNET.BaseBinLogic";
			}
		}
	}
}
