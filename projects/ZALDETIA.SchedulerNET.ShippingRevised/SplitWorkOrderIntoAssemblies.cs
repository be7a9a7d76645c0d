/*
 * A dialog that lets the user choose, for each assembly sequence of some work orders, which open
 * shipment it goes to, and then sends that split to the database. Initialize must run before the
 * form is shown: it loads open shipments, picks a default shipment and fills the work order list.
 * Selecting a work order loads its assemblies once and shows them as a tree. Grid edits are copied
 * onto the AssemblySequence objects and down to child rows. Split checks every work order, sends
 * comma-separated sequence and shipment ID lists in chunks under one session GUID, then asks one
 * stored procedure to apply that session.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Collections.Generic;

using TenTec.Windows.iGridLib;

using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	/// <summary>
	/// Summary description for SplitWorkOrderIntoAssemblies.
	/// </summary>
	public class SplitWorkOrderIntoAssemblies : System.Windows.Forms.Form
	{
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		/// <summary>
		/// The constructor sets this as the help namespace and HELP_FILE_TOPIC as the topic
		/// keyword, so the form's help opens that page.
		/// </summary>
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Shipping_Module/Split_Work_Order_to_Shipment_Form.htm";
		/// <summary>
		/// Holds the work orders passed to Initialize; it is only read there, and later code works
		/// from the list view items' tags.
		/// </summary>
		private WorkOrderList m_alWorkOrders;
		/// <summary>
		/// Fallback target shipment: either the shipment passed to Initialize, or a stub carrying
		/// only an ID taken from the combo. It stays null when neither is available, and then no
		/// default target is applied in PopulateAssemblies or btnSplit_Click.
		/// </summary>
		private Shipment m_oDefaultShipment;
		private SchedulerConfiguration m_oSchedConfig;
		/// <summary>
		/// Set while tsbtnChangeShipment_Click or grdAssemblies_AfterCommitEdit writes to the grid,
		/// so either handler returns at once if it is entered again during that time.
		/// </summary>
		private bool m_bLoading;

		/// <summary>
		/// Property to access the data access layer from another form
		/// </summary>
		private BaseDataAccess m_oDataAccess;
		/// <summary>
		/// Write-only; it must be set before Split is pressed, because btnSplit_Click writes
		/// history through it for every work order that is not NotPlanned.
		/// </summary>
		public BaseDataAccess oDataAccess
		{
			set { m_oDataAccess = value; }
		}

		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.GroupBox grpWorkOrders;
		private System.Windows.Forms.ListView lvWorkOrders;
		private System.Windows.Forms.GroupBox grpAssemblies;
		private System.Windows.Forms.Button btnSplit;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private iGCellStyle iGrid1DefaultCellStyle;
		private iGColHdrStyle iGrid1DefaultColHdrStyle;
		private iGCellStyle iGrid1RowTextColCellStyle;
		private ToolStrip tsAssemblies;
		private ToolStripComboBox tscboShipment;
		private ToolStripButton tsbtnChangeShipment;
		private iGrid grdAssemblies;
		private iGCellStyle iGrid1Col0CellStyle;
		private iGColHdrStyle iGrid1Col0ColHdrStyle;
		private iGCellStyle iGrid1Col1CellStyle;
		private iGColHdrStyle iGrid1Col1ColHdrStyle;
		private iGCellStyle iGrid1Col2CellStyle;
		private iGColHdrStyle iGrid1Col2ColHdrStyle;
		private iGCellStyle iGrid1Col3CellStyle;
		private iGColHdrStyle iGrid1Col3ColHdrStyle;
		private iGCellStyle iGrid1Col4CellStyle;
		private iGColHdrStyle iGrid1Col4ColHdrStyle;
		private iGCellStyle iGrid1Col5CellStyle;
		private iGColHdrStyle iGrid1Col5ColHdrStyle;
		private ToolStripButton btnExpand;
		private ToolStripButton btnCollapse;
		private iGDropDownList ddlShipments;

		#region Constructor / Destructor / Dispose
		public SplitWorkOrderIntoAssemblies()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			hpHelpProvider = new HelpProvider();
			HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
		}

		protected override void Dispose( bool disposing )
		{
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

		#region Initialization
		/// <summary>
		/// m_oSchedConfig must be stored before LoadOpenShipments, which reads its connection
		/// string. On the first call m_oDefaultShipment is still null, so LoadOpenShipments does
		/// not preselect a shipment. The combo's own selection then feeds the fallback default
		/// below.
		/// </summary>
		public void Initialize(SchedulerConfiguration schedConfig, WorkOrderList alWorkOrders, Shipment oDefShipment)
		{
			grdAssemblies.BackColorEvenRows = schedConfig.AlternateRowColor;
			m_alWorkOrders = alWorkOrders;
			m_oSchedConfig = schedConfig;
			LoadOpenShipments();
			// A cancelled shipment is never used as the default; the first fallback is the combo's
			// current value, and if the combo is empty the field keeps its earlier value.
			if (oDefShipment != null && oDefShipment.Status != ShipmentStatus.Cancelled)
			{
				m_oDefaultShipment = oDefShipment;
			}
			else if (tscboShipment.ComboBox.Items.Count > 0)
			{
				// This stub has only its ID set, so later code may only read ID from the default
				// shipment.
				m_oDefaultShipment = new Shipment();
				m_oDefaultShipment.ID = (int)tscboShipment.ComboBox.SelectedValue;
			}
			lvWorkOrders.BeginUpdate();
			// Clearing also removes the two placeholder items that InitializeComponent puts in the
			// list.
			lvWorkOrders.Items.Clear();
			foreach (WorkOrder oWO in m_alWorkOrders)
			{
				// Split work orders are listed as passed in. An unsplit one with a line item is
				// replaced by the work orders the database returns for that line item, and one
				// with neither is not listed.
				if (oWO.SplitFlag)
				{
					ListViewItem lvi = lvWorkOrders.Items.Add(oWO.WorkOrderNumber);
					lvi.Tag = oWO;
				}
				else if (oWO.LineItemID != Guid.Empty)
				{
					AddUnsplitOrders(oWO.LineItemID);
				}
			}
			lvWorkOrders.EndUpdate();
			// Selecting the first entry lets lvWorkOrders_SelectedIndexChanged load and show its
			// assemblies.
			if (lvWorkOrders.Items != null && lvWorkOrders.Items.Count > 0)
			{
				lvWorkOrders.Items[0].Selected = true;
			}

		}

		/// <summary>
		/// Appends one list entry per row returned for the line item. Each WorkOrder carries only
		/// its ID and number; a NULL column leaves that property at its default. Any error is shown
		/// in the error dialog and swallowed, and the entries added before it stay in the list.
		/// </summary>
		private void AddUnsplitOrders(Guid lineItemID)
		{
			SqlConnection connection = null;
			SqlDataReader reader = null;
			try
			{
				connection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				connection.Open();
				SqlCommand cmd = new SqlCommand("GetWorkOrdersForUnsplitOrder", connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				cmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
				cmd.Parameters["@LineItemID"].Value = lineItemID;
				reader = cmd.ExecuteReader();
				while (reader.Read())
				{
					WorkOrder oWO = new WorkOrder();
					if (reader["WorkOrderID"] != DBNull.Value)
					{
						oWO.WorkOrderID = Convert.ToInt32(reader["WorkOrderID"]);
					}
					if (reader["WorkOrderNumber"] != DBNull.Value)
					{
						oWO.WorkOrderNumber = reader["WorkOrderNumber"].ToString();
					}
					ListViewItem lvi = lvWorkOrders.Items.Add(oWO.WorkOrderNumber);
					lvi.Tag = oWO;
				}
			}
			catch (Exception ex)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				// The reader is closed before its connection, and each is closed only if still
				// open, so the finally block holds whether the failure came before or after they
				// were opened.
				if (reader != null && (!(reader.IsClosed)))
				{
					reader.Close();
					reader = null;
				}
				if ((connection != null) && (connection.State != ConnectionState.Closed))
				{
					connection.Close();
					connection = null;
				}
			}
		}

		/// <summary>
		/// Fills both shipment pickers from one query. The grid drop-down gets the table, and the
		/// toolbar combo is bound to a copy. On error both stay empty, so Initialize finds no items
		/// and takes no fallback default.
		/// </summary>
		private void LoadOpenShipments()
		{
			SqlConnection connection = null;
			try
			{
				connection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				connection.Open();
				SqlCommand cmd = new SqlCommand("GetOpenShipments", connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				SqlDataAdapter adapter = new SqlDataAdapter(cmd);
				DataTable ShipmentsTable = new DataTable();
				adapter.Fill(ShipmentsTable);
				ddlShipments.FillWithData(ShipmentsTable, "ShipmentID", "ShipmentName");
				tscboShipment.ComboBox.DataSource = ShipmentsTable.Copy();
				tscboShipment.ComboBox.DisplayMember = "ShipmentName";
				tscboShipment.ComboBox.ValueMember = "ShipmentID";
				if (m_oDefaultShipment != null)
				{
					tscboShipment.ComboBox.SelectedValue = m_oDefaultShipment.ID;
				}
			}
			catch (Exception ex)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if ((connection != null) && (connection.State != ConnectionState.Closed))
				{
					connection.Close();
					connection = null;
				}
			}
		}
		#endregion

		#region Event Handlers
		/// <summary>
		/// MultiSelect is off, so this acts only when exactly one item is selected; deselection
		/// events (count 0) do nothing. Assemblies are fetched only while the work order has none,
		/// so checkbox and shipment edits kept on its AssemblySequence objects survive switching
		/// between work orders.
		/// </summary>
		private void lvWorkOrders_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lvWorkOrders.SelectedItems != null && lvWorkOrders.SelectedItems.Count == 1)
			{
				WorkOrder oWO = (WorkOrder)lvWorkOrders.SelectedItems[0].Tag;
				if (oWO.Assemblies == null || oWO.Assemblies.Count == 0)
				{
					List<AssemblySequence> ASs = GetAssemblyInformation(oWO.WorkOrderID);
					oWO.Assemblies = new ArrayList(ASs);
				}
				PopulateAssemblies(oWO);
			}
		}

		/// <summary>
		/// Builds three parallel comma lists, where the n-th entries of each belong to one
		/// sequence: sequence ID, target shipment and current shipment (0 when unplanned).
		/// </summary>
		private void btnSplit_Click(object sender, System.EventArgs e)
		{
			StringBuilder sbAssemblySequenceIDs = new StringBuilder();
			StringBuilder sbAddToShipmentIDs = new StringBuilder();
			StringBuilder sbCurrentShipmentIDs = new StringBuilder();
			// Every sequence being split needs a target shipment. This is checked before anything
			// is written, so a refused split leaves no history or working-table rows behind.
			foreach (ListViewItem lvCheck in lvWorkOrders.Items)
			{
				WorkOrder oCheckWO = (WorkOrder)lvCheck.Tag;
				if (oCheckWO.Assemblies != null && oCheckWO.Assemblies.Cast<AssemblySequence>().Any(a => a.AddToNewShipment && a.AddToNewShipmentID == 0))
				{
					MessageBox.Show("Please specify a shipment for every assembly sequence that is being split.", "Split Assemblies", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
			}
			// One session GUID ties every chunk sent to the working table to the single
			// SplitAssemblies call at the end.
			Guid gSessionID = Guid.NewGuid();
			foreach (ListViewItem lv in lvWorkOrders.Items)
			{
				WorkOrder oWO = (WorkOrder)lv.Tag;
				// Used only in the history text. It starts at the default shipment ID (0 if none),
				// and each checked sequence overwrites it, so it ends as the target of the last
				// checked sequence in this work order.
				int ShipmentID = m_oDefaultShipment != null ? m_oDefaultShipment.ID : 0;
				// Work orders the user has opened use the checkboxes. Work orders never opened are
				// loaded now and all their qualifying sequences go to the default shipment.
				if (oWO.Assemblies != null && oWO.Assemblies.Count > 0)
				{
					foreach (AssemblySequence oAS in oWO.Assemblies)
					{
						if (oAS.AddToNewShipment)
						{
							if (sbAssemblySequenceIDs.Length > 0) sbAssemblySequenceIDs.Append(",");
							sbAssemblySequenceIDs.Append(oAS.AssemblySequenceID);
							if (sbAddToShipmentIDs.Length > 0) sbAddToShipmentIDs.Append(",");
							sbAddToShipmentIDs.Append(oAS.AddToNewShipmentID);
							ShipmentID = oAS.AddToNewShipmentID;
							if (sbCurrentShipmentIDs.Length > 0) sbCurrentShipmentIDs.Append(",");
							sbCurrentShipmentIDs.Append(oAS.CurrentShipmentID);		// this will include both 0-for unplanned
                                                                                    //   and original shipments
							//  since string fields can hold 4000 characters then take it in chunks of about 4000
							//  then run the stiore procedures
							if (sbAssemblySequenceIDs.Length > 4000)
							{
								// Only the ID list's length is tested, but all three lists are
								// flushed and restarted together so their positions stay aligned.
								// For example, with five-digit IDs each entry adds six characters,
								// so a flush happens after about 667 sequences.
								AddSplitAssembliesToWorkingTable(sbAssemblySequenceIDs.ToString(), sbAddToShipmentIDs.ToString(), sbCurrentShipmentIDs.ToString(), gSessionID);
								sbAssemblySequenceIDs = new StringBuilder();
								sbAddToShipmentIDs = new StringBuilder();
								sbCurrentShipmentIDs = new StringBuilder();
							}
						}
					}
				}
				else
				{
					List<AssemblySequence> ASS = GetAssemblyInformation(oWO.WorkOrderID);
					oWO.Assemblies = new ArrayList(ASS);
					if (oWO.Assemblies != null)
					{
						foreach (AssemblySequence oAS in oWO.Assemblies)
						{
							// && binds tighter than ||, so both halves need a default shipment.
							// With default ID 7, sequences currently on 0 or 7 are included and
							// one on shipment 5 is skipped. With no default, nothing from this
							// work order is sent.
							if (oAS.CurrentShipmentID == 0 && m_oDefaultShipment != null || m_oDefaultShipment != null && oAS.CurrentShipmentID == m_oDefaultShipment.ID)
							{
								if (sbAssemblySequenceIDs.Length > 0) sbAssemblySequenceIDs.Append(",");
								sbAssemblySequenceIDs.Append(oAS.AssemblySequenceID);
								if (sbAddToShipmentIDs.Length > 0) sbAddToShipmentIDs.Append(",");
								sbAddToShipmentIDs.Append(m_oDefaultShipment.ID);
								if (sbCurrentShipmentIDs.Length > 0) sbCurrentShipmentIDs.Append(",");
								sbCurrentShipmentIDs.Append(oAS.CurrentShipmentID);
								//  since string fields can hold 4000 characters then take it in chunks of about 4000
								//  then run the stiore procedures
								if (sbAssemblySequenceIDs.Length > 4000)
								{
									AddSplitAssembliesToWorkingTable(sbAssemblySequenceIDs.ToString(), sbAddToShipmentIDs.ToString(), sbCurrentShipmentIDs.ToString(), gSessionID);
									sbAssemblySequenceIDs = new StringBuilder();
									sbAddToShipmentIDs = new StringBuilder();
									sbCurrentShipmentIDs = new StringBuilder();
								}
							}
						}
					}
				}
				// add a history
				if (oWO.CurrentScheduledStatus != ScheduledStatus.NotPlanned)
				{
					// History is written per work order on its own connection, before
					// SplitAssemblies runs, so it is recorded even if that later call reports an
					// error.
					using (SqlConnection Conn = new SqlConnection(m_oSchedConfig.FENMEROConnectionString))
					{
						Conn.Open();
						m_oDataAccess.AddWorkOrdersHistory(oWO.WorkOrderID, "Plan Work Order", "Work order has been planned for shipment #" + ShipmentID.ToString() + ".", Conn, false);
					}
				}
			}
			//  if the string is not empty then do one last call
			if (sbAssemblySequenceIDs.Length > 0)
			{
				// Sends whatever is left after the last full chunk; with nothing checked, no
				// working-table call is made at all.
				AddSplitAssembliesToWorkingTable(sbAssemblySequenceIDs.ToString(), sbAddToShipmentIDs.ToString(), sbCurrentShipmentIDs.ToString(), gSessionID);
				sbAssemblySequenceIDs = new StringBuilder();
				sbAddToShipmentIDs = new StringBuilder();
			}
			// DialogResult becomes OK in every case, because the database helpers show their own
			// errors in a dialog and do not rethrow.
			SplitAssemblies(gSessionID);
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Stores one chunk of the split under the session ID; nothing is applied until
		/// SplitAssemblies is called with the same ID. Errors are shown and swallowed, so the
		/// caller goes on with the next chunk.
		/// </summary>
		private void AddSplitAssembliesToWorkingTable(string sAssSeqIDs, string sShipmentIDs, string OldShipmentIDs, Guid gSessionID)
		{
			SqlConnection connection = null;
			try
			{
				connection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				connection.Open();
				SqlCommand cmd = new SqlCommand("AddSplitAssembliesToWorkingTable", connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				cmd.Parameters.Add("@AssemblySequenceIDs", SqlDbType.VarChar);
				cmd.Parameters["@AssemblySequenceIDs"].Value = sAssSeqIDs;
				cmd.Parameters.Add("@ShipmentIDs", SqlDbType.VarChar);
				cmd.Parameters["@ShipmentIDs"].Value = sShipmentIDs;
				cmd.Parameters.Add("@OldShipmentIDs", SqlDbType.VarChar);
				cmd.Parameters["@OldShipmentIDs"].Value = OldShipmentIDs;
				cmd.Parameters.Add("@SessionID", SqlDbType.UniqueIdentifier);
				cmd.Parameters["@SessionID"].Value = gSessionID;
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if ((connection != null) && (connection.State != ConnectionState.Closed))
				{
					connection.Close();
					connection = null;
				}
			}
		}

		/// <summary>
		/// Applies every working-table row stored under the session ID in one stored procedure
		/// call.
		/// </summary>
		private void SplitAssemblies(Guid gSessionID)
		{
			SqlConnection connection = null;
			try
			{
				connection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				connection.Open();
				SqlCommand cmd = new SqlCommand("SplitAssemblies", connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				cmd.Parameters.Add("@SessionID", SqlDbType.UniqueIdentifier);
				cmd.Parameters["@SessionID"].Value = gSessionID;
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if ((connection != null) && (connection.State != ConnectionState.Closed))
				{
					connection.Close();
					connection = null;
				}
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// The designer also gives this button DialogResult.Cancel, so the dialog closes either
			// way.
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Copies the combo's selected shipment into the shipment cell and the object of each row
		/// that is checked, or that has no check cell. It sets only AddToNewShipmentID; whether a
		/// row is split still depends on its checkbox.
		/// </summary>
		private void tsbtnChangeShipment_Click(object sender, EventArgs e)
		{
			if (!m_bLoading)
			{
				m_bLoading = true;
				if (tscboShipment.SelectedIndex > -1)
				{
					for (int i = 0; i < grdAssemblies.Rows.Count; i++)
					{
						int RowIndex = grdAssemblies.Rows[i].Index;
						iGRow row = grdAssemblies.Rows[RowIndex];
						if (row == null || row.Cells["colChecked"] == null || (row.Cells["colChecked"].Value != null && (bool)row.Cells["colChecked"].Value))
						{
							row.Cells["colAddToShipment"].Value = tscboShipment.ComboBox.SelectedValue;
							AssemblySequence oAS = row.Tag as AssemblySequence;
							if (oAS != null)
							{
								oAS.AddToNewShipmentID = (int)tscboShipment.ComboBox.SelectedValue;
							}
						}
					}
				}
				m_bLoading = false;
			}
		}

		/// <summary>
		/// Copies the edited value onto the row's AssemblySequence and down its subtree. The
		/// subtree is the run of rows after it with a deeper Level. Example: editing a level-1 row
		/// at index 3 also updates index 4 (level 2) and index 5 (level 3), and stops at index 6 if
		/// that row is level 1.
		/// </summary>
		private void grdAssemblies_AfterCommitEdit(object sender, iGAfterCommitEditEventArgs e)
		{
			if (!m_bLoading)
			{
				m_bLoading = true;
				AssemblySequence asAssem = grdAssemblies.Rows[e.RowIndex].Tag as AssemblySequence;
				if (asAssem != null)
				{
					int? iShipmentID = null;
					if (e.ColIndex == grdAssemblies.Cols["colAddToShipment"].Index)
					{
						if (grdAssemblies.Rows[e.RowIndex].Cells[e.ColIndex].Value != null)
						{
							iShipmentID = (int)grdAssemblies.Rows[e.RowIndex].Cells[e.ColIndex].Value;
						}
						// A cleared cell becomes 0, which btnSplit_Click rejects for any sequence
						// that is checked.
						asAssem.AddToNewShipmentID = iShipmentID ?? 0;

						int CurLevel = grdAssemblies.Rows[e.RowIndex].Level;
						for (int i = e.RowIndex + 1; i < grdAssemblies.Rows.Count && grdAssemblies.Rows[i].Level > CurLevel; i++)
						{
							grdAssemblies.Rows[i].Cells[e.ColIndex].Value = iShipmentID;
							asAssem = grdAssemblies.Rows[i].Tag as AssemblySequence;
							if (asAssem != null)
							{
								asAssem.AddToNewShipmentID = iShipmentID ?? 0;
							}
						}
					}
					else if (e.ColIndex == grdAssemblies.Cols["colChecked"].Index)
					{
						// Checking copies the parent's shipment to its descendants only if the
						// parent has one; unchecking leaves the descendants' shipments as they
						// were.
						bool bChecked = (bool)grdAssemblies.Rows[e.RowIndex].Cells[e.ColIndex].Value;
						asAssem = grdAssemblies.Rows[e.RowIndex].Tag as AssemblySequence;
						// This dereferences without a null check; the outer asAssem check on the
						// same row's Tag is what covers it.
						asAssem.AddToNewShipment = bChecked;
						iShipmentID = null;
						string sShipment = null;
						if (grdAssemblies.Rows[e.RowIndex].Cells["colAddToShipment"].Value != null)
						{
							iShipmentID = (int)grdAssemblies.Rows[e.RowIndex].Cells["colAddToShipment"].Value;
							sShipment = iShipmentID.Value.ToString();
						}
						int CurLevel = grdAssemblies.Rows[e.RowIndex].Level;
						for (int i = e.RowIndex + 1; i < grdAssemblies.Rows.Count && grdAssemblies.Rows[i].Level > CurLevel; i++)
						{
							grdAssemblies.Rows[i].Cells[e.ColIndex].Value = bChecked;
							if (bChecked && iShipmentID.HasValue)
							{
								grdAssemblies.Rows[i].Cells["colAddToShipment"].Value = iShipmentID;
							}
							asAssem = grdAssemblies.Rows[i].Tag as AssemblySequence;
							if (asAssem != null)
							{
								asAssem.AddToNewShipment = bChecked;
								if (bChecked && sShipment != null)
								{
									asAssem.AddToNewShipmentID = iShipmentID.Value;
								}
							}
						}
					}
				}
				m_bLoading = false;
			}			
		}

		private void btnExpand_Click(object sender, EventArgs e)
		{
			// Applies to every row, so the whole tree opens or closes at once.
			foreach (iGRow row in grdAssemblies.Rows)
			{
				row.Expanded = true;
			}
		}

		private void btnCollapse_Click(object sender, EventArgs e)
		{
			foreach (iGRow row in grdAssemblies.Rows)
			{
				row.Expanded = false;
			}
		}
		#endregion

		#region Helper Methods
		/// <summary>
		/// Draws the assemblies as a tree ordered by SequenceNumber. A row's level comes from its
		/// ParentAssemblyID compared with the previous row's AssemblyID and with a stack of
		/// ancestor IDs. Writing the default shipment into any sequence that has no target also
		/// updates the object that btnSplit_Click reads later.
		/// </summary>
		private void PopulateAssemblies(WorkOrder oWO)
		{
			grdAssemblies.Rows.Clear();
			if (oWO.Assemblies.Count > 0)
			{
				Stack<int> parentIDs = new Stack<int>();
				int level = 0;
				int lastParentID = 0;
				foreach (AssemblySequence oAS in oWO.Assemblies.Cast<AssemblySequence>().OrderBy(m => m.SequenceNumber))
				{
					iGRow oRow = grdAssemblies.Rows.Add();
					oRow.TreeButton = iGTreeButtonState.Visible;
					oRow.Tag = oAS;
					oRow.Key = oAS.AssemblyID.ToString();
					oRow.Cells["colSequenceNumber"].Value = oAS.SequenceNumber;
					oRow.Cells["colName"].Value = oAS.AssemblyName;
					oRow.Cells["colStatus"].Value = oAS.Status.ToString();
					if (!String.IsNullOrEmpty(oAS.CurrentShipmentNumber))
					{
						oRow.Cells["colCurrentShipment"].Value = oAS.CurrentShipmentNumber + " - " + oAS.CurrentShipmentName;
					}
					if (oAS.AddToNewShipmentID == 0 && m_oDefaultShipment != null)
					{
						oRow.Cells["colAddToShipment"].Value = Convert.ToInt32(m_oDefaultShipment.ID);
						oAS.AddToNewShipmentID = m_oDefaultShipment.ID;
					}
					else if (oAS.AddToNewShipmentID != 0)
					{
						oRow.Cells["colAddToShipment"].Value = Convert.ToInt32(oAS.AddToNewShipmentID);
					}
					// Only unplanned sequences start ticked; GetAssemblyInformation sets
					// AddToNewShipment when the shipment column is NULL.
					if (oAS.CurrentShipmentID == 0 && oAS.AddToNewShipment)
					{
						oRow.Cells["colChecked"].Value = true;
					}
					
					// Trace: A (root) gets level 0. B (parent A) follows A, so it gets level 1 and
					// A is pushed. C (parent A) matches the stack top, so it gets level 1. D
					// (parent C) follows C, so it gets level 2 and C is pushed. E (parent A) goes
					// to the search below, pops C, finds A and gets level 1.
					if (oAS.ParentAssemblyID == 0)
					{
						level = 0;
						oRow.Level = level;
						parentIDs.Clear();
					}
					else if (lastParentID == oAS.ParentAssemblyID)
					{
						oRow.Level = ++level;
						parentIDs.Push(oAS.ParentAssemblyID);
					}
					else if (parentIDs.Count > 0 && oAS.ParentAssemblyID == parentIDs.Peek())
					{
						oRow.Level = level;
					}
					else
					{
						// Make a copy to restore parent stack if move is canceled or if there is no parent
						Stack<int> parentIDsClone = new Stack<int>(parentIDs);
						bool found = false;
						while (parentIDs.Count > 0)
						{
							if (level > 0) level--;
							parentIDs.Pop();
							if (parentIDs.Count > 0 && oAS.ParentAssemblyID == parentIDs.Peek())
							{
								oRow.Level = level;
								found = true;
								break;
							}
						}
						if (!found)
						{
							// exhausted the list of parent assemblies without a match, restore the parent stack in case it was changed
							// check if row already exists, then move after, if not then could be someone that is earlier in the list than the parent
							// so add it now, will get moved later when the parent is encountered. Row was inserted without a level in Add
							parentIDs = parentIDsClone;
							// If the parent is already drawn, the row moves to just after the
							// parent's last descendant. If that run reaches the end of the grid,
							// the row is already there and is not moved. If the parent is not
							// drawn, the row keeps the level it got from Add.
							if (grdAssemblies.Rows.KeyExists(oAS.ParentAssemblyID.ToString()))
							{
								iGRow parent = grdAssemblies.Rows[oAS.ParentAssemblyID.ToString()];
								oRow.Level = parent.Level + 1;
								found = true;
								int ix = parent.Index + 1;
								while (grdAssemblies.Rows[ix].Level > parent.Level)
								{
									ix++;
									if (ix > grdAssemblies.Rows.Count - 1)
									{
										found = false;
										break;
									}
								}
								if (found)
								{
									oRow.Move(ix);
								}
							}
						}
					}
					// The previous row gets an expanded tree button when this row sits deeper,
					// marking it as a parent.
					if (oRow.Index > 0 && grdAssemblies.Rows[oRow.Index - 1].Level < oRow.Level)
					{
						grdAssemblies.Rows[oRow.Index - 1].TreeButton = iGTreeButtonState.Expanded;
					}
					// The next row compares its ParentAssemblyID with this value to detect that it
					// is a direct child.
					lastParentID = oAS.AssemblyID;
				}
				// Columns are resized only after all rows exist, so widths fit the full content.
				grdAssemblies.Cols.AutoWidth();
			}
		}

		/// <summary>
		/// Reads one AssemblySequence per row for the work order. NULL columns leave defaults. A
		/// NULL shipment leaves CurrentShipmentID at 0 and marks the sequence for adding, which is
		/// what makes it pre-ticked and included by btnSplit_Click. On error the rows read so far
		/// are returned.
		/// </summary>
		private List<AssemblySequence> GetAssemblyInformation(int workOrderID)
		{
			List<AssemblySequence> Assemblies = new List<AssemblySequence>();
			AssemblySequence AS = new AssemblySequence();
			SqlConnection connection = null;
			SqlDataReader reader = null;
			try
			{
				connection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				connection.Open();
				SqlCommand cmd = new SqlCommand("GetAssemblyInfoForWorkOrderSplit", connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				cmd.Parameters.Add("@WorkOrderID", SqlDbType.Int);
				cmd.Parameters["@WorkOrderID"].Value = Convert.ToInt32(workOrderID);
				reader = cmd.ExecuteReader();
				while (reader.Read())
				{
					AS = new AssemblySequence();
					if (reader["AssemblyName"] != DBNull.Value)
					{
						AS.AssemblyName = reader["AssemblyName"].ToString();
					}
					if (reader["SequenceNumber"] != DBNull.Value)
					{
						AS.SequenceNumber = Convert.ToInt32(reader["SequenceNumber"]);
					}
					if (reader["Status"] != DBNull.Value)
					{
						AS.Status = (AssemblyStatus)Convert.ToInt32(reader["Status"]);
					}
					if (reader["AssemblySequenceID"] != DBNull.Value)
					{
						AS.AssemblySequenceID = Convert.ToInt32(reader["AssemblySequenceID"]);
					}
					if (reader["WorkOrderGroupID"] != DBNull.Value)
					{
						// A direct cast is used, so this column must hold a uniqueidentifier
						// whenever it is not NULL.
						AS.WorkOrderGroupID = (Guid)reader["WorkOrderGroupID"];
					}
					if (reader["ShipmentID"] != DBNull.Value)
					{
						AS.CurrentShipmentID = Convert.ToInt32(reader["ShipmentID"]);
					}
					else
					{
						AS.AddToNewShipment = true;
					}
					if (reader["ShipmentNumber"] != DBNull.Value)
					{
						AS.CurrentShipmentNumber = reader["ShipmentNumber"].ToString();
					}
					if (reader["ShipmentName"] != DBNull.Value)
					{
						AS.CurrentShipmentName = reader["ShipmentName"].ToString();
					}
					if (reader["AssemblyID"] != DBNull.Value)
					{
						AS.AssemblyID = Convert.ToInt32(reader["AssemblyID"]);
					}
					if (reader["ParentAssemblyID"] != DBNull.Value)
					{
						AS.ParentAssemblyID = Convert.ToInt32(reader["ParentAssemblyID"]);
					}
					Assemblies.Add(AS);
				}
			}
			catch (Exception ex)
			{
				ErrorHandler oErrorHandler = new ErrorHandler(ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
			}
			finally
			{
				if (reader != null && (!(reader.IsClosed)))
				{
					reader.Close();
					reader = null;
				}
				if ((connection != null) && (connection.State != ConnectionState.Closed))
				{
					connection.Close();
					connection = null;
				}
			}
			return Assemblies;
		}
		#endregion

		#region windows designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem(new string[] {
            "1000 1of1"}, -1, System.Drawing.SystemColors.HighlightText, System.Drawing.SystemColors.Highlight, null);
            System.Windows.Forms.ListViewItem listViewItem2 = new System.Windows.Forms.ListViewItem("1001 1of1");
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern1 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern2 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern3 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern4 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern5 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGridColPattern6 = new TenTec.Windows.iGridLib.iGColPattern();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SplitWorkOrderIntoAssemblies));
            this.iGrid1Col0CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1Col0ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1Col1CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.ddlShipments = new TenTec.Windows.iGridLib.iGDropDownList();
            this.iGrid1Col1ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1Col2CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1Col2ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1Col3CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1Col3ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1Col4CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1Col4ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1Col5CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1Col5ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.grpWorkOrders = new System.Windows.Forms.GroupBox();
            this.lvWorkOrders = new System.Windows.Forms.ListView();
            this.grpAssemblies = new System.Windows.Forms.GroupBox();
            this.grdAssemblies = new TenTec.Windows.iGridLib.iGrid();
            this.iGrid1DefaultCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1DefaultColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1RowTextColCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.tsAssemblies = new System.Windows.Forms.ToolStrip();
            this.tscboShipment = new System.Windows.Forms.ToolStripComboBox();
            this.tsbtnChangeShipment = new System.Windows.Forms.ToolStripButton();
            this.btnExpand = new System.Windows.Forms.ToolStripButton();
            this.btnCollapse = new System.Windows.Forms.ToolStripButton();
            this.btnSplit = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.grpWorkOrders.SuspendLayout();
            this.grpAssemblies.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdAssemblies)).BeginInit();
            this.tsAssemblies.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // iGrid1Col0CellStyle
            // 
            this.iGrid1Col0CellStyle.Type = TenTec.Windows.iGridLib.iGCellType.Check;
            // 
            // iGrid1Col1CellStyle
            // 
            this.iGrid1Col1CellStyle.DropDownControl = this.ddlShipments;
            this.iGrid1Col1CellStyle.TypeFlags = ((TenTec.Windows.iGridLib.iGCellTypeFlags)(TenTec.Windows.iGridLib.iGCellTypeFlags.NoDefaultValue
                        | TenTec.Windows.iGridLib.iGCellTypeFlags.Unassigned));
            // 
            // ddlShipments
            // 
            this.ddlShipments.SelItemBackColor = System.Drawing.SystemColors.Highlight;
            this.ddlShipments.SelItemForeColor = System.Drawing.SystemColors.HighlightText;
            // 
            // iGrid1Col2CellStyle
            // 
            this.iGrid1Col2CellStyle.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
            // 
            // iGrid1Col3CellStyle
            // 
            this.iGrid1Col3CellStyle.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
            // 
            // iGrid1Col4CellStyle
            // 
            this.iGrid1Col4CellStyle.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
            // 
            // iGrid1Col5CellStyle
            // 
            this.iGrid1Col5CellStyle.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
            // 
            // grpWorkOrders
            // 
            this.grpWorkOrders.Controls.Add(this.lvWorkOrders);
            this.grpWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpWorkOrders.Location = new System.Drawing.Point(0, 0);
            this.grpWorkOrders.Name = "grpWorkOrders";
            this.grpWorkOrders.Size = new System.Drawing.Size(96, 436);
            this.grpWorkOrders.TabIndex = 0;
            this.grpWorkOrders.TabStop = false;
            this.grpWorkOrders.Text = "Work Orders";
            // 
            // lvWorkOrders
            // 
            this.lvWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvWorkOrders.FullRowSelect = true;
            this.lvWorkOrders.HideSelection = false;
            this.lvWorkOrders.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem1,
            listViewItem2});
            this.lvWorkOrders.Location = new System.Drawing.Point(3, 16);
            this.lvWorkOrders.MultiSelect = false;
            this.lvWorkOrders.Name = "lvWorkOrders";
            this.lvWorkOrders.Size = new System.Drawing.Size(90, 417);
            this.lvWorkOrders.TabIndex = 1;
            this.lvWorkOrders.UseCompatibleStateImageBehavior = false;
            this.lvWorkOrders.View = System.Windows.Forms.View.SmallIcon;
            this.lvWorkOrders.SelectedIndexChanged += new System.EventHandler(this.lvWorkOrders_SelectedIndexChanged);
            // 
            // grpAssemblies
            // 
            this.grpAssemblies.Controls.Add(this.grdAssemblies);
            this.grpAssemblies.Controls.Add(this.tsAssemblies);
            this.grpAssemblies.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpAssemblies.Location = new System.Drawing.Point(0, 0);
            this.grpAssemblies.Name = "grpAssemblies";
            this.grpAssemblies.Size = new System.Drawing.Size(528, 436);
            this.grpAssemblies.TabIndex = 1;
            this.grpAssemblies.TabStop = false;
            this.grpAssemblies.Text = "Assemblies";
            // 
            // grdAssemblies
            // 
            iGridColPattern1.CellStyle = this.iGrid1Col0CellStyle;
            iGridColPattern1.ColHdrStyle = this.iGrid1Col0ColHdrStyle;
            iGridColPattern1.Key = "colChecked";
            iGridColPattern1.Width = 45;
            iGridColPattern2.CellStyle = this.iGrid1Col1CellStyle;
            iGridColPattern2.ColHdrStyle = this.iGrid1Col1ColHdrStyle;
            iGridColPattern2.Key = "colAddToShipment";
            iGridColPattern2.Text = "Add to Shipment";
            iGridColPattern2.Width = 112;
            iGridColPattern3.CellStyle = this.iGrid1Col2CellStyle;
            iGridColPattern3.ColHdrStyle = this.iGrid1Col2ColHdrStyle;
            iGridColPattern3.Key = "colSequenceNumber";
            iGridColPattern3.Text = "Sequence #";
            iGridColPattern3.Width = 99;
            iGridColPattern4.CellStyle = this.iGrid1Col3CellStyle;
            iGridColPattern4.ColHdrStyle = this.iGrid1Col3ColHdrStyle;
            iGridColPattern4.Key = "colName";
            iGridColPattern4.Text = "Name";
            iGridColPattern4.Width = 68;
            iGridColPattern5.CellStyle = this.iGrid1Col4CellStyle;
            iGridColPattern5.ColHdrStyle = this.iGrid1Col4ColHdrStyle;
            iGridColPattern5.Key = "colStatus";
            iGridColPattern5.Text = "Status";
            iGridColPattern5.Width = 70;
            iGridColPattern6.CellStyle = this.iGrid1Col5CellStyle;
            iGridColPattern6.ColHdrStyle = this.iGrid1Col5ColHdrStyle;
            iGridColPattern6.Key = "colCurrentShipment";
            iGridColPattern6.Text = "CurrentShipment";
            iGridColPattern6.Width = 124;
            this.grdAssemblies.Cols.AddRange(new TenTec.Windows.iGridLib.iGColPattern[] {
            iGridColPattern1,
            iGridColPattern2,
            iGridColPattern3,
            iGridColPattern4,
            iGridColPattern5,
            iGridColPattern6});
            this.grdAssemblies.DefaultAutoGroupRow.Height = 20;
            this.grdAssemblies.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle;
            this.grdAssemblies.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            this.grdAssemblies.DefaultRow.Height = 20;
            this.grdAssemblies.DefaultRow.NormalCellHeight = 20;
            this.grdAssemblies.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdAssemblies.Header.Height = 20;
            this.grdAssemblies.Location = new System.Drawing.Point(3, 41);
            this.grdAssemblies.Name = "grdAssemblies";
            this.grdAssemblies.RowMode = true;
            this.grdAssemblies.SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiRange;
            this.grdAssemblies.SingleClickEdit = true;
            this.grdAssemblies.Size = new System.Drawing.Size(522, 392);
            this.grdAssemblies.StretchComboButton = true;
            this.grdAssemblies.TabIndex = 7;
            this.grdAssemblies.TreeCol = this.grdAssemblies.Cols.FromIndex(2);
            this.grdAssemblies.TreeLines.Visible = true;
            this.grdAssemblies.AfterCommitEdit += new TenTec.Windows.iGridLib.iGAfterCommitEditEventHandler(this.grdAssemblies_AfterCommitEdit);
            // 
            // tsAssemblies
            // 
            this.tsAssemblies.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsAssemblies.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tscboShipment,
            this.tsbtnChangeShipment,
            this.btnExpand,
            this.btnCollapse});
            this.tsAssemblies.Location = new System.Drawing.Point(3, 16);
            this.tsAssemblies.Name = "tsAssemblies";
            this.tsAssemblies.Size = new System.Drawing.Size(522, 25);
            this.tsAssemblies.TabIndex = 6;
            this.tsAssemblies.Text = "toolStrip1";
            // 
            // tscboShipment
            // 
            this.tscboShipment.Name = "tscboShipment";
            this.tscboShipment.Size = new System.Drawing.Size(121, 25);
            // 
            // tsbtnChangeShipment
            // 
            this.tsbtnChangeShipment.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPNew;
            this.tsbtnChangeShipment.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnChangeShipment.Name = "tsbtnChangeShipment";
            this.tsbtnChangeShipment.Size = new System.Drawing.Size(68, 22);
            this.tsbtnChangeShipment.Text = "Change";
            this.tsbtnChangeShipment.ToolTipText = "Change selected rows to shipment";
            this.tsbtnChangeShipment.Click += new System.EventHandler(this.tsbtnChangeShipment_Click);
            // 
            // btnExpand
            // 
            this.btnExpand.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPExpandTree;
            this.btnExpand.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnExpand.Name = "btnExpand";
            this.btnExpand.Size = new System.Drawing.Size(82, 22);
            this.btnExpand.Text = "Expand All";
            this.btnExpand.Click += new System.EventHandler(this.btnExpand_Click);
            // 
            // btnCollapse
            // 
            this.btnCollapse.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPCollapseTree;
            this.btnCollapse.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnCollapse.Name = "btnCollapse";
            this.btnCollapse.Size = new System.Drawing.Size(89, 22);
            this.btnCollapse.Text = "Collapse All";
            this.btnCollapse.Click += new System.EventHandler(this.btnCollapse_Click);
            // 
            // btnSplit
            // 
            this.btnSplit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSplit.Location = new System.Drawing.Point(479, 449);
            this.btnSplit.Name = "btnSplit";
            this.btnSplit.Size = new System.Drawing.Size(75, 23);
            this.btnSplit.TabIndex = 2;
            this.btnSplit.Text = "Split";
            this.btnSplit.UseVisualStyleBackColor = true;
            this.btnSplit.Click += new System.EventHandler(this.btnSplit_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(559, 449);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(4, 445);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(302, 13);
            this.label1.TabIndex = 4;
            this.label1.Text = "*Select the assemblies to be planned for the selected shipment";
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(8, 8);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.grpWorkOrders);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.grpAssemblies);
            this.splitContainer1.Size = new System.Drawing.Size(628, 436);
            this.splitContainer1.SplitterDistance = 96;
            this.splitContainer1.TabIndex = 5;
            // 
            // SplitWorkOrderIntoAssemblies
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(642, 478);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSplit);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(650, 512);
            this.Name = "SplitWorkOrderIntoAssemblies";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Split Work Order To Shipment";
            this.grpWorkOrders.ResumeLayout(false);
            this.grpAssemblies.ResumeLayout(false);
            this.grpAssemblies.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdAssemblies)).EndInit();
            this.tsAssemblies.ResumeLayout(false);
            this.tsAssemblies.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
