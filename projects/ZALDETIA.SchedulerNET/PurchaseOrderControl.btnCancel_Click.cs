/*
 * Handles the user actions of a purchase order editor: closing without saving, adding, removing,
 * cancelling and reordering line items, tracking unsaved changes, writing a glass export text file
 * and recomputing landed costs. Everything works on m_oPurchaseOrder and on dgvParts, whose row
 * Tags hold PurchasedPart objects. Changes to a part are flagged through its Reintegrate property:
 * ChangePartOrder and the cancel toggle set it, HavePartsChanged reads it and ResetPartIntegration
 * clears it. Manual line-number editing runs in order: dgvParts_CellClick on column 1 turns on
 * edit-on-enter, CellBeginEdit raises m_ManualEditHasStarted, and CellEndEdit checks the value
 * with VerifyInput. OkToContinue must then pass, through ReorderPartListManually, before a save,
 * move or refresh goes ahead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Data;
using TormeVex;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using System.IO.Compression;
using Application = System.Windows.Forms.Application;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControl : UserControl
    {
	    #region Private instance methods
	    /// <summary>
	    /// A purchase order that has never been saved may still carry a nonzero
	    /// PurchaseOrderNumber. Outside the FENMERO schema, that number is passed to a KeyManager
	    /// built on the Calnovio connection with the "PurchaseOrder" key name, and CancelKey is
	    /// called. Unlock runs afterwards whether or not the order is new.
	    /// </summary>
	    private void btnCancel_Click(object sender, System.EventArgs e)
	    {
		    string sPO = this.m_oPurchaseOrder.POID;
		    // The empty GUID string and "0" both mark an order as new, which is the same test
		    // HasPOChanged uses.
		    if(sPO == Guid.Empty.ToString() || this.m_oPurchaseOrder.POID == "0")
		    {
			    //an empty or zero POID means the PO is new.
			    if(this.m_oPurchaseOrder.PurchaseOrderNumber != 0 && !this.m_oSchedulerConfig.UseFENMEROSchema)
			    {
				    KeyManager oKeyMgr = new KeyManager(this.m_oDA.CalnovioConnectionString, "PurchaseOrder");
				    oKeyMgr.Key = this.m_oPurchaseOrder.PurchaseOrderNumber;
				    oKeyMgr.CancelKey();
			    }
		    }
		    Unlock();
	    }

	    /// <summary>
	    /// Nothing is released unless m_UnlockOnClose is set. The connection string is chosen by
	    /// UseFENMEROSchema, and the same flag is also passed to IxraRa.ReleaseLock together with
	    /// m_LockID.
	    /// </summary>
	    private void Unlock()
	    {
		    if(m_UnlockOnClose)
		    {
			    if(this.m_oSchedulerConfig.UseFENMEROSchema)
			    {
				    Data.IxraRa.ReleaseLock(m_oSchedulerConfig.FENMEROConnectionString, m_LockID, this.m_oSchedulerConfig.UseFENMEROSchema);
			    }
			    else
			    {
				    Data.IxraRa.ReleaseLock(m_oSchedulerConfig.SchedulerConnectionString, m_LockID, this.m_oSchedulerConfig.UseFENMEROSchema);
			    }

		    }
	    }


	    /// <summary>
	    /// Looks up the inventory item by the part's PartNumber and returns its
	    /// PurchaseDescription1, or String.Empty when no item is found.
	    /// </summary>
	    private string GetPurchaseDescription(PurchasedPart pp)
	    {
		    string Desc = String.Empty;
		    var oInventoryItem = m_oDA.GetInventoryItemByCode(pp.PartNumber);


		    if(oInventoryItem != null)
		    {
			    Desc = oInventoryItem.PurchaseDescription1;
		    }


		    return Desc;
	    }

	    /// <summary>
	    /// Writes one comma-separated line for each entry of the combined parts list, and nothing
	    /// at all if the save dialog is cancelled. Every line is gathered in strLine first and the
	    /// whole text is written once, after the loop.
	    /// </summary>
	    private void CreateGlassExportFile()
	    {
		    string strLine = string.Empty;
		    SaveFileDialog saveFileDialog1 = new SaveFileDialog();
		    saveFileDialog1.InitialDirectory = ".";
		    saveFileDialog1.Filter = "TXT files (*.txt)|*.txt";
		    saveFileDialog1.FilterIndex = 1;
		    // The suggested file name is "PO" followed by the text in the PO number box, so PO
		    // number 1234 suggests PO1234.txt.
		    saveFileDialog1.FileName = "PO" + this.txtPurchaseOrderNumber.Text + ".txt";
		    saveFileDialog1.OverwritePrompt = true;
		    DialogResult result = saveFileDialog1.ShowDialog(this);
		    if(result == DialogResult.OK && saveFileDialog1.FileName != string.Empty)
		    {
			    string fileName = saveFileDialog1.FileName;
			    

			    // Zero-based row index written into each line, so the first line gets 0 and the
			    // second gets 1.
			    int counter = 0;

			    // The rows follow the list returned by PurchaseLib.CombineIdenticalPurchasedParts
			    // rather than the raw PurchasedParts, so each output line is one entry of that
			    // list.
			    List<PurchasedPart> Combined = PurchaseLib.CombineIdenticalPurchasedParts(this.m_oPurchaseOrder.PurchasedParts);
			    foreach(PurchasedPart pp in Combined)
			    {
				    string Name = string.Empty;
				    string OrdID = string.Empty;
				    string PurchaseOrderNumber = string.Empty;
				    string Glass1 = string.Empty;
				    string Glass2 = string.Empty;
				    string GlassIG = string.Empty;
				    string Horiz = string.Empty;
				    string Vert = string.Empty;
				    string ShapeNumber = string.Empty;
				    string BDimension = string.Empty;
				    string LDimension = string.Empty;
				    string RDimension = string.Empty;
				    string TDimension = string.Empty;
				    string SDimension = string.Empty;
				    string UDimension = string.Empty;
				    string LiteCode = string.Empty;
				    string WindowOrientation = string.Empty;
				    string LowESurfLocation = string.Empty;
				    string GasFillType = string.Empty;
				    string SpacerColor = string.Empty;
				    string GWID = string.Empty;
				    //get the vendor name
				    DataRow row = this.m_oDA.GetVendor(this.m_oPurchaseOrder.VendorID).Rows[0];
				    // Rows[0] is read from GetVendor for the order's VendorID on every pass, so
				    // the vendor lookup must return at least one row. A DBNull vendor name becomes
				    // an empty string.
				    if(row["Name"] != DBNull.Value)
				    {
					    Name = Convert.ToString(row["Name"]);
				    }
				    else
				    {
					    Name = "";
				    }

				    //get work order number
				    PurchaseOrderNumber = this.m_oDA.GetWorkOrderNumberGivenPartSequence(Convert.ToInt32(pp.PartSequenceNumber));

				    //get glass information
				    DataTable dt = this.m_oDA.GetAssemblyInstructions(this.m_oDA.GetAssemblyIDGivenPartSequenceNumber(Convert.ToInt32(pp.PartSequenceNumber)));
				    // With no assembly instructions, every glass and dimension field stays an
				    // empty string and is written as an empty field.
				    if(dt.Rows.Count > 0)
				    {
					    // Each DataTable.Select matches the Name column exactly, and only the
					    // first matching row is used.
					    DataRow[] oResults = dt.Select("Name = 'OrdID'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    OrdID = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'Glass 1'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    // Double quotes are stripped from the glass values because each value
						    // is written between quote marks, where a stray quote would end the
						    // field early.
						    Glass1 = Convert.ToString(oResults[0]["InstructionValue"]).Replace("\"", "");
					    }
					    oResults = dt.Select("Name = 'Glass 2'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    Glass2 = Convert.ToString(oResults[0]["InstructionValue"]).Replace("\"", "");
					    }
					    oResults = dt.Select("Name = 'Glass IG'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    GlassIG = Convert.ToString(oResults[0]["InstructionValue"]).Replace("\"", "");
					    }
					    // Horiz through S Dimension share one rule: a matching row with a DBNull
					    // value gives "0", while a missing row leaves the field empty. For
					    // example, no 'Horiz Dimension' row writes an empty field, and a row
					    // holding DBNull writes 0.
					    oResults = dt.Select("Name = 'Horiz Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    Horiz = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    Horiz = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'Vert Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    Vert = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    Vert = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'Shape Number'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    ShapeNumber = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    ShapeNumber = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'B Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    BDimension = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    BDimension = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'L Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    LDimension = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    LDimension = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'R Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    RDimension = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    RDimension = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'T Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    TDimension = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    TDimension = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'S Dimension'");
					    if(oResults.Length > 0)
					    {
						    if(oResults[0]["InstructionValue"] != DBNull.Value)
						    {
							    SDimension = Convert.ToString(oResults[0]["InstructionValue"]);
						    }
						    else
						    {
							    SDimension = "0";
						    }
					    }
					    oResults = dt.Select("Name = 'U Dimension'");
					    // Unlike the dimensions above, U Dimension never defaults to "0", so a
					    // DBNull value leaves it empty.
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    UDimension = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'LiteCode'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    LiteCode = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'Window Orientation'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    WindowOrientation = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'Low E Surface Location'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    LowESurfLocation = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'Gas Fill'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    GasFillType = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'Spacer Color'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    SpacerColor = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
					    oResults = dt.Select("Name = 'GW ID'");
					    if(oResults.Length > 0 && oResults[0]["InstructionValue"] != DBNull.Value)
					    {
						    GWID = Convert.ToString(oResults[0]["InstructionValue"]);
					    }
				    }
				    // Text fields are quoted and numeric fields are not. "V-USA", "0" and "$0.00"
				    // are fixed values. The work order number and GWID are joined into one quoted
				    // field, counter supplies the row index, the vendor name follows LiteCode, and
				    // each line ends with a bare "\n".
				    strLine = strLine + "\"" + OrdID + "\"" + ",\"\"" + ",\"" + this.m_oPurchaseOrder.PurchaseOrderNumber.ToString() + "\"" + "," + this.m_oPurchaseOrder.PurchaseDate + ",\"V-USA\"" + ",\"\"" + ",\"\"" + "," + "0" + "," + pp.Quantity + ",\"\"" + ",\"" + Glass1 + "\"" + "," + "$0.00" + ",\"" + Glass2 + "\"" + "," + "$0.00" + ",\"" + GlassIG + "\"" + ",\"\"" + ",\"\"" + "," + Horiz + "," + Vert + "," + ShapeNumber + ",\"\"" + "," + BDimension + "," + LDimension + "," + RDimension + "," + TDimension + "," + SDimension + "," + UDimension + ",\"\"" + ",\"\"" + ",\"\"" + ",\"" + PurchaseOrderNumber + GWID + "\"" + ",\"\"" + ",\"\"" + "," + counter + ",\"" + LiteCode + "\"" + ",\"" + Name + "\"" + ",\"" + WindowOrientation + "\"" + "," + LowESurfLocation + "," + "," + "0" + "," + "$0.00" + "," + "$0.00" + ",\"" + GasFillType + "\"" + "," + "$0.00" + "," + this.m_oPurchaseOrder.ExpectedDate + ",\"" + SpacerColor + "\"" + "\n";
				    // counter advances once per combined part, so the indexes in the file run
				    // without gaps.
				    counter++;
			    }

			    // FileInfo.CreateText replaces an existing file. The dialog has already asked
			    // about overwriting because OverwritePrompt is on.
			    FileInfo file1 = new FileInfo(fileName);
			    TextWriter tw1 = file1.CreateText();
			    tw1.Write(strLine);
			    tw1.Close();
		    }
	    }

	    #region ToolBar Actions

	    /// <summary>
	    /// Both the selected vendor and the selected location must be non-blank. Otherwise only a
	    /// message is shown, but the grid is still rebuilt below. g is invoked only when it is
	    /// non-null.
	    /// </summary>
	    private void tlbAdd_Click(object sender, System.EventArgs e)
	    {
		    if(m_sSelectedLocation.Trim() != "" && m_sSelectedVendor.Trim() != "")
		    {
			    if(this.g != null)
			    {
				    g(m_sSelectedVendor, m_sSelectedLocation, isStock);
				    GetPurchaseUoM();
				    // The expected date is reset to the purchase date before GetLeadTime is
				    // called.
				    dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
				    GetLeadTime();
			    }
		    }
		    else
		    {
			    ZALDETIABox.Show("This purchase order does not have a vendor or branch set.", "Add", MessageBoxButtons.OK);
		    }

		    PopulatePartsListToGrid();

		    // Each row's displayed line number is pushed back into its PurchasedPart and group
		    // parts. Because ChangePartOrder also sets Reintegrate on every row's part,
		    // HavePartsChanged reports a change after any add.
		    foreach(DataGridViewRow row in dgvParts.Rows)
		    {
			    PurchasedPart PurchasedPartGroup = (PurchasedPart)row.Tag;
			    ChangePartOrder(PurchasedPartGroup, Convert.ToInt32(row.Cells["chLineNumber"].Value));
		    }

		    ResetPurchasedPartStatus();

		    CalculateTotalPartCost();
		    // Remove and Delete stay disabled until dgvParts_SelectionChanged enables them again
		    // for a selected row.
		    this.tlbRemove.Enabled = false;
		    this.mnuDelete.Enabled = false;
		    if(m_oSchedulerConfig.LandedCosts)
		    {
			    landedCostControl1.RefreshGrid();
		    }
	    }

	    private void tlbUpdate_Click(object sender, System.EventArgs e)
	    {
		    this.EditSelectedPart();
	    }

	    /// <summary>
	    /// m_UpdatingDataGrid is held true for the whole sequence and cleared only at the end. The
	    /// vendors combo is refilled before SetDefaultVendorFromLineItems runs, and the branches
	    /// list is refilled after it.
	    /// </summary>
	    private void tlbRemove_Click(object sender, System.EventArgs e)
	    {
		    this.m_UpdatingDataGrid = true;
		    DeleteSelectedPart();

		    this.tlbRemove.Enabled = false;
		    this.mnuDelete.Enabled = false;
		    dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
		    GetLeadTime();
		    this.PopulateVendorsCombo();
		    SetDefaultVendorFromLineItems();
		    this.PopulateBranchesList();
		    this.m_UpdatingDataGrid = false;
	    }

	    #endregion
	    #region dgPartList Actions

	    private void dgvParts_SelectionChanged(object sender, System.EventArgs e)
	    {
		    // Remove and Delete follow isSelectedStatusNone. A cancelled part switches the Cancel
		    // button and menu captions to "UnCancel" and disables editing. A selected row with a
		    // null Tag leaves those captions and the edit state unchanged.
		    if(dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
		    {
			    this.tlbRemove.Enabled = isSelectedStatusNone();
			    this.mnuDelete.Enabled = this.tlbRemove.Enabled;
			    if(dgvParts.SelectedRows.Count > 0)
			    {
				    PurchasedPart pp = ((PurchasedPart)dgvParts.SelectedRows[0].Tag);
				    if(pp != null)
				    {
					    if(pp.Status == PurchasedPartStatusEnum.Cancelled)
					    {
						    this.tlbCancel.Text = "UnCancel";
						    this.mnuCancel.Text = "UnCancel";
						    this.tlbUpdate.Enabled = false;
						    this.mnuEdit.Enabled = false;
					    }
					    else
					    {
						    this.tlbCancel.Text = "Cancel";
						    this.mnuCancel.Text = "Cancel";
						    this.tlbUpdate.Enabled = true;
						    this.mnuEdit.Enabled = true;
					    }
				    }
			    }
		    }
	    }

	    private void dgvParts_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
	    {
		    // Editing is blocked when the whole order's PurchasedPartStatusEnum is Cancelled, and
		    // on column 1, the column that dgvParts_CellClick makes editable on enter.
		    if(e.RowIndex > -1 && m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.Cancelled && e.ColumnIndex != 1)
		    {
			    this.EditSelectedPart();
		    }
	    }
	    private void dgvParts_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
	    {
		    // A right-click on a row that is not selected replaces the selection with that row, so
		    // later actions that read the selection act on the clicked row.
		    if(e.Button == MouseButtons.Right && e.RowIndex > -1 && !dgvParts.Rows[e.RowIndex].Selected)
		    {
			    dgvParts.ClearSelection();   //de-select all rows in grid.
			    dgvParts.Rows[e.RowIndex].Selected = true;  //Select the right-clicked row.
		    }
	    }
	    #endregion

	    private void btnPrintFax_Click(object sender, System.EventArgs e)
	    {
		    this.PrintPurchaseOrder();
	    }

	    private void btnElectronic_Click(object sender, System.EventArgs e)
	    {
		    CreateElectronicPO();
	    }

	    private void btnDecralite_Click(object sender, System.EventArgs e)
	    {
		    CreateDFXFile();
	    }

	    private void tlbCancel_Click(object sender, System.EventArgs e)
	    {
		    CancelSelectedPart();
	    }

	    /// <summary>
	    /// Toggles cancellation of the selected line. GetSelectedPart's index is used to look up
	    /// the combined list, so the grid rows must be in the same order as that list. Every
	    /// underlying part that shares the selected entry's PartNumber, trimmed Description and
	    /// LineItemID is affected.
	    /// </summary>
	    private void CancelSelectedPart()
	    {
		    try
		    {
			    int iSelectedPart = this.GetSelectedPart();
			    if(iSelectedPart != -1)
			    {

				    List<PurchasedPart> Combined = PurchaseLib.CombineIdenticalPurchasedParts(this.m_oPurchaseOrder.PurchasedParts);
				    PurchasedPart pp = Combined[iSelectedPart];
				    // When cancelling, saved parts are marked Cancelled and flagged for
				    // Reintegrate. Parts that were never saved are removed from the list instead,
				    // and i is stepped back so the element that moves into slot i is still
				    // checked.
				    if(pp.Status != PurchasedPartStatusEnum.Cancelled)
				    {
					    for(int i = 0; i < this.m_oPurchaseOrder.PurchasedParts.Count; i++)
					    {
						    if(((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).PartNumber == pp.PartNumber &&
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Description.Trim() == pp.Description.Trim() &&
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).LineItemID == pp.LineItemID && pp.isNewPurchasedPart == false)
						    {
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Status = PurchasedPartStatusEnum.Cancelled;
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Reintegrate = true;
						    }
						    if(pp.isNewPurchasedPart == true && ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).PartNumber == pp.PartNumber && ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Description.Trim() == pp.Description.Trim() &&
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).LineItemID == pp.LineItemID)
						    {
							    this.m_oPurchaseOrder.PurchasedParts.RemoveAt(i);
							    i--;
						    }

					    }
				    }
				    else
				    {
					    // When uncancelling, status is rebuilt from PreviousQuantityReceived: 0
					    // gives NothingReceived, an amount below Quantity gives PartiallyReceived,
					    // and anything else gives Received. For example, 4 of 10 received gives
					    // PartiallyReceived and 10 of 10 gives Received. New parts never match
					    // here because the test requires isNewPurchasedPart to be false.
					    for(int i = 0; i < this.m_oPurchaseOrder.PurchasedParts.Count; i++)
					    {
						    if(((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).PartNumber == pp.PartNumber &&
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Description.Trim() == pp.Description.Trim() &&
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).LineItemID == pp.LineItemID && pp.isNewPurchasedPart == false)
						    {
							    if(((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).PreviousQuantityReceived == 0)
							    {
								    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Status = PurchasedPartStatusEnum.NothingReceived;
							    }
							    else if(((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).PreviousQuantityReceived < ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Quantity)
							    {
								    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Status = PurchasedPartStatusEnum.PartiallyReceived;
							    }
							    else
							    {
								    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Status = PurchasedPartStatusEnum.Received;
							    }
							    ((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[i]).Reintegrate = true;
						    }
					    }
				    }

				    this.PopulatePartsListToGrid();
				    this.ResetPurchasedPartStatus();
				    this.CalculateTotalPartCost();
			    }
			    // The landed cost grid is refreshed even when no part was selected and nothing
			    // changed.
			    if(m_oSchedulerConfig.LandedCosts)
			    {
				    landedCostControl1.RefreshGrid();
			    }
		    }
		    catch(Exception ex)
		    {
			    // Any exception is shown in the ErrorHandler dialog, which is disposed once it
			    // closes.
			    ZALDETIA.Errorhandler.ErrorHandler ZALDETIAError = new ZALDETIA.Errorhandler.ErrorHandler(ex);
			    ZALDETIAError.ShowDialog();
			    ZALDETIAError.Dispose();
		    }
	    }

	    private void txtVendorInvoice_TextChanged(object sender, System.EventArgs e)
	    {
		    this.SetFlagIsDirty(true);
		    // The order's VendorInvoiceNumber is updated on every text change, not only when the
		    // order is saved.
		    this.m_oPurchaseOrder.VendorInvoiceNumber = this.txtVendorInvoice.Text;
	    }

	    private void mnuCancel_Click(object sender, System.EventArgs e)
	    {
		    CancelSelectedPart();
	    }

	    private void txtComment_TextChanged(object sender, System.EventArgs e)
	    {
		    SetFlagIsDirty(true);
	    }

	    private void dtpVendorHoldDate_ValueChanged(object sender, System.EventArgs e)
	    {
		    SetFlagIsDirty(true);
	    }

	    private void btnSaveAndClose_Click(object sender, System.EventArgs e)
	    {

		    // Saving happens only if any pending line-number edit passes OkToContinue. The landed
		    // cost grid is refreshed before SaveData(true) runs.
		    if(OkToContinue() == true)
		    {
			    if(m_oSchedulerConfig.LandedCosts)
				    landedCostControl1.RefreshGrid();

			    SaveData(true);
		    }
	    }

	    private void btnPrintFax_MouseHover(object sender, System.EventArgs e)
	    {
		    this.toolTip1.Show("This option is only available if the PO data is saved.", this);
	    }

	    private void cboCurrencies_SelectedIndexChanged(object sender, System.EventArgs e)
	    {
		    this.SetFlagIsDirty(true);
	    }

	    private void chkOutstanding_CheckedChanged(object sender, System.EventArgs e)
	    {
		    this.SetFlagIsDirty(true);
	    }

	    private void chkSent_CheckedChanged(object sender, EventArgs e)
	    {
			// The order is marked dirty only when the check box differs from the order's stored
			// IsSent, so setting the box to the stored value does not count as a change.
			if(this.m_oPurchaseOrder.IsSent != this.chkSent.Checked)
			{
				this.SetFlagIsDirty(true);
			}
	    }

	    private void tlbMoveUp_Click(object sender, EventArgs e)
	    {
		    MoveLineByOne(DirectionToMove.UP_IN_LIST);
	    }

	    private void tlbMoveDown_Click(object sender, EventArgs e)
	    {
		    MoveLineByOne(DirectionToMove.DOWN_IN_LIST);

	    }

	    /// <summary>
	    /// While a manual line-number edit is pending, the click only validates it through
	    /// OkToContinue and then returns without moving anything, so the user has to click again.
	    /// With no selection, GetSelectedPart's -1 fails the upward test.
	    /// </summary>
	    private void MoveLineByOne(DirectionToMove enuDirection)
	    {
		    if(this.m_ManualEditHasStarted == true)
		    {
			    OkToContinue();
			    return;
		    }

		    int SelectedIndex = this.GetSelectedPart();

		    if(enuDirection == DirectionToMove.UP_IN_LIST && SelectedIndex > 0)
		    {
			    this.SwapRows(SelectedIndex - 1, SelectedIndex);
			    this.dgvParts.Rows[SelectedIndex].Selected = false;
			    this.dgvParts.Rows[SelectedIndex - 1].Selected = true;
		    }
		    else if(enuDirection == DirectionToMove.DOWN_IN_LIST && SelectedIndex < (this.dgvParts.RowCount - 1))
		    {
			    this.SwapRows(SelectedIndex, SelectedIndex + 1);
			    this.dgvParts.Rows[SelectedIndex].Selected = false;
			    this.dgvParts.Rows[SelectedIndex + 1].Selected = true;
		    }
	    }

	    /// <summary>
	    /// Swaps both the line-number cells and the PurchasedPartOrder values of the two tagged
	    /// parts, then sorts by line number again. For example, rows showing 3 and 4 end up showing
	    /// 4 and 3, and the sort puts them back in ascending order.
	    /// </summary>
	    private void SwapRows(int topIndex, int bottomIndex)
	    {
		    //Change the grid first to display the data swapped and without sorting
		    int tempNum = Convert.ToInt32(this.dgvParts["chLineNumber", topIndex].Value);
		    this.dgvParts["chLineNumber", topIndex].Value = Convert.ToInt32(this.dgvParts["chLineNumber", (bottomIndex)].Value);
		    this.dgvParts["chLineNumber", (bottomIndex)].Value = tempNum;

		    PurchasedPart TopPart = (PurchasedPart)this.dgvParts.Rows[topIndex].Tag;
		    PurchasedPart BottomPart = (PurchasedPart)this.dgvParts.Rows[bottomIndex].Tag;

		    int oldTopPartOrder = TopPart.PurchasedPartOrder;
		    int oldBottomPartOrder = BottomPart.PurchasedPartOrder;

		    // Both old orders are read before either is changed, because the first ChangePartOrder
		    // call overwrites TopPart's order.
		    this.ChangePartOrder(TopPart, oldBottomPartOrder);
		    this.ChangePartOrder(BottomPart, oldTopPartOrder);

		    //reapply the data sorting
		    this.dgvParts.Sort(this.dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
	    }


	    private void tlbRefresh_Click(object sender, EventArgs e)
	    {
		    OkToContinue();
	    }

	    /// <summary>
	    /// Counts how often each line number appears, using slot number-1 in a list sized to the
	    /// row count. Every value must therefore already lie in 1..Count, which VerifyInput
	    /// enforces. For example, with 3 rows numbered 1, 3 and 3, slot 2 reaches a count of 2, an
	    /// error is shown, and false is returned.
	    /// </summary>
	    private bool ReorderPartListManually()
	    {
		    bool RequiredOrderingUsed = true;
		    List<int> OrderedList = new List<int>();

		    for(int y = 1; y <= dgvParts.Rows.Count; y++)
		    {
			    OrderedList.Add(0);
		    }

		    foreach(DataGridViewRow row in dgvParts.Rows)
		    {
			    OrderedList[Convert.ToInt32(row.Cells["chLineNumber"].Value) - 1]++;
			    if(OrderedList[Convert.ToInt32(row.Cells["chLineNumber"].Value) - 1] > 1)
			    {
				    RequiredOrderingUsed = false;
				    MessageBox.Show("Line numbers must be unique.", "Duplicate line number", MessageBoxButtons.OK, MessageBoxIcon.Error);
				    break;
			    }
		    }

		    // m_ManualEditHasStarted is cleared only when the numbers are unique. After a
		    // duplicate, later moves, saves and refreshes keep going back through OkToContinue.
		    if(RequiredOrderingUsed)
		    {
			    m_ManualEditHasStarted = false;
			    dgvParts.Sort(dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
		    }

		    return RequiredOrderingUsed;

	    }

	    /// <summary>
	    /// The new order is copied to every part in PurchasedPartGroupParts, but Reintegrate is set
	    /// only on the group part itself, which is the part held in the row Tag.
	    /// </summary>
	    private void ChangePartOrder(PurchasedPart PurchasedPartGroup, int NewOrder)
	    {
		    int iOldOrder = PurchasedPartGroup.PurchasedPartOrder;
		    PurchasedPartGroup.PurchasedPartOrder = NewOrder;
		    PurchasedPartGroup.Reintegrate = true;

		    foreach(PurchasedPart pp in PurchasedPartGroup.PurchasedPartGroupParts)
		    {
			    pp.PurchasedPartOrder = NewOrder;
		    }
	    }
	    #region Move Rows by DragDrop

	    /// <summary>
	    /// m_ManualEditHasStarted stays set after the edit ends, until ReorderPartListManually
	    /// succeeds.
	    /// </summary>
	    private void dgvParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
	    {
		    m_CurrentlyEditingCell = true;
		    if(m_ManualEditHasStarted == false)
		    {
			    m_ManualEditHasStarted = true;
		    }
	    }

	    private void dgvParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
	    {
		    // The part's order is changed only if VerifyInput accepts the value.
		    // m_CurrentlyEditingCell is cleared in either case.
		    if(m_ManualEditHasStarted)
		    {
			    //if the value entered isn't okay, don't allow the record to be resaved
			    if(VerifyInput())
			    {
				    ChangePartOrder((PurchasedPart)this.dgvParts.CurrentRow.Tag, Convert.ToInt32(this.dgvParts.CurrentCell.EditedFormattedValue));
			    }

		    }
		    m_CurrentlyEditingCell = false;
	    }

	    /// <summary>
	    /// Returns true at once when no manual edit has started. If a cell is still open, the edit
	    /// is first checked and then applied to the first selected row's part using the cell's
	    /// edited text. The current cell is then moved to the chPartNumber column before the
	    /// duplicate check runs.
	    /// </summary>
	    private bool OkToContinue()
	    {
		    bool OkToContinue = true;
		    if(m_ManualEditHasStarted)
		    {
			    if(m_CurrentlyEditingCell)
			    {
				    OkToContinue = VerifyInput();
				    ChangePartOrder((PurchasedPart)this.dgvParts.SelectedRows[0].Tag, Convert.ToInt32(this.dgvParts.CurrentCell.EditedFormattedValue));
				    this.dgvParts.CurrentCell = this.dgvParts[this.dgvParts.Columns["chPartNumber"].Index, this.dgvParts.CurrentRow.Index];
			    }

			    if(OkToContinue)
			    {
				    OkToContinue = ReorderPartListManually();
			    }
		    }
		    return OkToContinue;
	    }

	    /// <summary>
	    /// An empty entry falls back to the cell's stored value but is still reported as invalid.
	    /// An entry containing a comma or a dot is rejected, so "2.0" fails.
	    /// </summary>
	    private bool VerifyInput()
	    {
		    bool ValueIsOkay = true;
		    int NewOrder = 0;
		    string newValue = Convert.ToString(this.dgvParts.CurrentCell.EditedFormattedValue);

		    if(newValue == "")
		    {
			    newValue = Convert.ToString(this.dgvParts.CurrentCell.Value);
			    ValueIsOkay = false;
		    }
		    if(IsNumeric(newValue) && (!newValue.Contains(",")) && (!newValue.Contains(".")))
		    {
			    NewOrder = Convert.ToInt32(newValue);
		    }
		    else
		    {
			    NewOrder = -1;
			    ValueIsOkay = false;
		    }

		    // The accepted range is 1..row count. With 5 rows, entering 7 shows "Valid line
		    // numbers are 1-5." and resets the cell to the part's PurchasedPartOrder.
		    if(NewOrder > dgvParts.Rows.Count || NewOrder <= 0)
		    {
			    MessageBox.Show("Valid line numbers are 1-" + Convert.ToString(dgvParts.Rows.Count) + ".", "Invalid line number", MessageBoxButtons.OK, MessageBoxIcon.Error);
			    PurchasedPart pp = (PurchasedPart)this.dgvParts.Rows[this.dgvParts.CurrentRow.Index].Tag;
			    this.dgvParts.CurrentCell.Value = pp.PurchasedPartOrder;
			    ValueIsOkay = false;
		    }
		    else
		    {
			    this.dgvParts.CurrentCell.Value = Convert.ToInt32(this.dgvParts.CurrentCell.Value);
		    }

		    // Edit mode always returns to programmatic, so another edit needs a new click on
		    // column 1.
		    this.dgvParts.EditMode = DataGridViewEditMode.EditProgrammatically;
		    return ValueIsOkay;
	    }

	    #endregion

	    private void dgvParts_CellClick(object sender, DataGridViewCellEventArgs e)
	    {
		    // Only a click on a data row in column 1 makes the grid start editing as soon as a
		    // cell is entered.
		    if(e.RowIndex > -1 && e.ColumnIndex == 1)
		    {
			    this.dgvParts.EditMode = DataGridViewEditMode.EditOnEnter;
		    }
	    }


	    #endregion

	    #region Private instance methods

	    /// <summary>
	    /// An order that has never been saved, shown by a POID of "0" or the empty GUID string,
	    /// always counts as changed even when m_bIsPODirty is false.
	    /// </summary>
	    private bool HasPOChanged()
	    {
		    if(m_bIsPODirty == false &&
			    !(this.m_oPurchaseOrder.POID == "0") &&
			    this.m_oPurchaseOrder.POID != Guid.Empty.ToString())
		    {
			    return false;
		    }
		    else
		    {
			    return true;
		    }
	    }

	    /// <summary>
	    /// The grid Tags are checked as well as the order's list, because ChangePartOrder sets
	    /// Reintegrate only on a row's Tag part, not on its group parts.
	    /// </summary>
	    private bool HavePartsChanged()
	    {
		    foreach(PurchasedPart pp in this.m_oPurchaseOrder.PurchasedParts)
		    {
			    if(pp.Reintegrate == true)
			    {
				    return true;
			    }
		    }

		    foreach(DataGridViewRow dr in this.dgvParts.Rows)
		    {
			    // The exact type is compared, so a Tag holding a subclass of PurchasedPart is
			    // skipped.
			    if(dr.Tag != null && dr.Tag.GetType() == typeof(PurchasedPart))
			    {
				    if(((PurchasedPart)dr.Tag).Reintegrate == true)
				    {
					    return true;
				    }
			    }

		    }

		    return false;
	    }

	    /// <summary>
	    /// Clears Reintegrate in both places HavePartsChanged looks. The order's list is read
	    /// through the PurchaseOrder property here.
	    /// </summary>
	    private void ResetPartIntegration()
	    {
		    foreach(PurchasedPart pp in this.PurchaseOrder.PurchasedParts)
		    {
			    pp.Reintegrate = false;
		    }

		    foreach(DataGridViewRow dr in this.dgvParts.Rows)
		    {
			    if(dr.Tag != null && dr.Tag.GetType() == typeof(PurchasedPart))
			    {
				    ((PurchasedPart)dr.Tag).Reintegrate = false;
			    }

		    }
	    }

	    /// <summary>
	    /// Marks the order dirty, rebuilds the grid and stores the sum of every landed cost's
	    /// CalculatedCost as ShippingCost. The decimal sum goes through its string form into a
	    /// double, and ShippingCost is left unchanged if that parse fails.
	    /// </summary>
	    private void LandedCostEdited()
	    {
		    SetFlagIsDirty(true);
		    PopulatePartsListToGrid();
		    decimal total = 0.0M;
		    foreach(LandedCost cost in m_oPurchaseOrder.LandedCosts)
		    {
			    total += cost.CalculatedCost;
		    }
		    double dShipping = 0.0;
		    if(Double.TryParse(total.ToString(), out dShipping))
		    {
			    m_oPurchaseOrder.ShippingCost = dShipping;
		    }

		    //calculate the purchase lot's landed cost as well.
		    List<PurchasedPart> Combined = PurchaseLib.CombineIdenticalPurchasedParts(this.m_oPurchaseOrder.PurchasedParts, this.PurchaseOrder.IsStock, this.PurchaseOrder.POID);

		    // For each combined line, every purchase lot that matches the line's ItemMasterID and
		    // PurchasedPartsGroupsID gets a per-unit landed cost. For example, a line total of 120
		    // with Quantity 10 and ConversionFactor 12 gives 1. A zero quantity or factor makes
		    // the decimal division throw DivideByZeroException.
		    foreach(PurchasedPart pp in Combined)
		    {
			    PurchaseLotCollection col = m_oPurchaseOrder.PurchaseLots.FilteredList(pp.ItemMasterID, pp.PurchasedPartsGroupsID);


			    foreach(PurchaseLot pl in col)
			    {
				    pl.LandedCost = landedCostControl1.CalculateTotalForLine(pp) / Convert.ToDecimal(pp.Quantity * pp.ConversionFactor);
			    }
		    }

		    // The part cost total is recomputed last, after the lots' landed costs have been
		    // updated.
		    CalculateTotalPartCost();
	    }
	    #endregion
    }
}
