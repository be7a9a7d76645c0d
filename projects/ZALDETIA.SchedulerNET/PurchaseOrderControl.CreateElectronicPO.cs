/*
 * Builds an electronic purchase order file and handles the purchase order editor's field events
 * and its receiving workflow. CreateElectronicPO asks for an RTF path and writes a DXF drawing for
 * each combined purchased part into the same folder. It also gathers the line data into a
 * temporary XML file, which feeds a grouped purchase report that is exported to the chosen RTF.
 * The event handlers copy combo, date and text values into m_oPurchaseOrder and call
 * SetFlagIsDirty, which ties the print/fax button to the saved state. The variance methods keep
 * m_alVariance, ordered by line number, in step with lines whose received quantity differs from
 * the ordered one, and btnMarkReceived_Click applies the variance dialog's results to the parts,
 * the status combo and the mark-received controls.
 */
#region Using directives

using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Xml;
using System.ComponentModel;
using System.Windows.Forms;

using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.View;

using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.Data;
using ZALDETIA.InventoryManager;

using DataDynamics.ActiveReports.Export.Rtf;
using DataDynamics.ActiveReports.Viewer;

#endregion

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControl : System.Windows.Forms.UserControl
    {
        #region CreateElectronicPO

        /// <summary>
        /// Returns false only when the order has not been saved yet; returns true both when the
        /// user cancels the save dialog and after a finished export. Exceptions from the file, XML
        /// or data calls are not caught here and reach the caller.
        /// </summary>
        private bool CreateElectronicPO()
        {
            string sPONumberID = m_oPurchaseOrder.PONumberID;

            // An ID equal to the empty GUID string or to "0" marks an order that has not been
            // stored, so there are no saved line items or drawings to export yet.
            if (sPONumberID == Guid.Empty.ToString() || m_oPurchaseOrder.PONumberID == "0")
            {
                MessageBox.Show("In order to use Electronic File, you need to save your purchase order first.", "Electronic File", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }

            // Both are declared outside the part loop and reused for each part; after each write
            // they are closed and reset to null.
            StreamWriter sw = null;
            Stream istrm = null;

            SaveDialog.InitialDirectory = ".";
            SaveDialog.Filter = "RTF files (*.rtf)|*.rtf";
            SaveDialog.FilterIndex = 1;
            // The suggested name is "PO" followed by the number typed in the box, so number 1234
            // gives PO1234.rtf.
            SaveDialog.FileName = "PO" + txtPurchaseOrderNumber.Text.ToString() + ".rtf";
            SaveDialog.OverwritePrompt = true;

            DialogResult result = SaveDialog.ShowDialog(this);

            if (result == DialogResult.OK)
            {
                string fullFileName = SaveDialog.FileName;
                // Takes the index just past the last backslash, so dir keeps its trailing
                // separator: C:\Out\PO1234.rtf gives C:\Out\, and the DXF and XML files are
                // written next to the RTF. With no backslash, LastIndexOf gives -1, the index
                // becomes 0 and dir is empty, so those files get bare relative names.
                int lastDot = fullFileName.LastIndexOf('\\') + 1;
                string dir = fullFileName.Remove(lastDot, fullFileName.Length - lastDot);

                StringBuilder builder = new StringBuilder();
                // The XML is built in memory with the shape PO > PONUMBER, LINES > LINE*, using
                // the settings returned by XmlSettingHelper.
                XmlWriter writer = XmlWriter.Create(builder, XmlSettingHelper.GetSettings());

                writer.WriteStartElement("PO");

                writer.WriteStartElement("PONUMBER");
                writer.WriteString(txtPurchaseOrderNumber.Text);
                writer.WriteEndElement();

                writer.WriteStartElement("LINES");

                // Repeats the saved-order test made at the top of the method before reading the
                // order's parts.
                if (m_oPurchaseOrder.PONumberID != Guid.Empty.ToString() && m_oPurchaseOrder.PONumberID != "0")
                {
                    // get the combined part list for this po
                    List<PurchasedPart> parts = PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts);

                    // Each combined part produces one DXF named after its work order number and,
                    // when its BOM matches, one LINE element. Two parts from the same work order
                    // map to the same file name, so the later drawing replaces the earlier one.
                    foreach (PurchasedPart pp in parts)
                    {
                        // The work order is found through the part's LineItemID; its number names
                        // the DXF and its shipping name fills CUSTOMER.
                        WorkOrder wo = m_oDA.GetOriginalOrder(pp.LineItemID);

                        string WO = wo.WorkOrderNumber;
                        string custname = wo.ShippingName;

                        string partQty = pp.Quantity.ToString();

                        // The drawing stream is read from the last saved version of the work
                        // order's view.
                        istrm = m_oDA.GetPrimeStreamForWorkOrder(pp.LineItemID, ViewImagePullFrom.LastSavedVersion);

                        RenderDXF PrintObject = new RenderDXF();
                        PrimeConverter conv = new PrimeConverter();
                        PrintObject.PrimeContainers = conv.ConvertStreamToPrimes(istrm);
                        // Collects one LayerTag for every layer whose name contains "Glass"
                        // (case-sensitive) or is exactly "Internal Grille", across every
                        // container; the same name can be added more than once when several
                        // containers hold it.
                        ArrayList glassTags = new ArrayList();

                        // When conversion yields null, no tags are gathered and DrawPrimesDXF is
                        // still called with the empty list.
                        if (PrintObject.PrimeContainers != null)
                        {

                            for (int j = 0; j < PrintObject.PrimeContainers.Count; j++)
                            {
                                PrimeContainer pc = (PrimeContainer)PrintObject.PrimeContainers[j];

                                for (int k = 0; k < pc.oLayers.Count; k++)
                                {
                                    LayerContainer oLayer = (LayerContainer)pc.oLayers[k];

                                    if (oLayer.sLayerName.IndexOf("Glass") >= 0
                                        || oLayer.sLayerName == "Internal Grille")
                                    {
                                        glassTags.Add(new LayerTag(oLayer.sLayerName, true));
                                    }
                                }
                            }
                        }
                        string content = PrintObject.DrawPrimesDXF(glassTags);

                        string filename = dir + WO + ".dxf";

                        // An existing DXF with the same name is removed first; the writer below
                        // opens with append set to false, so the new content replaces the old.
                        if (File.Exists(filename))
                        {
                            File.Delete(filename);
                        }

                        sw = new StreamWriter(filename, false);

                        sw.Write(content);
                        if (sw != null)
                        {
                            sw.Close();
                        }

                        sw = null;
                        if (istrm != null)
                        {
                            istrm.Close();
                        }

                        istrm = null;

                        PrintObject = null;

                        // The BOM is fetched only after the DXF is written, so a part whose BOM is
                        // missing still leaves its drawing on disk but adds no LINE element.
                        string bomXML = m_oDA.GetBOMForLineItem(pp.LineItemID);

                        // An empty BOM string is reported and the loop moves on to the next part,
                        // leaving the rest of the order to be exported.
                        if (bomXML.Length == 0)
                        {
                            // Error getting BOM for WO
                            ZALDETIABox.Show("Error getting BOM for WO " + WO + ".  The rest of the order will continue to process", "Error", MessageBoxButtons.OK);
                            continue;
                        }

                        XmlDocument doc = new XmlDocument();
                        // With no resolver, DOCTYPE and external entity references in the BOM text
                        // are not fetched while it is parsed.
                        doc.XmlResolver = null;
                        doc.LoadXml(bomXML);

                        XmlNode headNode = doc.DocumentElement;

                        if (headNode != null)
                        {
                            bool bAddedToXML = false;

                            // The root element's "Value" attribute must hold the line item ID; it
                            // is compared with pp.LineItemID by exact string equality.
                            string bomLineItemID = headNode.Attributes.GetNamedItem("Value").Value;

                            // Only a matching BOM produces a LINE; a mismatch leaves bAddedToXML
                            // false and triggers the message below.
                            if (bomLineItemID == pp.LineItemID)
                            {
                                bAddedToXML = true;

                                #region Write PO XML
                                writer.WriteStartElement("LINE");

                                writer.WriteStartElement("ID");
                                // The line ID is the part's PurchasedPartOrder value as stored,
                                // not a renumbered position.
                                writer.WriteString(pp.PurchasedPartOrder.ToString());
                                writer.WriteEndElement();

                                writer.WriteStartElement("SALESORDERNUMBER");
                                writer.WriteString(wo.SalesOrderNumber);
                                writer.WriteEndElement();

                                writer.WriteStartElement("WORKORDERNUMBER");
                                writer.WriteString(WO);
                                writer.WriteEndElement();

                                writer.WriteStartElement("QUANTITY");
                                writer.WriteString(partQty);
                                writer.WriteEndElement();

                                writer.WriteStartElement("CUSTOMER");
                                writer.WriteString(custname);
                                writer.WriteEndElement();
                                #region Part Instructions
                                // Instructions are looked up by the part's PartID, not by its line
                                // item.
                                DataTable dtInstructions = m_oDA.GetPartInstructions(pp.PartID);

                                writer.WriteStartElement("INSTRUCTIONS");

                                // All instructions go into one INSTRUCTIONS text node, each
                                // written as "Name - value" followed by a newline character.
                                foreach (DataRow dr in dtInstructions.Rows)
                                {
                                    string name = Convert.ToString(dr["Name"]);
                                    string instructionsValue = Convert.ToString(dr["InstructionValue"]);

                                    // Values that parse as a float under the current culture are
                                    // rewritten through ConvertDecimalToFraction; a value such as
                                    // "Tempered" makes float.Parse throw, and the empty catch
                                    // keeps the raw text.
                                    try
                                    {
                                        float val = float.Parse(Convert.ToString(dr["InstructionValue"]));
                                        instructionsValue = TormeVex.GeneralMath.ConvertDecimalToFraction(val);
                                    }
                                    catch
                                    {
                                    }

                                    writer.WriteString(name + " - " + instructionsValue + '\n');
                                }

                                writer.WriteEndElement(); // INSTRUCTIONS
                                #endregion
                                // Closes LINE; the starts and ends must stay paired so that LINE
                                // nests inside LINES.
                                writer.WriteEndElement();
                                #endregion
                            }

                            if (!bAddedToXML)
                            {
                                ZALDETIABox.Show("Error finding the BOM for LineItemID " + pp.LineItemID.ToString() + ".  The remaining orders will still be processed.", "Error", MessageBoxButtons.OK);
                            }
                        }
                    }
                }

                // Closes LINES and then PO, in reverse order of opening.
                writer.WriteEndElement();
                writer.WriteEndElement();
                // Flushing and closing before reading the builder ensures every buffered element
                // has reached the string.
                writer.Flush();
                writer.Close();
                string xmlText = builder.ToString();
                // A fresh GUID name keeps the temporary XML from clashing with files already in
                // the folder; it is deleted once the export has run.
                string fileURL = (dir + Guid.NewGuid().ToString() + ".xml");

                using (StreamWriter sw2 = new StreamWriter(fileURL))
                {
                    sw2.Write(xmlText);
                    sw2.Close();
                }

                // The report reads its data from the XML path given through ds.FileURL; Run must
                // finish before Document is exported.
                PurchaseReportGrouped oReport = new PurchaseReportGrouped();
                oReport.ds.FileURL = fileURL;
                oReport.Run();

                RtfExport export = new RtfExport();
                export.Export(oReport.Document, fullFileName);

                File.Delete(fileURL);
            }

            return true;
        }
        #endregion

        /// <summary>
        /// Only the method names are added, so the combo holds strings and the change handler reads
        /// its Text.
        /// </summary>
        private void PopulatePOShipMethod()
        {
            POShipMethodList pslist = m_oDA.GetAllPOShipMethod();

            for (int i = 0; i < pslist.Count; i++)
            {
                POShipMethod ps = pslist[i];

                comboPOShipMethod.Items.Add(ps.Name);
            }
        }

        /// <summary>
        /// Passes false for UseSoftDelCurrencies.
        /// </summary>
        private void PopulateCurrencies()
        {
            PopulateCurrencies(false);
        }

        private void PopulateCurrencies(bool UseSoftDelCurrencies)
        {
            cboCurrencies.Items.Clear();

            int defaultCurrencyID = 0;

            // Returns a map from currency ID to display name and sets defaultCurrencyID through
            // the out parameter.
            Dictionary<int, string> currencyList = m_oDA.GetCurrencies(out defaultCurrencyID, UseSoftDelCurrencies);

            // An empty map leaves the combo cleared and unbound.
            if (currencyList.Count > 0)
            {
                cboCurrencies.DisplayMember = "Value";
                cboCurrencies.ValueMember = "Key";
                // A BindingSource over the dictionary exposes KeyValuePair items, so DisplayMember
                // "Value" shows the name and ValueMember "Key" supplies the ID that SelectedValue
                // matches.
                cboCurrencies.DataSource = new BindingSource(currencyList, null);

                // A nonzero CurrencyID means the order already has a currency: it is selected and
                // the combo is locked. Otherwise the default is selected and the combo stays
                // editable.
                if (m_oPurchaseOrder.CurrencyID != 0)
                {
                    cboCurrencies.SelectedValue = m_oPurchaseOrder.CurrencyID;
                    cboCurrencies.Enabled = false;
                }
                else
                {
                    cboCurrencies.SelectedValue = defaultCurrencyID;
                }
            }
        }

        /// <summary>
        /// Whole FreeOnBoard objects are added, so comboFOB_SelectedIndexChanged can cast
        /// SelectedItem back to FreeOnBoard; DisplayMember "Name" makes the list show each name.
        /// </summary>
        private void PopulateFreeOnBoard()
        {
            comboFOB.DisplayMember = "Name";
            comboFOB.ValueMember = "FOBID";
            FreeOnBoardList FOBlist = m_oDA.GetAllFreeOnBoard(true);

            for (int i = 0; i < FOBlist.Count; i++)
            {
                FreeOnBoard freeOnBoard = FOBlist[i];
                comboFOB.Items.Add(freeOnBoard);
            }
        }

        /// <summary>
        /// On a vendor change, marks the order dirty, stores the vendor, pulls the expected date
        /// forward, refreshes lead time and stock parts, and resets landed costs when they are in
        /// use.
        /// </summary>
        private void cboVendors_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            SetFlagIsDirty(true);
            // Find the selected item
            if (cboVendors.SelectedItem != null)
            {
                Vendor oV = (Vendor)cboVendors.SelectedItem;
                m_sSelectedVendor = oV.Name;

                m_oPurchaseOrder.VendorID = oV.VendorID;
                // The expected date is moved to the purchase date only when the purchase date lies
                // within the picker's MinDate–MaxDate range, where setting Value is allowed, and
                // is not earlier than the expected date. Purchase on the 10th with expected on the
                // 5th moves it to the 10th; expected on the 15th stays.
                if (m_oPurchaseOrder.PurchaseDate >= dtpExpectedDate.MinDate && m_oPurchaseOrder.PurchaseDate <= dtpExpectedDate.MaxDate
                    && m_oPurchaseOrder.PurchaseDate >= m_oPurchaseOrder.ExpectedDate) // Issue-481
                {
                    dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
                }

                // Lead time is refreshed only when a branch is selected.
                if (lvwBranches.SelectedItems != null && lvwBranches.SelectedItems.Count > 0)
                {
                    GetLeadTime();
                }
                // While m_UpdatingDataGrid is set the parts are not reloaded, so edits held in
                // memory survive a grid refresh.
                if (!m_UpdatingDataGrid)
                {
                    if (isStock)
                    {
                        // Parts are reloaded for stock orders only, and only while the vendor can
                        // still be changed or the order is in progress.
                        if (cboVendors.Enabled || m_oPurchaseOrder.PurchasedPartStatusEnum == PurchasedPartStatusEnum.InProgress)
                        {
                            PopulatePurchasePartsInfo();
                            PopulatePartsListToGrid();
                            CalculateTotalPartCost();
                        }
                    }
                }

                // With landed costs enabled and the vendor editable, the order's landed costs are
                // replaced by the new vendor's defaults and the grid is redrawn.
                if (this.m_oSchedulerConfig.LandedCosts && cboVendors.Enabled)
                {
                    m_oPurchaseOrder.LandedCosts = landedCostControl1.CreateDefaultLandedCosts(m_oPurchaseOrder.VendorID);
                    landedCostControl1.SetLandedCostList(m_oPurchaseOrder.LandedCosts);
                    landedCostControl1.RefreshGrid();

                }
            }
        }

        private void comboPOShipMethod_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            SetFlagIsDirty(true);

            // An empty Text leaves the previous ShippingMethod in place.
            if (comboPOShipMethod.Text.Length > 0)
            {
                m_oPurchaseOrder.ShippingMethod = comboPOShipMethod.Text;
            }
        }

        /// <summary>
        /// ValueChanged also fires when code sets Value, as the vendor and branch handlers do, so
        /// those syncs mark the order dirty too.
        /// </summary>
        private void dtpExpectedDate_ValueChanged(object sender, System.EventArgs e)
        {
            SetFlagIsDirty(true);

            m_oPurchaseOrder.ExpectedDate = dtpExpectedDate.Value;
        }

        /// <summary>
        /// When landed costs are enabled this box is ignored here. Otherwise "12.50" stores 12.5,
        /// while empty text or text that is not a decimal under the current culture stores -9999;
        /// the total is then recalculated.
        /// </summary>
        private void txtShippingCost_TextChanged(object sender, System.EventArgs e)
        {
            if (!this.m_oSchedulerConfig.LandedCosts)
            {
                SetFlagIsDirty(true);
                double dShippingCost = -9999;
                decimal dParsedShippingCost;
                if (txtShippingCost.Text.Length > 0 && Decimal.TryParse(txtShippingCost.Text, out dParsedShippingCost))
                {
                    dShippingCost = (Double)dParsedShippingCost;
                }

                m_oPurchaseOrder.ShippingCost = dShippingCost;
                CalculateTotalPartCost();
            }
        }

        private void comboFOB_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            SetFlagIsDirty(true);

            // With nothing selected, the FOB ID and name already on the order are kept.
            if (comboFOB.SelectedItem != null)
            {
                FreeOnBoard freeOnBoard = (FreeOnBoard)comboFOB.SelectedItem;
                m_oPurchaseOrder.FOBID = freeOnBoard.FOBID;
                m_oPurchaseOrder.FOBName = freeOnBoard.Name;
            }
        }

        /// <summary>
        /// A status change re-evaluates the variance list and the receive and outstanding controls
        /// through CheckStatusPO.
        /// </summary>
        private void comboStatus_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            SetFlagIsDirty(true);
            CheckStatusPO();
        }

        private void SetFlagIsDirty(bool isDirty)
        {
            // check to enable the print and fax buttons
            //    the check to see if the PO is wasn't dirty and is now, so
            //    need to disable the buttons (since the PO is not saved)

            m_bIsPODirty = isDirty;
            // Print/fax is enabled only when m_bSetPrintSecurity is set and the order is clean, so
            // the user must save before printing or faxing.
            btnPrintFax.Enabled = m_bSetPrintSecurity && !isDirty;
        }

        #region Variance

        /// <summary>
        /// Adds a variance entry for each part whose received quantity differs from its ordered
        /// quantity and that is not closed, skipping parts already listed in m_alVariance by
        /// PurchasedPartID. QtyOrdered holds received minus ordered: 7 received of 10 gives -3 with
        /// sign "-", and 12 of 10 gives 2 with "+".
        /// </summary>
        private void GetVarianceForPO()
        {
            //variance for new items
            ArrayList newVariance = new ArrayList();
            foreach (PurchasedPart pPart in m_oPurchaseOrder.PurchasedParts)
            {
                if (pPart.Quantity != pPart.QuantityReceived && pPart.Status != PurchasedPartStatusEnum.ClosedAutomaticallyReceived)
                {
                    bool found = false;

                    if (m_alVariance != null && m_alVariance.Count > 0)
                    {
                        for (int j = 0; j < m_alVariance.Count; j++)
                        {
                            if (((POVariance)m_alVariance[j]).PurchasedPartID == pPart.ID)
                            {
                                found = true;
                                break;
                            }
                        }
                    }
                    if (!found)
                    {
                        POVariance pVariance = new POVariance(m_oSchedulerConfig.UseFENMEROSchema);

                        if (isStock)
                        {
                            // Stock orders number lines from PurchasedPartOrder + 1, so order 0
                            // becomes "1"; other orders use the value as is. CombineVariance
                            // parses these strings as integers.
                            pVariance.LineNumber = (pPart.PurchasedPartOrder + 1).ToString();
                        }
                        else
                        {
                            pVariance.LineNumber = (pPart.PurchasedPartOrder).ToString();
                        }
                        pVariance.PurchasedPartID = pPart.ID;
                        pVariance.Code = pPart.PartNumber;
                        pVariance.QtyOrdered = (pPart.QuantityReceived) - (pPart.Quantity);
                        pVariance.QtyDefault = (pPart.QuantityReceived) - (pPart.Quantity);
                        if ((pVariance.QtyOrdered) < 0)
                        {
                            pVariance.QtyVariance = "-";
                        }
                        else
                        {
                            pVariance.QtyVariance = "+";
                        }
                        pVariance.PurchaseUoM = pPart.PurchaseUoM;
                        pVariance.StockUoM = pPart.StockUoM;
                        pVariance.ConversionFactor = pPart.ConversionFactor;
                        pVariance.isStock = isStock;
                        pVariance.IsNewItem = IsNewItem(pPart);
                        pVariance.Variance = null;
                        newVariance.Add(pVariance);
                    }
                }
            }
            // The first time, the new entries become the list as they are; later they are merged
            // in by line number.
            if (m_alVariance == null || m_alVariance.Count == 0)
            {
                m_alVariance = newVariance;
            }
            else
            {
                CombineVariance(newVariance);
            }
        }

        /// <summary>
        /// Merges newVariance into m_alVariance by integer LineNumber, with both lists taken as
        /// ascending. Before each existing entry it places the unplaced new entries with smaller
        /// numbers, and after the last existing entry it appends the rest. Existing 2,5 and new
        /// 1,3,6 give 1,2,3,5,6. A LineNumber that is not an integer makes int.Parse throw.
        /// </summary>
        private void CombineVariance(ArrayList newVariance)
        {
            //merge in order of lineNumber
            if (newVariance.Count > 0)
            {
                ArrayList tmp = new ArrayList();
                // index is the position in newVariance of the last new entry placed, so each
                // search starts after it.
                int index = -1;

                for (int i = 0; i < m_alVariance.Count; i++)
                {
                    //find all objects that should go before this one and insert into tmp
                    int start = index + 1;
                    for (int j = start; j < newVariance.Count; j++)
                    {
                        if (int.Parse(((POVariance)this.m_alVariance[i]).LineNumber) > int.Parse(((POVariance)newVariance[j]).LineNumber))
                        {
                            tmp.Add((POVariance)newVariance[j]);
                            index = j;
                        }
                    }

                    tmp.Add((POVariance)m_alVariance[i]);

                    //some additional items may exist in the purchased parts list that are not in the variance list.
                    // these items might need to go before, after, or in between the existing items
                    if (i == m_alVariance.Count - 1)
                    {
                        // When the counts already add up, every new entry has been placed and
                        // nothing is appended.
                        if (tmp.Count != (newVariance.Count + m_alVariance.Count))
                        {
                            for (int k = index + 1; k < newVariance.Count; k++)
                            {
                                tmp.Add((POVariance)newVariance[k]);
                            }
                        }
                    }
                }
                m_alVariance = tmp;
            }
        }

        /// <summary>
        /// Loads the stored variances for the order; when none are held in memory, it keeps those
        /// matching current parts, renumbers them and marks them closed. It then adds entries for
        /// newly differing parts and sets the mark-received, variance and outstanding controls from
        /// the original and selected statuses.
        /// </summary>
        private void CheckStatusPO()
        {
            ArrayList newVariance = m_oDA.GetVariance(m_oPurchaseOrder.POID);

            if (newVariance != null && newVariance.Count != 0)
            {
                // Stored variances are adopted only when no list is held in memory; an existing
                // in-memory list is left as it is.
                if (m_alVariance == null || m_alVariance.Count == 0)
                {
                    m_alVariance = new ArrayList();
                    // The list follows PurchasedParts order, and stored entries whose
                    // PurchasedPartID matches no current part are dropped.
                    foreach (PurchasedPart pPart in m_oPurchaseOrder.PurchasedParts)
                    {
                        for (int i = 0; i < newVariance.Count; i++)
                        {
                            if (((POVariance)newVariance[i]).PurchasedPartID == pPart.ID)
                            {
                                if (isStock)
                                {
                                    ((POVariance)newVariance[i]).LineNumber = (pPart.PurchasedPartOrder + 1).ToString();
                                }
                                else
                                {
                                    ((POVariance)newVariance[i]).LineNumber = (pPart.PurchasedPartOrder).ToString();
                                }
                                // change status to closed, so lines with status new don't get mark received
                                ((POVariance)newVariance[i]).Status = PurchasedPartStatusEnum.ClosedAutomaticallyReceived;
                                m_alVariance.Add((POVariance)newVariance[i]);
                                break;
                            }
                        }
                    }
                    // if user saved and opened a po and had status closed using new variance
                    // allow user to undo
                    if (m_PurchaseOrderOriginalStatus == PurchasedPartStatusEnum.ClosedAutomaticallyReceived)
                    {
                        btnVariance.Enabled = true;
                    }
                    else
                    {
                        btnVariance.Enabled = false;
                    }
                }
            }
            // Runs in every case, including when nothing is stored, so newly differing parts are
            // always added to the list.
            GetVarianceForPO();

            // enable mark received button
            if (m_PurchaseOrderOriginalStatus == PurchasedPartStatusEnum.New
                || m_PurchaseOrderOriginalStatus == PurchasedPartStatusEnum.PartialReceived)
            {
                if (btnVariance.Enabled == false)
                {
                    if (m_oPurchaseOrder.POID != Guid.Empty.ToString() && m_oPurchaseOrder.POID != "0")
                    {
                        if (comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.New.ToString()
                            || comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.PartialReceived.ToString())
                        {
                            btnMarkReceived.Enabled = true;
                        }
                        else if (comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.ClosedAutomaticallyReceived.ToString()
                            || comboStatus.SelectedItem.ToString() == "Closed")
                        {
                            if (bVariance)
                            {
                                btnMarkReceived.Enabled = true;
                            }
                            else
                            {
                                btnMarkReceived.Enabled = false;
                            }
                        }
                        else
                        {
                            btnMarkReceived.Enabled = false;
                        }
                    }
                    else
                    {
                        btnMarkReceived.Enabled = false;
                    }
                }
                else
                {
                    btnMarkReceived.Enabled = false;
                }
            }
            else
            {
                btnMarkReceived.Enabled = false;
            }

            // The outstanding box is handled only when the config flag is on: open statuses enable
            // it, and any other status disables and unchecks it.
            if (comboStatus.SelectedItem != null && m_oSchedulerConfig.PurchaseOrderOutstandingFlag)
            {
                if (comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.PartialReceived.ToString() ||
                     comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.New.ToString() ||
                         comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.InProgress.ToString())
                {
                    chkOutstanding.Enabled = true;
                }
                else
                {
                    chkOutstanding.Enabled = false;
                    chkOutstanding.Checked = false;
                }
            }
        }

        private void CheckSumOfPurchasedPart()
        {
            // Only the number of parts is compared with the original list, so edits that keep the
            // count do not mark the order dirty here.
            if (m_alOriginalPurchasedPart.Count != m_oPurchaseOrder.PurchasedParts.Count)
            {
                SetFlagIsDirty(true);
            }
        }

        /// <summary>
        /// Builds the receive dialog over m_alVariance and the order's parts, and shows it only
        /// when the dialog reports isOK. On OK it writes received quantities and statuses back to
        /// the parts.
        /// </summary>
        private void btnMarkReceived_Click(object sender, System.EventArgs e)
        {
            FormVariance variance = new FormVariance(m_alVariance, m_oDA, true, m_oPurchaseOrder.PurchasedParts);
            if (variance.isOK)
            {
                ArrayList alOldVariance = new ArrayList();

                // Copies every entry and its VarianceType into alOldVariance before the dialog
                // runs, so Cancel restores the list from values taken beforehand.
                foreach (POVariance pv in m_alVariance)
                {
                    POVariance pv2 = new POVariance(m_oSchedulerConfig.UseFENMEROSchema);
                    pv2.LineNumber = pv.LineNumber;
                    pv2.PurchasedPartID = pv.PurchasedPartID;
                    pv2.PurchaseUoM = pv.PurchaseUoM;
                    pv2.Code = pv.Code;
                    pv2.ConversionFactor = pv.ConversionFactor;
                    pv2.isStock = pv.isStock;
                    pv2.QtyDefault = pv.QtyDefault;
                    pv2.QtyOrdered = pv.QtyOrdered;
                    pv2.QtyVariance = pv.QtyVariance;
                    pv2.Status = pv.Status;
                    pv2.StockUoM = pv.StockUoM;
                    if (pv.Variance != null)
                    {
                        pv2.Variance = new VarianceType(m_oSchedulerConfig.UseFENMEROSchema);
                        pv2.Variance.VarianceTypeID = pv.Variance.VarianceTypeID;
                        pv2.Variance.VarianceName = pv.Variance.VarianceName;
                        pv2.Variance.Description = pv.Variance.Description;
                    }
                    else
                    {
                        pv2.Variance = null;
                    }
                    pv2.IsNewItem = pv.IsNewItem;
                    alOldVariance.Add(pv2);
                }

                if (variance.ShowDialog(this) == DialogResult.OK)
                {
                    bVariance = true;
                    double dQrecv = 0;
                    double dQpp = 0;
                    // For each part, finds its entry by walking positions i and pairing
                    // variance.alVariance[i] with m_alVariance[i], so the two lists are expected
                    // to share one order.
                    foreach (PurchasedPart pPart in m_oPurchaseOrder.PurchasedParts)
                    {
                        bool bHasVariance = false;
                        if (m_alVariance != null)
                        {
                            for (int i = 0; i < m_alVariance.Count; i++)
                            {
                                if (i < variance.alVariance.Count)
                                {
                                    if (((POVariance)variance.alVariance[i]).PurchasedPartID == pPart.ID)
                                    {

                                        if (((POVariance)variance.alVariance[i]).Variance == null)
                                        {
                                            // Without a variance type, received becomes ordered
                                            // plus the stored difference: 10 ordered with
                                            // QtyOrdered -3 gives 7. The ToString and Double.Parse
                                            // round trip turns the sum into a double.
                                            pPart.QuantityReceived = Double.Parse((pPart.Quantity + ((POVariance)variance.alVariance[i]).QtyOrdered).ToString());
                                        }
                                        else if (((POVariance)variance.alVariance[i]).Variance != null && ((POVariance)m_alVariance[i]).Variance != null)
                                        {
                                            pPart.Status = PurchasedPartStatusEnum.ClosedAutomaticallyReceived;
                                            bHasVariance = true;
                                        }
                                        else if (((POVariance)variance.alVariance[i]).Variance != null && ((POVariance)m_alVariance[i]).Variance == null)
                                        {
                                            pPart.Status = PurchasedPartStatusEnum.ClosedAutomaticallyReceived;
                                            bHasVariance = true;
                                        }
                                        
                                        if (pPart.Status == PurchasedPartStatusEnum.ClosedAutomaticallyReceived)
                                        {
                                            pPart.QuantityReceived = Double.Parse((pPart.Quantity + ((POVariance)variance.alVariance[i]).QtyOrdered).ToString());
                                        }

                                        // Without a variance type, status follows the received
                                        // quantity: more than 0 and below ordered is
                                        // PartialReceived (7 of 10), 0 is New, and anything else
                                        // is closed.
                                        if (((POVariance)variance.alVariance[i]).Variance == null)
                                        {
                                            if (pPart.Quantity > pPart.QuantityReceived && pPart.QuantityReceived != 0)
                                            {
                                                pPart.Status = PurchasedPartStatusEnum.PartialReceived;
                                            }
                                            else if (pPart.QuantityReceived == 0)
                                            {
                                                pPart.Status = PurchasedPartStatusEnum.New;
                                            }
                                            else
                                            {
                                                pPart.Status = PurchasedPartStatusEnum.ClosedAutomaticallyReceived;
                                            }
                                        }

                                        // Stock quantities are rescaled by the conversion factor,
                                        // so 7 received with a factor of 12 gives 84 in stock
                                        // units.
                                        pPart.QuantityStock = pPart.Quantity * pPart.ConversionFactor;
                                        pPart.QuantityStockReceived = pPart.QuantityReceived * pPart.ConversionFactor;
                                        break;
                                    }
                                }
                            }
                        }
                        // Open parts without a variance add their received and ordered quantities.
                        // Variance-closed parts count as fully received by adding their ordered
                        // quantity to both totals. Parts closed without a variance add nothing.
                        if (pPart.Status != PurchasedPartStatusEnum.ClosedAutomaticallyReceived && !bHasVariance)
                        {
                            dQrecv = dQrecv + pPart.QuantityReceived;
                            dQpp = dQpp + pPart.Quantity;
                        }
                        else if (bHasVariance && pPart.Status == PurchasedPartStatusEnum.ClosedAutomaticallyReceived)
                        {
                            dQrecv = dQrecv + pPart.Quantity;
                            dQpp = dQpp + pPart.Quantity;
                        }
                    }
                    PurchasedPartStatusEnum poStatus = m_oPurchaseOrder.PurchasedPartStatusEnum;

                    // The totals set the order status: received at or above ordered closes it,
                    // including both totals being 0; 7 of 10 gives PartialReceived; 0 received
                    // with some ordered gives New.
                    if (dQrecv == dQpp || dQrecv > dQpp)
                    {
                        m_oPurchaseOrder.PurchasedPartStatusEnum = PurchasedPartStatusEnum.ClosedAutomaticallyReceived;
                    }
                    else if (dQpp > dQrecv && dQrecv != 0)
                    {
                        m_oPurchaseOrder.PurchasedPartStatusEnum = PurchasedPartStatusEnum.PartialReceived;
                    }
                    else if (dQrecv == 0)
                    {
                        m_oPurchaseOrder.PurchasedPartStatusEnum = PurchasedPartStatusEnum.New;
                    }

                    // The dialog's list replaces m_alVariance before the grid, status combo and
                    // costs are refreshed.
                    m_alVariance = variance.alVariance;
                    PopulatePartsListToGrid();
                    PopulateStatusCombo();
                    CalculateTotalPartCost();
                    // The combo gets the enum value for open statuses and the string "Closed" for
                    // a closed order; changing the selection can raise
                    // comboStatus_SelectedIndexChanged and so CheckStatusPO.
                    if (m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.ClosedAutomaticallyReceived)
                    {
                        comboStatus.SelectedItem = m_oPurchaseOrder.PurchasedPartStatusEnum;
                    }
                    else
                    {
                        comboStatus.SelectedItem = "Closed";
                    }
                    // After the combo is set, the order's status is put back to its value from
                    // before the dialog, so the computed status is held only in the combo
                    // selection.
                    m_oPurchaseOrder.PurchasedPartStatusEnum = poStatus;
                }
                else
                {
                    m_alVariance = alOldVariance;
                }
            }
            // The dialog is disposed in every path, including when isOK was false and it was never
            // shown.
            variance.Dispose();
        }

        private void btnVariance_Click(object sender, System.EventArgs e)
        {
            // Opens the same dialog with false and no parts list; its result is not used, and
            // m_alVariance is not reassigned here.
            FormVariance variance = new FormVariance(m_alVariance, m_oDA, false, null);
            if (variance.isOK)
            {
                variance.ShowDialog(this);
            }
            variance.Dispose();
        }
        #endregion
        /// <summary>
        /// For stock orders that are not closed or canceled, takes the stock unit from the
        /// inventory item and fills a missing purchase unit and its factor, using 1 when the factor
        /// is 0. Every other case clears both units and uses a factor of 1, so stock quantities
        /// equal the purchase quantities.
        /// </summary>
        private void GetPurchaseUoM()
        {
            foreach (PurchasedPart pPart in m_oPurchaseOrder.PurchasedParts)
            {
                if (m_oPurchaseOrder.IsStock && m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.ClosedAutomaticallyReceived
                    && m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.Canceled)
                {
                    InventoryItem inv = m_oDA.GetInventoryItem(pPart.ItemMasterID);
                    if (inv != null)
                    {
                        pPart.StockUoM = inv.UnitOfStock;
                        if (pPart.PurchaseUoM == null || pPart.PurchaseUoM.Length == 0)
                        {
                            //just in case ItemLocation doesn't have one set
                            pPart.PurchaseUoM = inv.UnitOfPurchase;
                            // A zero factor would zero every stock quantity, so it is replaced by
                            // 1.
                            if (inv.PUOMConvesrionFactor == 0)
                            {
                                pPart.ConversionFactor = 1;
                            }
                            else
                            {
                                pPart.ConversionFactor = inv.PUOMConvesrionFactor;
                            }
                        }
                    }

                    // Runs even when no inventory item is found, using whatever factor the part
                    // already holds: 5 ordered with a factor of 12 gives 60.
                    pPart.QuantityStock = pPart.Quantity * pPart.ConversionFactor;
                    pPart.QuantityStockReceived = pPart.QuantityReceived * pPart.ConversionFactor;
                }
                else
                {
                    pPart.PurchaseUoM = string.Empty;
                    pPart.StockUoM = string.Empty;
                    pPart.QuantityStock = pPart.Quantity;
                    pPart.QuantityStockReceived = pPart.QuantityReceived;
                    pPart.ConversionFactor = 1;
                }
            }
        }
        /// <summary>
        /// True only when the lock ID stored for this order compares equal (CompareTo returns 0) to
        /// m_LockID. It reads through the scheduler config when present, otherwise through the app
        /// object's connection string, and returns false when neither is set.
        /// </summary>
        private bool ValidateLockID()
        {
            bool blnValidLock = false;
            if (m_oSchedulerConfig != null)
            {
                blnValidLock = (IxraRa.GetExistingLockID(m_oSchedulerConfig, "CalnoVio", MasterTables.CalnoVio, m_oPurchaseOrder.POID).CompareTo(m_LockID) == 0);
            }
            else if (m_oAppObj != null)
            {
                blnValidLock = (IxraRa.GetExistingLockID(m_oAppObj.AppConfig.SchedulerConnectionString, "CalnoVio", MasterTables.CalnoVio, m_oPurchaseOrder.POID, m_oSchedulerConfig.UseFENMEROSchema).CompareTo(m_LockID) == 0);
            }
            return blnValidLock;
        }

        private void PurchaseOrderControl_Load(object sender, System.EventArgs e)
        {
            // Scrolls the preselected branch into view.
            if (lvwBranches.SelectedItems.Count > 0)
            {
                lvwBranches.EnsureVisible(lvwBranches.SelectedItems[0].Index);
            }
            // Clears the dirty flag after setup, so changes made while loading do not count, and
            // lets print/fax be enabled if security allows it.
            SetFlagIsDirty(false);
        }

        /// <summary>
        /// On a branch change, records the location, reloads parts unless the grid is being
        /// refreshed, stores the shipping address, syncs the expected date and, for an order
        /// without a vendor, tries to pick a default one.
        /// </summary>
        private void lvwBranches_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (lvwBranches.Enabled)
            {
                if (lvwBranches.SelectedItems.Count > 0)
                {
                    // If we are updating the grid due to a change in the filter then we want
                    // to preserve the in memory changes to the parts list
                    m_sSelectedLocation = lvwBranches.SelectedItems[0].SubItems[0].Text;
                    if (!m_UpdatingDataGrid)
                    {
                        PopulatePurchasePartsInfo();
                        PopulatePartsListToGrid();
                    }
                }
            }
            if (this.lvwBranches.SelectedItems != null && this.lvwBranches.SelectedItems.Count > 0)
            {
                // The item's Tag carries the shipping address ID, stored as a string.
                m_oPurchaseOrder.ShippingAddressID = Convert.ToString(this.lvwBranches.SelectedItems[0].Tag);
            }

            if (m_oPurchaseOrder.PurchaseDate >= dtpExpectedDate.MinDate && m_oPurchaseOrder.PurchaseDate <= dtpExpectedDate.MaxDate
                    && m_oPurchaseOrder.PurchaseDate >= m_oPurchaseOrder.ExpectedDate) // Issue-481
            {
                dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
            }

            if (m_oPurchaseOrder.ShippingAddressID != "0" && m_oPurchaseOrder.ShippingAddressID != Guid.Empty.ToString())
            {//if this is a new PO the shippingaddressid has a value of 0;
                if (m_oPurchaseOrder.VendorID == "0" || m_oPurchaseOrder.VendorID == Guid.Empty.ToString())
                {//if VendorID is 0, try to get one from the default shipping vendor.
                    // Walks the parts, using ItemMasterID unless it is empty or "0" and PartID
                    // otherwise. It selects the first vendor in the combo that matches the item
                    // location's default vendor, which also runs cboVendors_SelectedIndexChanged,
                    // and stops at the first match.
                    bool bSelected = false;
                    foreach (PurchasedPart p in m_oPurchaseOrder.PurchasedParts)
                    {
                        string strItemMasterID = "";
                        if (p.ItemMasterID != Guid.Empty.ToString() && p.ItemMasterID != "0")
                        {
                            strItemMasterID = p.ItemMasterID;
                        }
                        else
                        {
                            strItemMasterID = p.PartID;
                        }
                        ItemLocation itemLocation = m_oDA.GetItemLocationWithParentBranch(strItemMasterID, m_oPurchaseOrder.ShippingAddressID);
                        foreach (Vendor vendor in cboVendors.Items)
                        {
                            if (vendor.VendorID == itemLocation.DefaultVendorID)
                            {
                                cboVendors.SelectedItem = vendor;
                                bSelected = true;
                                break;
                            }
                        }
                        if (bSelected == true)
                        {
                            break;
                        }
                    }
                }
            }

            // Lead time is fetched only when a vendor is selected.
            if (this.cboVendors.SelectedIndex > -1)
            {//when there's no PO, the status is not right...
                GetLeadTime();
            }
        }
    }
}
