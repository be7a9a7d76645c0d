/*
 * A modal Windows Forms dialog for listing, adding, renaming and deleting PO shipping methods
 * through the injected data access object. On load, LoadData fetches every record and fills the
 * list view, storing each record object in its item's Tag. Toolbar clicks route by button text to
 * AddData, EditData or DeleteData. Each change calls the data access save or delete method and
 * touches the list only when that call returns true. Edits change the tagged object itself, so
 * list text, Tag and stored data stay matched.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;
namespace ZALDETIA.ItemMasterControl
{
	/// <summary>
	/// Summary description for FormPOShippingMethod.
	/// </summary>
	public class FormPOShippingMethod : System.Windows.Forms.Form
	{

		#region Member Variables
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Inventory_Manager/PO_Shipping_Method.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton tbbAdd;
		private System.Windows.Forms.ToolBarButton tbbEdit;
		private System.Windows.Forms.ToolBarButton tbbDelete;
		private System.ComponentModel.Container components;
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oSchedulerConfig;
		private ApplicationObject.clsApplicationObject m_clsAppObject;

		#endregion

		private System.Windows.Forms.ListView lstDetail;

		#region Constructors
		public FormPOShippingMethod(Icon icon, ApplicationObject.clsApplicationObject clsAppObject, SchedulerConfiguration SchedulerConfig, BaseDataAccess DataAccess)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// The help provider is set up after InitializeComponent, so F1 or the title-bar help
			// button opens this form's topic in the help file.
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
			m_oSchedulerConfig = SchedulerConfig;
			m_clsAppObject = clsAppObject;
			Icon = icon;
			m_oDataAccess = DataAccess;
		}
		#endregion 
		#region Dispose
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion Dispose
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lstDetail = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.tbbAdd = new System.Windows.Forms.ToolBarButton();
			this.tbbEdit = new System.Windows.Forms.ToolBarButton();
			this.tbbDelete = new System.Windows.Forms.ToolBarButton();
			this.SuspendLayout();
			// 
			// lstDetail
			// 
			this.lstDetail.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.colName});
			this.lstDetail.FullRowSelect = true;
			this.lstDetail.Location = new System.Drawing.Point(12, 40);
			this.lstDetail.MultiSelect = false;
			this.lstDetail.Name = "lstDetail";
			this.lstDetail.Size = new System.Drawing.Size(368, 320);
			this.lstDetail.TabIndex = 0;
			this.lstDetail.View = System.Windows.Forms.View.Details;
			this.lstDetail.UseCompatibleStateImageBehavior = false;
			// 
			// colName
			// 
			this.colName.Text = "Name";
			this.colName.Width = 250;
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.tbbAdd,
																						this.tbbEdit,
																						this.tbbDelete});
			this.toolBar1.ButtonSize = new System.Drawing.Size(80, 22);
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.Location = new System.Drawing.Point(0, 0);
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(400, 28);
			this.toolBar1.TabIndex = 1;
			this.toolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// tbbAdd
			// 
			this.tbbAdd.Name = "tbbAdd";
			this.tbbAdd.Text = "Add";
			// 
			// tbbEdit
			// 
			this.tbbEdit.Name = "tbbEdit";
			this.tbbEdit.Text = "Edit";
			// 
			// tbbDelete
			// 
			this.tbbDelete.Name = "tbbDelete";
			this.tbbDelete.Text = "Delete";
			// 
			// FormPOShippingMethod
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(400, 374);
			this.Controls.Add(this.toolBar1);
			this.Controls.Add(this.lstDetail);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormPOShippingMethod";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Setup PO Shipping Method";
			this.Load += new System.EventHandler(this.FreeOnBoard_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#region Event Handler
		private void FreeOnBoard_Load(object sender, System.EventArgs e)
		{
			LoadData();
		}
		#endregion Events
		#region Database Method
		private void LoadData()
		{
			// The list is cleared before refilling, so a second call replaces the rows rather than
			// duplicating them.
			List<POShipMethod> poShips = m_oDataAccess.GetAllPOShipMethod();
			lstDetail.Items.Clear();
			for(int i=0;i<poShips.Count;i++)
			{
				POShipMethod poShip = poShips[i];
				ListViewItem li = new ListViewItem();
				li.Tag = poShip;
				li.Text = poShip.Name;
				lstDetail.Items.Add(li);
			}
		}
		private void AddData()
		{
			FormAddPOShippingMethod newForm = new FormAddPOShippingMethod();
			if(newForm.ShowDialog()==DialogResult.OK)
			{
				// The new object starts with ID 0 and is then kept in the Tag, so later edits and
				// deletes pass this same object to the data access.
				POShipMethod item = new POShipMethod();
				item.ShipMethodID = 0;
				item.Name = newForm.NameShipMethod;
				if(m_oDataAccess.SavePOShipMethod(item))
				{
					ListViewItem li = new ListViewItem();
					li.Tag = item;
					li.Text = item.Name;
					lstDetail.Items.Add(li);
				}
			}
			// A form shown with ShowDialog is not disposed when it closes, so it is disposed here
			// explicitly.
			newForm.Close();
			newForm.Dispose();
			newForm = null;
		}
		private void EditData()
		{
			if(lstDetail.Items.Count>0)
			{
				// With no selection, nothing happens and no dialog opens.
				if(lstDetail.SelectedIndices.Count>0)
				{
					FormAddPOShippingMethod newForm = new FormAddPOShippingMethod();
					newForm.StatusForm = 1;
					POShipMethod item = (POShipMethod)lstDetail.SelectedItems[0].Tag;
					newForm.NameShipMethod = item.Name;
					if(newForm.ShowDialog()==DialogResult.OK)
					{
						// The old name is kept because the tagged object is changed before saving;
						// if the save fails, it is restored so the object still matches the list
						// text.
						string oldName = item.Name;
						item.Name = newForm.NameShipMethod;
						if(m_oDataAccess.SavePOShipMethod(item))
						{
							lstDetail.SelectedItems[0].Text = item.Name;
						}
						else
						{
							item.Name = oldName;
						}
					}
					newForm.Close();
					newForm.Dispose();
					newForm = null;
				}
			}
		}
		private void DeleteData()
		{
			if(lstDetail.Items.Count>0)
			{
				if(lstDetail.SelectedIndices.Count>0)
				{
					// The index is taken before removal so the selection can move to the next row.
					// Example: deleting index 2 of 3 leaves 2 rows; 2 is past the end, so index 1
					// is selected. Deleting index 0 of 3 selects the new row 0.
					int index = lstDetail.SelectedIndices[0];
					POShipMethod item = (POShipMethod)lstDetail.SelectedItems[0].Tag;
					if(m_oDataAccess.DeletePOShipMethod(item))
					{
						lstDetail.SelectedItems[0].Remove();
						if(lstDetail.Items.Count>0)
						{
							if(index<=lstDetail.Items.Count-1)
							{
								lstDetail.Items[index].Selected = true;
							}
							else if(index-1<=lstDetail.Items.Count-1)
							{
								lstDetail.Items[index-1].Selected = true;
							}
						}
					}
				}
			}
		}
		#endregion Database Method

		#region Toolbar
		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Dispatch compares button Text, so changing a button's caption in InitializeComponent
			// stops its action. Edit and Delete also need a non-empty list, which those methods
			// check again.
			if(e.Button.Text=="Add")
			{
				AddData();
			}
			else if(e.Button.Text=="Edit"&&lstDetail.Items.Count>0)
			{
				EditData();
			}
			else if(e.Button.Text=="Delete"&&lstDetail.Items.Count>0)
			{
				DeleteData();
			}
		}
		#endregion
	}
}
