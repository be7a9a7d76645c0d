/*
 * Lists inventory counts in a read-only grid and lets the user add, edit, copy and delete counts,
 * edit their tags and print reports for the selected one. Initialize must run first: it stores the
 * data access and configuration objects, creates the BindingSource and loads the grid, after which
 * SetFilters turns the three filter toggles into a row filter. Add, edit and copy all open
 * FormInventoryCount against a DataRow of the bound table. Printing sets
 * m_PrintingProblemPartsOnly, then PrintReports opens a report chooser whose reporting logic calls
 * back into GetPathFile for the selected count's XML data file.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Collections;
using System.IO;

using ZALDETIA.SchedulerNET;
using TormeVex;
using TormeVex.TerminalServer;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ItemMasterControl;

namespace InventoryCountUI
{
	public partial class ctrlInventoryCounts : UserControl
	{
		/// <summary>
		/// Set only by Initialize. Every data call in this control goes through it, so no other
		/// method can run before Initialize.
		/// </summary>
		private BaseDataAccess m_oDataAccess;
		private BindingSource m_bsInventoryCounts;
		private clsApplicationObject m_oParadigmConfig;

		/// <summary>
		/// Written by the two print handlers just before PrintReports runs, and read by GetPathFile
		/// when it builds the report XML.
		/// </summary>
		private bool m_PrintingProblemPartsOnly = false;

		public ctrlInventoryCounts()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Turning off AutoGenerateColumns keeps only the designer columns, which bind by
		/// DataPropertyName. colStatus has no data property and is filled in by
		/// dgvCount_CellFormatting.
		/// </summary>
		public void Initialize( BaseDataAccess oDataAccess, clsApplicationObject oParadigmConfig )
		{
			this.m_oDataAccess = oDataAccess;
			this.m_oParadigmConfig = oParadigmConfig;

			this.dgvCount.AutoGenerateColumns = false;
			this.dgvCount.AlternatingRowsDefaultCellStyle.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

			m_bsInventoryCounts = new BindingSource();

			this.PopulateGrid();
		}

		private void PopulateGrid()
		{
			// Add and Copy later cast this DataSource back to DataTable, so the result must be a
			// DataTable.
			this.m_bsInventoryCounts.DataSource = this.m_oDataAccess.GetInventoryCounts( true, false );
			this.dgvCount.DataSource = this.m_bsInventoryCounts;

			this.SetFilters();
		}

		/// <summary>
		/// The pieces are built so their parentheses balance only when combined. With no toggle
		/// checked and today at d, the result is "((StartDate &lt;= 'd' AND EndDate &gt;= 'd') AND
		/// (Closed = 0))". With Show Inactive and Show Closed both checked it becomes "(1 = 1 OR
		/// (Closed = 1))", which matches every row.
		/// </summary>
		private void SetFilters()
		{
			string Filter = "";
			if( !this.tsbtnShowInactive.Checked )
			{
				Filter = "((StartDate <= '" + DateTime.Today.Date.ToShortDateString() +
						"' AND EndDate >= '" + DateTime.Today.Date.ToShortDateString() + "')";
			}
			else
			{
				Filter = "(1 = 1";
			}

			// OR is used here, so with Show Closed checked, closed counts appear even when they
			// fall outside today's date window.
			if( this.tsbtnShowClosed.Checked )
			{
				if( Filter.Length > 0 )
					Filter = Filter + " OR ";

				Filter = Filter + "(Closed = 1))";
			}
			else
			{
				if( Filter.Length > 0 )
					Filter = Filter + " AND ";

				Filter = Filter + "(Closed = 0))";
			}

			// Matches the rows that dgvCount_CellFormatting colours salmon: tolerance exceeded, or
			// uncounted parts after the end date has passed.
			if( this.tsbtnOnlyProblem.Checked )
			{
				if( Filter.Length > 0 )
					Filter = Filter + " AND ";

				Filter = Filter + "(ExceedsTolerance = 1 OR (HasUncountedParts = 1 AND EndDate < '" +
						DateTime.Today.Date.ToShortDateString() + "') )";
			}

			this.m_bsInventoryCounts.Filter = Filter;
		}

		/// <summary>
		/// The dialog edits the bound DataRow in place. Invalidate repaints the grid so
		/// CellFormatting recomputes the status text and row colour from the edited values.
		/// </summary>
		private void EditSelectedRow()
		{
			if( this.dgvCount.SelectedRows != null &&
				this.dgvCount.SelectedRows.Count > 0 )
			{
				DataRowView dv = (DataRowView)this.dgvCount.SelectedRows[0].DataBoundItem;

				FormInventoryCount ee = new FormInventoryCount();
				ee.Initialize( this.m_oDataAccess, this.m_oParadigmConfig, dv.Row );
				ee.ShowDialog();
				ee.Dispose();
                //Refresh row in grid view, short term fix 
                dgvCount.Invalidate();
            }
		}

		/// <summary>
		/// Closed counts are refused. Otherwise the user must confirm, then the row is removed from
		/// the bound table and the count is deleted through data access.
		/// </summary>
		private void DeleteSelectedRow()
		{
			if( this.dgvCount.SelectedRows != null &&
				this.dgvCount.SelectedRows.Count > 0 )
			{
				DataRowView dv = (DataRowView)this.dgvCount.SelectedRows[0].DataBoundItem;

				if( (bool)dv.Row["Closed"] )
				{
					MessageBox.Show( "This count is closed and can not be deleted.", "Inventory Count", MessageBoxButtons.OK );
				}
				else
				{
					DialogResult res = MessageBox.Show( "Are you sure you want to permanently delete this count record?", "Inventory Count", MessageBoxButtons.YesNo );
					if( res == DialogResult.Yes )
					{
						// The ID is read first because the current values of a deleted DataRow can
						// no longer be read.
						int nCountID = (int)dv.Row["InventoryCountID"];
						// The count's row is deleted before the database delete.
						dv.Delete();
						this.m_oDataAccess.DeleteInventoryCount( nCountID );
					}
				}
			}
		}

		/// <summary>
		/// Needs a selected row. GetReportAndSubReports sets bFound through its ref argument when a
		/// report of the inventory count type exists.
		/// </summary>
		private void PrintReports()
		{
			if( this.dgvCount.SelectedRows != null &&
				this.dgvCount.SelectedRows.Count > 0 )
			{
				ArrayList alReports = new ArrayList();
				bool bFound = false;
				alReports = this.m_oDataAccess.GetAllScheduleActiveReports( true, this.m_oDataAccess.User, SchedulerActiveReportTypes.itmciReport );

				ViewReporting.GetReportAndSubReports( alReports, ref bFound, SchedulerActiveReportTypes.itmciReport );

				if( bFound )
				{
					this.Cursor = Cursors.WaitCursor;

					ViewReportingLogic oReportingLogic = new ViewReportingLogic( this.m_oDataAccess,
						this.m_oDataAccess.SchedulerConfiguration,
						this.m_oParadigmConfig );

					// While the chooser is open, the reporting logic gets its data file path from
					// GetPathFile. The handlers are detached and the data source files removed
					// once the dialog closes.
					oReportingLogic.ViewReportingLogicGetPathFile += new OnViewReportingLogicGetPathFile( this.GetPathFile );

					ReportChooser oReportChooser = new ReportChooser( alReports );
					oReportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler( oReportingLogic.PrintReportsWithoutCreatingData );
					oReportChooser.ViewReportObject += new ReportChooser.OnViewReportHandlerObject( oReportingLogic.ViewReportWithoutCreatingData );
					oReportChooser.ShowDialog( this );
					oReportChooser.Dispose();
					oReportChooser.PrintReports -= new ReportChooser.OnPrintReportsHandler( oReportingLogic.PrintReportsWithoutCreatingData );
					oReportChooser.ViewReportObject -= new ReportChooser.OnViewReportHandlerObject( oReportingLogic.ViewReportWithoutCreatingData );

					oReportingLogic.DeleteDataSourceFiles();
					oReportingLogic.ViewReportingLogicGetPathFile -= new OnViewReportingLogicGetPathFile( this.GetPathFile );
					oReportingLogic = null;

					this.Cursor = Cursors.Default;
				}
				else
				{
					MessageBox.Show( "Could not find an Inventory Count report; check Setup->Paperwork to make sure that you have one defined.",
										"Inventory Count", MessageBoxButtons.OK );
				}
			}
			else
			{
				MessageBox.Show( "Please select a count to view paperwork for.",
									"Inventory Count", MessageBoxButtons.OK );
			}
		}

		/// <summary>
		/// Writes the selected count's report XML, built from the count row, its parts and its
		/// tags, and returns the file path. It returns an empty string when no XML was generated.
		/// It relies on the selection that PrintReports already checked.
		/// </summary>
		private string GetPathFile( int Type, IActiveReport oIActiveReport )
		{
			DataRowView dv = (DataRowView)this.dgvCount.SelectedRows[0].DataBoundItem;
			string FileName = string.Empty;
			// Terminal sessions with a shared app folder write into the configured terminal server
			// database directory. Otherwise the file goes beside the assembly, so an assembly at
			// C:\App\X.dll gives C:\App\InventoryCountReport.xml.
			if( this.m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices &&
				TerminalServer.IsTerminalSession() )
			{
				FileName = this.m_oParadigmConfig.AppConfig.TerminalServerDatabaseDirectory + "\\InventoryCountReport.xml";
			}
			else
			{
				FileName = typeof( ctrlInventoryCounts ).Assembly.Location;
				FileName = FileName.Substring( 0, FileName.LastIndexOf( "\\" ) ) + "\\InventoryCountReport.xml";
			}

			// Removing any earlier file means that, when no XML is generated, no XML from a
			// previous count is left behind at that path.
			if( File.Exists( FileName ) )
				File.Delete( FileName );

			int nCountID = (int)dv.Row["InventoryCountID"];
			DataTable tblParts = this.m_oDataAccess.GetInventoryCountParts( nCountID, true );
			DataTable tblTags = this.m_oDataAccess.GetInventoryCountPartsTags( nCountID );

			string XML = InventoryCountHelper.GenerateReportXml( dv.Row, tblParts, tblTags, this.m_PrintingProblemPartsOnly );

			if( XML.Length > 0 )
			{
				StreamWriter sw = System.IO.File.CreateText( FileName );
				sw.Write( XML );
				sw.Flush();
				sw.Close();
			}
			else
			{
				FileName = string.Empty;
			}

			return FileName;
		}

		#region User Interface Events

		private void tsbtnEdit_Click( object sender, EventArgs e )
		{
			this.EditSelectedRow();
		}

		/// <summary>
		/// A null or DBNull Closed value counts as open. The dialog receives the closed flag. On OK
		/// the parts are updated from the new tags, their variances and the count's flags are
		/// recalculated, and everything is saved.
		/// </summary>
		private void tsbtnInventoryTags_Click( object sender, EventArgs e )
		{
			if( this.dgvCount.SelectedRows != null &&
				this.dgvCount.SelectedRows.Count > 0 )
			{
				DataRow row = ((DataRowView)this.dgvCount.SelectedRows[ 0 ].DataBoundItem).Row;
				int nCountID = Convert.ToInt32( row[ "InventoryCountID" ] );
				object oClosed = row[ "Closed" ];
				bool IsClosed = !(oClosed == null ||
									oClosed == DBNull.Value ||
									!Convert.ToBoolean( oClosed ));

				DataTable tblTags = this.m_oDataAccess.GetInventoryCountPartsTags( nCountID );

				using( FormInventoryCountTags dlg = new FormInventoryCountTags(
					this.m_oDataAccess,
					tblTags,
					this.ParentForm.Icon,
					IsClosed ) )
				{
					if( dlg.ShowDialog( this ) == DialogResult.OK )
					{
						int TotalPartCount = -1;
						tblTags = dlg.NewTagInfo;
						DataTable tblParts = this.m_oDataAccess.GetInventoryCountParts( nCountID, false );

						FormInventoryCount.UpdatePartsAfterEditTags( ref tblParts, 
							tblTags, 
							this.m_oDataAccess,
							ref TotalPartCount, false );

						// now check the recalc variance fields and totals
						foreach( DataRow row2 in tblParts.Rows )
						{
							// Deleted and detached rows are skipped, since reading their values
							// throws.
							if( row2.RowState != DataRowState.Deleted &&
								row2.RowState != DataRowState.Detached )
							{
								object oQtyOnHand = row2[ "OnHandQuantity" ];
								decimal dQtyOnHand = ( oQtyOnHand == null ||
										oQtyOnHand == DBNull.Value )
										? 0M : Convert.ToDecimal( oQtyOnHand );
								object oQtyCounted = row2[ "PartCount" ];
								decimal dQtyCounted = ( oQtyCounted == null ||
										oQtyCounted == DBNull.Value )
										? 0M : Convert.ToDecimal( oQtyCounted );

								// The variance is a fraction of the on-hand quantity: 50 on hand
								// and 45 counted gives (45 - 50) / 50 = -0.1. A zero on-hand
								// quantity stores DBNull to avoid dividing by zero.
								row2[ "ActualTolerance" ] = ( dQtyOnHand != 0M ?
									(object)( ( dQtyCounted - dQtyOnHand ) / dQtyOnHand ) : DBNull.Value );
							}
						}

						// These helpers update the count row's flags from the recalculated parts
						// before the save, so the saved row and the grid both reflect them.
						InventoryCountHelper.CheckToleranceForInventoryCountParts( row, tblParts );

						InventoryCountHelper.CheckUncountedParts( row, tblParts );

						this.m_oDataAccess.SaveInventoryCount( row, tblParts, tblTags );

                        //Refresh row in grid view, short term fix 
                        dgvCount.Invalidate();


                    }
				}
			}
		}

		/// <summary>
		/// NewRow does not add the row to the table. It is added only when the dialog returns OK,
		/// so a cancelled add leaves the grid unchanged.
		/// </summary>
		private void tsbtnAdd_Click( object sender, EventArgs e )
		{
			FormInventoryCount ee = new FormInventoryCount();
			DataTable dt = (DataTable)this.m_bsInventoryCounts.DataSource;
			DataRow nrow = dt.NewRow();

			ee.Initialize( this.m_oDataAccess, this.m_oParadigmConfig, nrow );
			if( ee.ShowDialog() == DialogResult.OK )
			{
				dt.Rows.Add( nrow );
			}
			ee.Dispose();
		}

		/// <summary>
		/// Clones the selected count with a cleared ID, Closed set to false and a prefixed name, so
		/// "Q1" becomes "Copy of Q1". Its parts are reloaded and stripped of IDs, counts,
		/// tolerance, variance reason and tag use, so the copy starts uncounted.
		/// </summary>
		private void tsbtnCopy_Click( object sender, EventArgs e )
		{
			if( this.dgvCount.SelectedRows != null &&
				this.dgvCount.SelectedRows.Count > 0 )
			{
				DataRowView srcDV = (DataRowView)this.dgvCount.SelectedRows[0].DataBoundItem;

				DataTable dt = (DataTable)this.m_bsInventoryCounts.DataSource;
				DataRow nrow = dt.NewRow();

				nrow.ItemArray = srcDV.Row.ItemArray;
				nrow["Name"] = "Copy of " + nrow["Name"].ToString();
				nrow["InventoryCountID"] = DBNull.Value;
				nrow["Closed"] = false;

				DataTable tblSrcParts = this.m_oDataAccess.GetInventoryCountParts(
					Convert.ToInt32( srcDV.Row["InventoryCountID"]), false );

				foreach( DataRow prow in tblSrcParts.Rows )
				{
					prow["InventoryCountPartID"] = DBNull.Value;
					prow["InventoryCountID"] = DBNull.Value;
					prow["ActualTolerance"] = DBNull.Value;
					prow["PartCount"] = DBNull.Value;
					prow["InventoryCountVarianceReasonID"] = DBNull.Value;
					prow["UsesTags"] = false;
				}

				FormInventoryCount ee = new FormInventoryCount();
				ee.Initialize( this.m_oDataAccess, this.m_oParadigmConfig, nrow, tblSrcParts );
				if( ee.ShowDialog() == DialogResult.OK )
				{
					dt.Rows.Add( nrow );
				}
				ee.Dispose();
			}
		}

		private void tsbtnDelete_Click( object sender, EventArgs e )
		{
			this.DeleteSelectedRow();
		}

		/// <summary>
		/// Both the split button's main click and the "Include All Parts" menu item route here.
		/// </summary>
		private void tsbtnPrint_Click( object sender, EventArgs e )
		{
			this.m_PrintingProblemPartsOnly = false;
			this.PrintReports();
		}

		private void tsmnuProblemPartReport_Click( object sender, EventArgs e )
		{
			this.m_PrintingProblemPartsOnly = true;
			this.PrintReports();
		}

		/// <summary>
		/// CheckOnClick flips Checked before Click is raised, so SetFilters sees the new state. The
		/// button text then names the opposite action.
		/// </summary>
		private void tsbtnShowHideInactive_Click( object sender, EventArgs e )
		{
			this.SetFilters();

			if( this.tsbtnShowInactive.Checked )
				this.tsbtnShowInactive.Text = "Hide Inactive";
			else
				this.tsbtnShowInactive.Text = "Show Inactive";
		}

		private void tsbtnOnlyProblem_Click( object sender, EventArgs e )
		{
			this.SetFilters();

			if( this.tsbtnOnlyProblem.Checked )
				this.tsbtnOnlyProblem.Text = "Show Problem and non-Problem Counts";
			else
				this.tsbtnOnlyProblem.Text = "Only Show Problem Counts";
		}

		private void tsbtnShowClosed_Click( object sender, EventArgs e )
		{
			this.SetFilters();

			if( this.tsbtnShowClosed.Checked )
				this.tsbtnShowClosed.Text = "Hide Closed";
			else
				this.tsbtnShowClosed.Text = "Show Closed";
		}

		/// <summary>
		/// Runs for every cell that is painted. It supplies the Status text for the unbound
		/// colStatus column and sets the row's background. The explicit resets are needed because a
		/// row's style persists after its data no longer qualifies.
		/// </summary>
		private void dgvCount_CellFormatting( object sender, DataGridViewCellFormattingEventArgs e )
		{
			if( e.RowIndex >= 0 &&
				this.dgvCount.Rows[e.RowIndex] != null &&
				this.dgvCount.Rows[e.RowIndex].DataBoundItem != null )
			{
				// format the status
				DataRowView dv = (DataRowView)this.dgvCount.Rows[e.RowIndex].DataBoundItem;

				if( e.ColumnIndex == this.colStatus.Index )
				{
					if( (dv.Row["Closed"] != null &&
						dv.Row["Closed"] != DBNull.Value &&
						((bool)dv.Row["Closed"])) )
					{
						e.Value = "Closed";
					}
					else
					{
						// Today falls inside the window when StartDate is no later than today and
						// EndDate is no earlier. For example, start 1st, end 5th and today the 5th
						// gives Active.
						DateTime dtStart = (DateTime)dv.Row["StartDate"];
						DateTime dtEnd = (DateTime)dv.Row["EndDate"];

						if( dtStart.Date.CompareTo( DateTime.Today.Date ) <= 0 &&
							dtEnd.Date.CompareTo( DateTime.Today.Date ) >= 0 )
						{
							e.Value = "Active";
						}
						else
						{
							e.Value = "Inactive";
						}
					}
				}

				if( (bool)dv.Row["ExceedsTolerance"] )
				{
					//if variance percentage meets/exceeds limits, color the row
					this.dgvCount.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Salmon;
				}
				else
				{
					if( (bool)dv.Row["HasUncountedParts"] )
					{
						DateTime dtEnd = (DateTime)dv.Row["EndDate"];
						if( (dtEnd.Date.CompareTo( DateTime.Today.Date ) < 0) )
						{
							// past end date and there are uncounted parts in the count 
							// color the row
							this.dgvCount.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Salmon;
						}
						else
						{
							// undo colors that were set previously
							this.dgvCount.Rows[e.RowIndex].DefaultCellStyle.BackColor = this.dgvCount.DefaultCellStyle.BackColor;
						}
					}
					else
					{
						// undo colors that were set previously
						this.dgvCount.Rows[e.RowIndex].DefaultCellStyle.BackColor = this.dgvCount.DefaultCellStyle.BackColor;
					}
				}
			}
		}

		/// <summary>
		/// A double-click edits the selected row, which full-row selection makes the clicked one.
		/// </summary>
		private void dgvCount_CellDoubleClick( object sender, DataGridViewCellEventArgs e )
		{
			this.EditSelectedRow();
		}
		#endregion	// User Interface Events
	}
}
