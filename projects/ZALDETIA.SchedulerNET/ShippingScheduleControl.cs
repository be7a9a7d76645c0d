/*
 * Shows shipping schedule rows from an IView in a virtual list view. Initialize must run first: it
 * stores the data access and application objects, loads the saved view or the default, and builds
 * the columns. FillData regenerates a cached ListViewItem array, and the list pulls its rows from
 * that array through QueryItem. ViewUpdate re-sorts the view, refills the list, raises
 * RefreshStatusTab and rewrites the preference file. ApplyFilterFillData runs the filter dialog
 * and then either shows filtered rows or restores a cloned snapshot of the view.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.Controls.VirtualListView;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
	public class ShippingScheduleControl : UserControl
	{
		/// <summary>
		/// Rows served to the virtual list by index; null until FillData runs, and replaced as a
		/// whole on each fill.
		/// </summary>
		private ListViewItem[] m_oListViewItemList = null;

		private clsApplicationObject m_clsAppObject;

		private IView m_oView;

		private BaseDataAccess m_oDataAccess;

		/// <summary>
		/// Snapshot of the view from before the filter dialog, used to restore the view when no
		/// search filter ends up applied.
		/// </summary>
		private IView m_oViewClone;

		private string m_sPreferenceFile;

		public event OnRefreshStatusTabTabHandler RefreshStatusTab;
		/// <summary>
		/// Direction of the last column-click sort; flipped only by repeated clicks on the same
		/// column.
		/// </summary>
		private bool m_bAscending;

		/// <summary>
		/// Index of the last clicked column; -1 means none yet, so the first click on any column
		/// sorts ascending.
		/// </summary>
		private int m_iLastColumnClicked;
		private VirtualListView listView1;
		private ColumnHeader columnHeader1;

		/// <summary>
		/// Resolved against the assembly's directory in Initialize.
		/// </summary>
		private const string PREFERENCE_FILE_NAME = "ManageOrder.xml";

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private Container components;
		#region Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public ShippingScheduleControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			m_iLastColumnClicked = -1;
			m_bAscending = false;
		}
		#endregion

		#region Dispose
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			m_oListViewItemList = null;

			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region InitializeComponent
		private void InitializeComponent()
		{
			this.listView1 = new VirtualListView();
			this.columnHeader1 = new ColumnHeader();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.listView1.Columns.AddRange(new ColumnHeader[] {
																   this.columnHeader1});
			this.listView1.Dock = DockStyle.Fill;
			this.listView1.FullRowSelect = true;
			this.listView1.Location = new Point(0, 0);
			this.listView1.MappingNames = null;
			this.listView1.Name = "listView1";
			this.listView1.Size = new Size(1016, 252);
			this.listView1.TabIndex = 0;
			this.listView1.UseCompatibleStateImageBehavior = false;
			this.listView1.View = System.Windows.Forms.View.Details;
			this.listView1.QueryItem += new VirtualListView.QueryItemHandler(this.listView1_QueryItem);
			this.listView1.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);
			// 
			// ShippingScheduleControl
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.listView1);
			this.Name = "ShippingScheduleControl";
			this.Size = new Size(1016, 252);
			this.ResumeLayout(false);
		}
		#endregion

		#region View
		/// <summary>
		/// Exposed
		/// </summary>
		public IView View
		{
			get
			{
				return m_oView;
			}
		}
		#endregion

		#region listView1_QueryItem
		/// <summary>
		/// Called by the virtual list for row idx. When the cache is null or empty, or that slot is
		/// null, a placeholder row prompting for search criteria is returned instead.
		/// </summary>
		private void listView1_QueryItem(int idx, out ListViewItem lvi)
		{
			if ((m_oListViewItemList != null) && (m_oListViewItemList.Length > 0)
				&& (m_oListViewItemList[idx] != null))
			{
				lvi = m_oListViewItemList[idx];
			}
			else
			{
				lvi = new ListViewItem("Enter search criteria to begin.");
			}
		}

		#endregion

		#region SelectedOrders
		/// <summary>
		/// Exposed
		/// </summary>
		public List<IViewTag> SelectedOrders
		{
			get
			{
				List<IViewTag> oItemList = new List<IViewTag>();

				// Result order follows SelectedIndices, and each row's Tag is cast to IViewTag.
				foreach (int iIndex in listView1.SelectedIndices)
					oItemList.Add((IViewTag)listView1.Items[iIndex].Tag);

				return oItemList;
			}
		}
		#endregion

		#region GetAllItems
		/// <summary>
		/// Exposed
		/// </summary>
		public List<IViewTag> GetAllItems
		{
			get
			{
				List<IViewTag> oItemList = new List<IViewTag>();

				// Walks every row the list reports, in display order.
				for (int iIndex = 0; iIndex < this.listView1.Items.Count; iIndex++)
				{
					ListViewItem lvi1 = this.listView1.Items[iIndex];
					oItemList.Add((IViewTag)lvi1.Tag);
				}

				return oItemList;
			}
		}
		#endregion

		#region SelectAllItems
		/// <summary>
		/// Exposed
		/// </summary>
		public void SelectAllItems()
		{
			for (int i = 0; i < this.listView1.Items.Count; i++)
				this.listView1.Items[i].Selected = true;

			return;
		}
		#endregion

		#region Initialize
		/// <summary>
		/// Both fields must be set before LoadPreferences, because SetViewByName reads the user
		/// from the application object and looks views up through the data access.
		/// </summary>
		public void Initialize(BaseDataAccess oIDataAccess, clsApplicationObject ClsAppObject)
		{
			m_oDataAccess = oIDataAccess;
			m_clsAppObject = ClsAppObject;

			string sAssemblyLocation = typeof(ShippingScheduleControl).Assembly.Location;
			m_sPreferenceFile = Path.Combine(Path.GetDirectoryName(sAssemblyLocation), PREFERENCE_FILE_NAME);

			LoadPreferences();

			listView1.BeginUpdate();

			listView1.Columns.Clear();
			// m_oView has been set by LoadPreferences at this point, so the columns come from the
			// loaded or default view.
			listView1.Columns.AddRange(m_oView.GetColumnHeaders());

			listView1.EndUpdate();

			Refresh();
		}

		#endregion

		#region FillData
		/// <summary>
		/// Replaces the current view, rebuilds the columns and the row cache, and tells the virtual
		/// list how many rows it may request.
		/// </summary>
		public void FillData(IView oIView, bool ApplyFilter)
		{
			m_oView = oIView;

			listView1.BeginUpdate();

			listView1.Columns.Clear();
			listView1.Columns.AddRange(m_oView.GetColumnHeaders());

			listView1.Items.Clear();

			m_oListViewItemList = m_oView.GenerateToListViewItemCollection(ApplyFilter, -1);
			listView1.SetItemCount(m_oListViewItemList.Length);			

			listView1.EndUpdate();

			Refresh();
		}

		public void FillData(IView oIView)
		{
			FillData(oIView, false);
		}
		#endregion

		#region SearchFilter
		/// <summary>
		/// Button returns 1 when the dialog ends with OK and 0 otherwise. Without an active search
		/// filter, sort and filter columns are cleared so the dialog starts empty.
		/// </summary>
		private void SearchFilter(IView oIView, ref byte Button)
		{
			if (oIView.SearchFilter == false)
			{
				oIView.ClearSortColumns();
				oIView.ClearFilterColumns();
			}

			FormSetupViewFilter FrmSetupViewFilter = new FormSetupViewFilter(oIView, m_oDataAccess);
			FrmSetupViewFilter.Text = "Apply Filter - " + oIView.Name;
			FrmSetupViewFilter.ShowDialog(this);

			Button = 0;

			if (FrmSetupViewFilter.DialogResult == DialogResult.OK)
			{
				oIView = FrmSetupViewFilter.oView;
				oIView.SearchFilter = false;

				// The search flag becomes true as soon as any field carries at least one filter.
				for (int i = 0; i < oIView.Fields.Count; i++)
				{
					if (oIView.Fields[i].Filters.Count > 0)
					{
						oIView.SearchFilter = true;
						break;
					}
				}

				Button = 1;
			}

			FrmSetupViewFilter.Close();
			FrmSetupViewFilter.Dispose();
			FrmSetupViewFilter = null;
		}
		#endregion

		#region ApplyFilterFillData
		/// <summary>
		/// Exposed:  Invoked from SearchOrders
		/// </summary>
		/// <param name="bApplyFilterChecked"></param>
		/// <returns></returns>
		public bool ApplyFilterFillData(bool bApplyFilterChecked)
		{
			// Returns whether a search filter is active after the dialog; false when nothing was
			// refilled.
			bool SearchCriteria = false;

			// The clone is taken only when the filter box was not already checked, so an earlier
			// snapshot is kept across repeated searches.
			if (bApplyFilterChecked == false)
			{
				//clone view in case search is cancelled
				m_oDataAccess.CloneViewNotSame(m_oView, ref m_oViewClone);
			}
			
			string sLoadSearchFilter = m_oDataAccess.LoadSearchFilter(m_oView.ID, CurrentTab.SHIPPING);

			IView oView = null;
			m_oDataAccess.CreateNewView(ref m_oView, ref oView, sLoadSearchFilter);

			byte Button = 0;//OK = 1, Cancel = 0
			SearchFilter(m_oView, ref Button);

			// Skipping is turned off only when a stored filter exists and the dialog was
			// cancelled. For example, a stored filter plus Cancel leaves the list as it is and
			// returns false, while an empty stored filter plus Cancel still goes on to restore the
			// clone.
			bool bSkipSaveLoadFilter = true;

			if ((sLoadSearchFilter != String.Empty) && (Button == 0))
				bSkipSaveLoadFilter = false;

			if (bSkipSaveLoadFilter)
			{
				SearchCriteria = m_oView.SearchFilter;

				// With a filter active, filtered rows are shown and the view's serialization is
				// saved; otherwise the clone's serialization is reloaded and the saved filter is
				// cleared.
				if (m_oView.SearchFilter)
				{
					string sOldSerialization = m_oView.GetSerialization(false);
					FillData(m_oView, true);
					m_oDataAccess.SaveSearchFilter(sOldSerialization, m_oView.ID, false, CurrentTab.SHIPPING);
				}
				else
				{
					//no search was applied so set view back to what it was
					string sOldSerialization = m_oViewClone.GetSerialization();
					m_oView.LoadSerialization(sOldSerialization);
					FillData(m_oView);
					m_oDataAccess.SaveSearchFilter(String.Empty, m_oView.ID, true, CurrentTab.SHIPPING);
				}
			}

			return SearchCriteria;
		}
		#endregion

		#region SavePreferences
		/// <summary>
		/// Recreates the preference file holding only the current view's id and name, then marks it
		/// hidden; any error is only written to the console.
		/// </summary>
		private void SavePreferences()
		{
			try
			{
				if (File.Exists(m_sPreferenceFile))
					File.Delete(m_sPreferenceFile);

				// UTF8Encoding(false) writes the file without a byte-order mark.
				XmlTextWriter oXmlTextWriter = new XmlTextWriter(m_sPreferenceFile, new UTF8Encoding(false));
				oXmlTextWriter.Formatting = Formatting.Indented;

				oXmlTextWriter.WriteStartDocument();

				oXmlTextWriter.WriteStartElement("ManageOrderPreferences");

				oXmlTextWriter.WriteStartElement("view");
				oXmlTextWriter.WriteElementString("id", m_oView.ID.ToString());
				oXmlTextWriter.WriteElementString("name", m_oView.Name);
				oXmlTextWriter.WriteEndElement();

				oXmlTextWriter.WriteEndElement();

				oXmlTextWriter.WriteEndDocument();

				oXmlTextWriter.Close();

				File.SetAttributes(m_sPreferenceFile, FileAttributes.Hidden);
			}
			catch (Exception oException)
			{
				Console.WriteLine(oException.Message);
			}
		}
		#endregion

		#region ViewUpdate
		/// <summary>
		/// Drops any control-side sorter and clears the view's sort columns by passing an empty
		/// list.
		/// </summary>
		public void ViewUpdate()
		{
			listView1.ListViewItemSorter = null;
			ViewUpdate(new ArrayList());
		}

		public void ViewUpdate(ArrayList sortColumns)
		{
			m_oView.ClearSortColumns();
			m_oView.AddSortColumns(sortColumns);

			FillData(m_oView);

			// Raised directly, so a handler has to be attached before any refresh runs.
			RefreshStatusTab();

			SavePreferences();

		}

		/// <summary>
		/// Starts from the default view and replaces it only with a stored view that exists, is a
		/// scheduler view, and passes the security check for orders' data.
		/// </summary>
		private void SetViewByName(string ViewName)
		{
			m_oView = WorkOrderView.GenerateDefaultViewManageOrders();

			if (ViewName != "Default")
			{
				bool bCanViewPrivateViews = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPDoNotExcludeDataViews");

				IView oView = m_oDataAccess.GetViewByName(ViewName);

				if ((oView != null))
				{
					// A stored view is kept only if it is a scheduler view, and then dropped again when
					// the user lacks the security right and the view is of orders' data.
					if ((oView.ViewType != ViewTypes.SchedulerView) ||
						(!bCanViewPrivateViews && oView.DataType == ViewDataType.Orders))
					{
						oView = null;
					}
				}

				if (oView != null)
				{
					m_oView = oView;
				}
			}
		}

		private void LoadDefaultPreferences()
		{
			m_oView = WorkOrderView.GenerateDefaultViewManageOrders();
		}
		#endregion

		#region LoadPreferences
		/// <summary>
		/// A missing file gives the default view, and any read or parse error falls back to it too;
		/// only the stored name is used for the lookup.
		/// </summary>
		private void LoadPreferences()
		{
			if (!File.Exists(m_sPreferenceFile))
			{
				LoadDefaultPreferences();
			}
			else
			{
				try
				{
					XmlTextReader oXmlTextReader
						= new XmlTextReader(m_sPreferenceFile);
					// With no resolver, external resources referenced by the file are not loaded.
					oXmlTextReader.XmlResolver = null;

					XmlDocument oXmlDocument = new XmlDocument();
					oXmlDocument.Load(oXmlTextReader);

					XmlNode ndView = oXmlDocument.DocumentElement.SelectSingleNode("view");

					string sViewID = string.Empty;
					string sViewName = string.Empty;

					if (ndView != null)
					{
						sViewID = ndView.SelectSingleNode("id").InnerText;
						sViewName = ndView.SelectSingleNode("name").InnerText;

						SetViewByName(sViewName);
					}

					oXmlTextReader.Close();
				}
				catch (Exception oException)
				{
					Console.WriteLine(oException.Message);

					LoadDefaultPreferences();
				}
			}
			// Runs after every branch, so the list is filled and the preference file rewritten on
			// each load.
			ViewUpdate();
		}
		#endregion

		#region FillData_Click
		/// <summary>
		/// Clicking the same column toggles direction, and a new column starts ascending. For
		/// example, clicks on column 2, then 2, then 3 give ascending, descending, ascending.
		/// </summary>
		private void listView1_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			ArrayList oSortList = new ArrayList();

			if (m_iLastColumnClicked == e.Column)
				m_bAscending = !m_bAscending;
			else
				m_bAscending = true;

			m_iLastColumnClicked = e.Column;

			SortOrder oSortOrder = SortOrder.Ascending;

			if (!m_bAscending)
				oSortOrder = SortOrder.Descending;
			else
				oSortOrder = SortOrder.Ascending;

			// Without a search filter, the sort is pushed into the view and the list refilled;
			// with one, only the rows already in the control are re-sorted, so the filtered set is
			// kept.
			if (m_oView.SearchFilter == false)
			{
				m_oView.ClearSortColumns();

				IComparer comparer = m_oView.GetFieldIComparer(e.Column, m_bAscending);

				oSortList.Add(comparer);

				ViewUpdate(oSortList);
			}
			else
			{
				listView1.ListViewItemSorter = new ListViewItemComparer(m_iLastColumnClicked, oSortOrder);
				listView1.Sort();
			}
		}
		#endregion
	}
}
