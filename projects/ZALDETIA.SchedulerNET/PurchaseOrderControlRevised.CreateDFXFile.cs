/*
 * Exports a saved purchase order to vendor files and pushes the order form's field edits into the
 * order. CreateDFXFile gathers line-item data for the non-stock parts and merges rows with the
 * same description and line number through CombineIdenticalPurchasedPartsForDecralite. It then
 * writes a numbered drawing file and a text cover sheet for each merged row. CreateElectronicPO
 * builds a PO XML document in memory, writes a layer-filtered drawing for each non-stock work
 * order, and turns the XML into an RTF report through a temporary file. The remaining handlers
 * fill combo boxes and copy vendor, ship method, date, cost, FOB and status edits into
 * m_oPurchaseOrder, raising the dirty flag through SetFlagIsDirty, and GetVarianceForPO merges
 * newly found quantity variances into m_alVariance.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Text;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Linq;

using TormeVex;
using ZALDETIA.ActiveReports;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;
using ZALDETIA.InventoryManager;
using ZALDETIA.Controls;

namespace ZALDETIA.SchedulerNET
{
	public partial class PurchaseOrderControlRevised : System.Windows.Forms.UserControl
	{
        #region Create Decralite DFX
        /// <summary>
        /// Asks for a target path, then writes a numbered pair of files for each merged non-stock
        /// part row into the chosen folder. The first is a drawing file named from the PO number
        /// and the counter. The second is a text cover sheet named from the chosen path with the
        /// counter appended. The chosen file itself is never written. Nothing happens if the dialog
        /// is cancelled or the purchase order is unsaved (PurchaseOrderID 0).
        /// </summary>
        private void CreateDFXFile()
        {
            SaveDialog.InitialDirectory = ".";
            SaveDialog.Filter = "TXT files (*.txt)|*.txt";
            SaveDialog.FilterIndex = 1;
            SaveDialog.FileName = "PO_" + this.txtPurchaseOrderNumber.Text.ToString();
            SaveDialog.OverwritePrompt = true;
            if (SaveDialog.ShowDialog(this) == DialogResult.OK)
            {
                // Only two pieces of the chosen path are used later: its folder and the part
                // before its last dot.
                string sRDXFFileName = SaveDialog.FileName;
                if (m_oPurchaseOrder.PurchaseOrderID != 0)
                {
                    List<int> alLineItemIDs = new List<int>();
                    // Collects the PartSequenceID of every part in non-stock groups. Stock groups
                    // are skipped, so an order with only stock parts writes no files.
                    foreach (PurchasedPartsGroup m_oPartGroup in m_oPurchaseOrder.PurchasedPartsGroups)
                    {
                        if (m_oPartGroup.Type != PurchaseOrderType.Stock)
                        {
                            foreach (PurchasedPart m_oPart in m_oPartGroup.PurchasedParts)
                            {
                                alLineItemIDs.Add(m_oPart.PartSequenceID);
                            }
                        }
                    }
                    // Splits the chosen path into its folder and its stem without the extension.
                    // For "C:\Out\PO_123.txt", i1Num is 7, so sFileName1 is "C:\Out\" with the
                    // trailing backslash kept. i2Num is 13, so sFileName2 is "C:\Out\PO_123".
                    int i1Num = sRDXFFileName.LastIndexOf('\\') + 1;
                    int i2Num = sRDXFFileName.LastIndexOf('.');
                    string sFileName1 = sRDXFFileName.Remove(i1Num, sRDXFFileName.Length - (i1Num));
                    string sFileName2 = sRDXFFileName.Substring(0, i2Num);
                    if (alLineItemIDs.Count > 0)
                    {
                        // Fetches the line-item rows for the collected sequence IDs. Each row must
                        // carry every column read below, except DrawingReferenceID, which may be
                        // missing from the table.
                        DataTable dt = m_oDA.GetLineItemIDByPartSequenceID(alLineItemIDs);
                        // A non-empty layer rule string turns the per-job rule flag off. Both
                        // values are passed unchanged to every drawing export in the loop.
                        string sLayerImageRules = m_oDA.LoadImageLayer();
                        bool bUseImageLayerRulesForJob = true;
                        if (sLayerImageRules.Length > 0)
                        {
                            bUseImageLayerRulesForJob = false;
                        }
                        List<List<object>> altempReturnedList = new List<List<object>>();
                        if (dt != null)
                        {
                            // Each row becomes a 13-slot list in fixed order: 0 WindowID, 1
                            // quantity, 2 description, 3 quote number, 4 line-item line number, 5
                            // master line number, 6 and 7 the two unit drawings, 8 part sequence
                            // ID, 9 line-item ID, 10 master ID, 11 work order number, 12 drawing
                            // reference ID. Later code and the merge read these slots by index, so
                            // the positions must stay fixed. DBNull becomes an empty string,
                            // except in slot 12, which gets "-1".
                            foreach (DataRow r in dt.Rows)
                            {
                                var rowData = new List<object>();
                                // add the WindowID
                                if (r["WindowID"] != System.DBNull.Value) { rowData.Add(r[ "WindowID"]); } else { rowData.Add("");}
                                // add the PurchasedPartQuantity
                                if (r["PurchasedPartQuantity"] != System.DBNull.Value) { rowData.Add(r[ "PurchasedPartQuantity"]); } else { rowData.Add(""); }
                                // add the Description
                                if (r["Description"] != System.DBNull.Value) { rowData.Add(r[ "Description"]); } else { rowData.Add(""); }
                                // add the QuoteNumber
                                if (r["QuoteNumber"] != System.DBNull.Value) { rowData.Add(r[ "QuoteNumber"]); } else { rowData.Add(""); }
                                // add the LineItemsLineNumber
                                if (r["LineItemsLineNumber"] != System.DBNull.Value) { rowData.Add(r[ "LineItemsLineNumber"]); } else { rowData.Add(""); }
                                // add the LineItemMasterLineNumber
                                if (r["LineItemMasterLineNumber"] != System.DBNull.Value) { rowData.Add(r[ "LineItemMasterLineNumber"]); } else { rowData.Add(""); }
                                // add the UnitDrawing
                                if (r["UnitDrawing"] != System.DBNull.Value) { rowData.Add(r[ "UnitDrawing"]); } else { rowData.Add(""); }
                                // add the UnitDrawingComp
                                if (r["UnitDrawingComp"] != System.DBNull.Value) { rowData.Add(r[ "UnitDrawingComp"]); } else { rowData.Add(""); }
                                // add the PartSequenceID
                                if (r["PartSequenceID"] != System.DBNull.Value) { rowData.Add(r[ "PartSequenceID"]); } else { rowData.Add(""); }
                                // add the LineItemID
                                if (r["LineItemID"] != System.DBNull.Value) { rowData.Add(r[ "LineItemID"]); } else { rowData.Add(""); }
                                // add the LineItemMasterID
                                if (r["LineItemMasterID"] != System.DBNull.Value) { rowData.Add(r[ "LineItemMasterID"]); } else { rowData.Add(""); }
                                // add the WorkOrderNumber
                                if (r["WorkOrderNumber"] != System.DBNull.Value) { rowData.Add(r[ "WorkOrderNumber"]); } else { rowData.Add(""); }
                                // add the DrawingReferenceID, or -1 when there is none
                                if (r.Table.Columns.Contains("DrawingReferenceID") && r["DrawingReferenceID"] != System.DBNull.Value) {rowData.Add(r[ "DrawingReferenceID"]);} else {rowData.Add("-1");}
                                // add the rowData to the altempReturnedList
                                altempReturnedList.Add(rowData);
                            }
                            // The table is released here because its values have already been
                            // copied into plain lists.
                            dt.Dispose();
                            dt = null;
                            // Rows that share a description and a line-item line number are
                            // merged, so the counter below numbers merged rows, not database rows.
                            List<List<object>> altempConsolidatedList = CombineIdenticalPurchasedPartsForDecralite(altempReturnedList);
                            int iDecraliteFileCounter=0;
                            foreach (List<object> s in altempConsolidatedList)
                            {
                                iDecraliteFileCounter++;

                                string sTextFile = string.Empty;
                                sTextFile = "DATE: " + DateTime.Today.ToShortDateString() + System.Environment.NewLine;
                                sTextFile = sTextFile + "PO: " + this.txtPurchaseOrderNumber.Text + System.Environment.NewLine;
                                // Passes the two unit drawings, the layer rules, slot 0 cast to
                                // Guid and slot 12 converted to int. The cast requires WindowID to
                                // hold a Guid value. Slot 12 must be a number or numeric text,
                                // which the "-1" default satisfies.
                                string returnVal = m_oDA.CreateWorkOrderImageToDFX(s[6], s[7], sLayerImageRules, bUseImageLayerRulesForJob, (System.Guid)s[0], ViewImagePullFrom.PrimeContainer, string.Empty,Convert.ToInt32(s[12]));
                                // Drawing files go into the chosen folder as
                                // PO_<number>_<counter>_Decralite.dxf. For example, the first
                                // merged row of PO 123 gives "C:\Out\PO_123_1_Decralite.dxf", and
                                // an existing file of that name is replaced.
                                string sDFXFile = sFileName1 + "PO_" + this.txtPurchaseOrderNumber.Text.ToString() + "_" + iDecraliteFileCounter.ToString() + "_Decralite.dxf";
                                if (File.Exists(sDFXFile))
                                {
                                    File.Delete(sDFXFile);
                                }
                                // The writer is closed on each pass, so at most one drawing file
                                // is open at a time.
                                StreamWriter sw = new StreamWriter(sDFXFile, false);
                                sw.Write(returnVal);
                                sw.Flush();
                                sw.Close();

                                // The reference line lists the quote number, then the master line
                                // number, then the line-item line number after a slash, for
                                // example "REF ACK#: Q55 2/4".
                                sTextFile = sTextFile + "REF ACK#: " + Convert.ToString(s[3]) + " " + Convert.ToString(s[5])
                                    + "/" + Convert.ToString(s[4]) + System.Environment.NewLine;
                                // The cover sheet gives the full path of its drawing, followed by
                                // the description and the merged quantity.
                                sTextFile = sTextFile + "CAD FILE NAME: " + sDFXFile + System.Environment.NewLine + System.Environment.NewLine;
                                sTextFile = sTextFile + Convert.ToString(s[2]) + System.Environment.NewLine + System.Environment.NewLine;
                                sTextFile = sTextFile + "QUANTITY: " + Convert.ToString(s[1]) + System.Environment.NewLine + System.Environment.NewLine;
                                // Cover sheets use the chosen path's stem plus the counter, for
                                // example "C:\Out\PO_123_1.txt". A drawing and its cover sheet
                                // therefore share the same counter.
                                string fileName = sFileName2 + "_" + iDecraliteFileCounter.ToString() + ".txt";
                                if (File.Exists(fileName))
                                {
                                    File.Delete(fileName);
                                }
                                StreamWriter sw2 = new StreamWriter(fileName);
                                sw2.Write(sTextFile);
                                sw2.Flush();
                                sw2.Close();
                            }
                        }
                    }
                    alLineItemIDs.Clear();
                    alLineItemIDs = null;
                }
            }
        }
        /// <summary>
        /// Combines PurchasedParts in alPurchasedParts with matching description and line number, adding up their quantities.
        /// </summary>
        /// <param name="alPurchasedParts">Rows of purchased part data</param>
        private static List<List<object>> CombineIdenticalPurchasedPartsForDecralite(List<List<object>> alPurchasedParts)
        {
            // Walks the input in order and compares each row with every merged row on slot 2
            // (description) and slot 4 (line-item line number) as trimmed strings. On a match, the
            // row's slot 1 quantity is added as an int into the merged row. Otherwise a copy of
            // the row is appended. Entries are only added when nothing matches, so at most one
            // merged row can match. Example: ("Door", 2, line "3") and ("Door ", 5, line "3") give
            // one row with quantity 7 and every other slot taken from the first row.
            List<List<object>> alDecraliteReturnVal = new List<List<object>>();
            bool bRowAlreadyInArray = false;

            foreach (List<object> row in alPurchasedParts)
            {
                bRowAlreadyInArray = false;
                foreach (List<object> setofrows in alDecraliteReturnVal)
                {
                    if (System.Convert.ToString(setofrows[2]).Trim() == System.Convert.ToString(row[2]).Trim() && System.Convert.ToString(setofrows[4]).Trim() == System.Convert.ToString(row[4]).Trim())
                    {
                        setofrows[1] = System.Convert.ToInt32(setofrows[1]) + System.Convert.ToInt32(row[1]);
                        bRowAlreadyInArray = true;
                    }
                }
                if (!bRowAlreadyInArray)
                {
                    // Copying the row keeps the later quantity sums from writing into the caller's
                    // row lists.
                    List<object> oNewSetOfRows = new List<object>();
                    for (int i=0; i < row.Count; i++)
                    {
                        oNewSetOfRows.Add(row[i]);
                    }
                    alDecraliteReturnVal.Add(oNewSetOfRows);
                }
            }
            return alDecraliteReturnVal;
        }
        /// <summary>
        /// Determines if the layer is visible, that is not in the list of excluded layers
        /// </summary>
        /// <param name="Value">Layer name</param>
        /// <returns>False if the layer is excluded, otherwise true</returns>
        private bool FindLayerVisible(string Value)
        {
            if (m_ExcludedLayers.Contains(Value))
            { return false; }

            return true;

        }
        #endregion
        /// <summary>
        /// This function returns true if a status of None is currently selected in the dgvParts datagrid view. 
        /// This function is used when the 'New' button is pressed in scheduler to determine what part group to add the new
        /// part to. 
        /// </summary>
        /// <returns>True if the selected row has a status of None</returns>
        private bool IsSelectedStatusNone()
        {
            bool b = false;
            int index = -1;

            // Get the currently selected row in dgvParts
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                // Only the first selected row is examined. With no selection, index stays -1 and
                // the method returns false.
                index = dgvParts.SelectedRows[0].Index;
            }
     
            if (index > -1)
            {
                // The row's Tag must hold a PurchasedPartsGroup, and a row with no tag gives
                // false.
                PurchasedPartsGroup oPartsGroup = (PurchasedPartsGroup)dgvParts.SelectedRows[0].Tag;
                if (oPartsGroup != null)
                {
                    // Determine if the item has PO status of None. For stock it has PO status of None
                    // or for non-stock it is a new item that wasn't saved yet.
                    if (oPartsGroup.Type == PurchaseOrderType.Stock)
                    {
                        // Stock groups are judged by the displayed text of the chStatus cell,
                        // which must read exactly "None".
                        b = Convert.ToString(dgvParts.Rows[index].Cells["chStatus"].Value) == "None";
                    }
                    else
                    {
                        b = oPartsGroup.IsNew;
                    }
                }
            }

            if (b && dgvParts.Rows.Count > 0) return true;

            return false;       
        }

        #region Create Electronic PO (POShopSeries)

        /// <summary>
        /// Returns false only when the order is unsaved, after telling the user. In every other
        /// case, including a cancelled save dialog, it returns true. Once a path is chosen, it
        /// writes a filtered drawing for each non-stock work order, builds the PO XML, and exports
        /// the grouped purchase report as RTF to the chosen path.
        /// </summary>
        private bool CreateElectronicPO()
        {           
            if (m_oPurchaseOrder.PurchaseOrderID == 0)
            {
                MessageBox.Show("In order to use Electronic File, you need to save your purchase order first.", "Electronic File", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            using (ViewPerformanceTimer timer = new ViewPerformanceTimer("CreateElectronicPO", "Finished creating the electronic PO XML"))
            {
                StreamWriter sw = null;
                Stream bomStream = null;
                
                SaveDialog.InitialDirectory = ".";
                SaveDialog.Filter = "RTF files (*.rtf)|*.rtf";
                SaveDialog.FilterIndex = 1;
                SaveDialog.FileName = "PO" + this.txtPurchaseOrderNumber.Text.ToString() + ".rtf";
                SaveDialog.OverwritePrompt = true;

                if (SaveDialog.ShowDialog(this) == DialogResult.OK )
                {
                    // sRDXFFileName is the RTF target, and only its folder is reused for the
                    // drawings and the temporary XML.
                    string sRDXFFileName = SaveDialog.FileName;

                    int i1Num = sRDXFFileName.LastIndexOf('\\') + 1;

                    // strip the file name, keeping the folder
                    string sFileName1 = sRDXFFileName.Remove(i1Num, sRDXFFileName.Length - (i1Num));

                    // The XML is built in memory in the shape PO, then PONUMBER and LINES with
                    // LINE children. It is written to disk only at the end, for the report.
                    StringBuilder output = new StringBuilder();
                    XmlWriter PO_XML = XmlWriter.Create(output, XmlSettingHelper.GetSettings());

                    PO_XML.WriteStartElement("PO");
                    PO_XML.WriteStartElement("PONUMBER");
                    PO_XML.WriteString(this.txtPurchaseOrderNumber.Text);
                    PO_XML.WriteEndElement();
                    PO_XML.WriteStartElement("LINES");

                    if (m_oPurchaseOrder.PurchaseOrderID != 0)
                    {
                        int workOrderNumbere = 0;
                        string sWO, sCustomer, sQty, sImageFile, strImage;                 
                        
                        // Stock groups are skipped, so each LINE describes a non-stock work order,
                        // with its quantity taken from the group.
                        foreach (PurchasedPartsGroup workOrders in m_oPurchaseOrder.PurchasedPartsGroups)
                        {//skip stock              
                            if (workOrders.Type != PurchaseOrderType.Stock)
                            {
                                // get the work order number from the work order
                                WorkOrder originalOrder = m_oDA.GetOriginalOrder( workOrders.LineItemID );
                                sWO = originalOrder.WorkOrderNumber;
                                sCustomer = originalOrder.ShippingName;
                                // get the quantity
                                sQty = workOrders.Quantity.ToString();
                                workOrderNumbere = workOrderNumbere + 1;
                                // Each work order's stored drawing stream is converted to prime
                                // containers, then exported again as a drawing limited to the
                                // tagged layers.
                                bomStream = m_oDA.GetPrimeStreamForWorkOrder(workOrders.LineItemID, ViewImagePullFrom.PrimeContainer);
                                ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF bomParser = new ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF();

                                // If the converter returns null, the tag list stays empty and
                                // DrawPrimesDXF is still called with it.
                                bomParser.PrimeContainers = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertStreamToPrimes(bomStream);
                                ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPrimeContainer;
                                ZALDETIA.Controls.RenderControl.Primes.LayerContainer oLayerContainer;
                                ArrayList oFilteredLayerTags = new ArrayList();
                                string exportedDXF="";

                                if (bomParser.PrimeContainers != null)
                                {
                                    for (int c = 0; c < bomParser.PrimeContainers.Count; c++)
                                    {
                                        oPrimeContainer = (ZALDETIA.Controls.RenderControl.Primes.PrimeContainer)bomParser.PrimeContainers[c];
                                        for (int l = 0; l < oPrimeContainer.oLayers.Count; l++)
                                        {
                                            oLayerContainer = (ZALDETIA.Controls.RenderControl.Primes.LayerContainer)oPrimeContainer.oLayers[l];
                                            // Only layers whose name contains "Glass" (a
                                            // case-sensitive IndexOf) or equals "Internal Grille"
                                            // are tagged, each with true. The tag list is passed
                                            // to DrawPrimesDXF.
                                            if ((oLayerContainer.sLayerName.IndexOf("Glass") >= 0) || (oLayerContainer.sLayerName == "Internal Grille"))
                                            {
                                                oFilteredLayerTags.Add(new ZALDETIA.Controls.RenderControl.LayerTag(oLayerContainer.sLayerName, true));
                                            }
                                        }
                                    }
                                }
                                exportedDXF = bomParser.DrawPrimesDXF( oFilteredLayerTags );
                                // The drawing is named after the work order number, placed in the
                                // chosen folder, and replaces any file of that name. It is written
                                // before the BOM check, so it exists even when the work order's
                                // LINE is left out.
                                sImageFile = sFileName1 + sWO + ".dxf";
                                if (File.Exists(sImageFile))
                                {
                                    File.Delete(sImageFile);
                                }
                                sw = new StreamWriter(sImageFile, false);
                                sw.Write(exportedDXF);
                                if (sw != null)
                                {
                                    sw.Close();
                                }
                                sw = null;
                                // The drawing stream is closed on each pass, so only one is open
                                // at a time.
                                if (bomStream != null)
                                {
                                    bomStream.Close();
                                }
                                bomStream = null;
                                bomParser = null;
                                strImage = m_oDA.GetBOMForLineItem(workOrders.LineItemID);
                                // An empty BOM string only triggers a warning. The work order gets
                                // no LINE element and the loop moves on.
                                if (strImage.Length == 0)
                                {
                                    ZALDETIABox.Show("Error getting BOM for WO " + sWO + ".  The rest of the order will continue to process", "Error", MessageBoxButtons.OK);
                                }
                                else
                                {
                                    XmlDocument docBOM = new XmlDocument();
                                    docBOM.LoadXml(strImage);
                                    XmlNode nodeQuery = (XmlNode)docBOM.DocumentElement;
                                    if (nodeQuery != null)
                                    {
                                        bool bBOMFound = false;
                                        // The BOM root's Value attribute must parse as a Guid
                                        // equal to the group's LineItemID. Otherwise the work
                                        // order is reported and skipped.
                                        if (new Guid(nodeQuery.Attributes.GetNamedItem("Value").Value) == workOrders.LineItemID)
                                        {
                                            bBOMFound = true;
                                            PO_XML.WriteStartElement("LINE");
                                            PO_XML.WriteStartElement("ID");
                                            PO_XML.WriteString(workOrders.PartOrder.ToString());
                                            PO_XML.WriteEndElement();
                                            PO_XML.WriteStartElement("SALESORDERNUMBER");
                                            PO_XML.WriteString(originalOrder.SalesOrderNumber); 
                                            PO_XML.WriteEndElement();
                                            PO_XML.WriteStartElement("WORKORDERNUMBER");
                                            PO_XML.WriteString(sWO);
                                            PO_XML.WriteEndElement();
                                            PO_XML.WriteStartElement("QUANTITY");
                                            PO_XML.WriteString(sQty);
                                            PO_XML.WriteEndElement();
                                            PO_XML.WriteStartElement("CUSTOMER");
                                            PO_XML.WriteString(sCustomer);
                                            PO_XML.WriteEndElement();

                                            // Each instruction becomes one text line "name -
                                            // value" inside a single INSTRUCTIONS element for the
                                            // line.
                                            DataTable dt = m_oDA.GetPartInstructions(workOrders.PartID);
                                            {
                                                PO_XML.WriteStartElement("INSTRUCTIONS");
                                                {
                                                    foreach (DataRow dr in dt.Rows)
                                                    {
                                                        string name = Convert.ToString(dr["Name"]);
                                                        string instructionValue = Convert.ToString(dr["InstructionValue"]);
                                                        try
                                                        {
                                                            // Numeric values are turned into fractions with a
                                                            // 0.015625 (1/64) step, rounded to the nearest. If
                                                            // parsing or conversion throws, the empty catch
                                                            // keeps the raw text, so a value such as "White" is
                                                            // written as is.
                                                            instructionValue = GeneralMath.ConvertDecimalToFraction(float.Parse(Convert.ToString(dr["InstructionValue"])), 0.015625f, GeneralMath.RoundDirection.Nearest);
                                                        }
                                                        catch { }

                                                        PO_XML.WriteString(name + " - " + instructionValue + "\n");
                                                    }
                                                }
                                                PO_XML.WriteEndElement();
                                            }
                                            PO_XML.WriteEndElement();
                                        }

                                        if (!bBOMFound)
                                        {
                                            ZALDETIABox.Show("Error finding the BOM for LineItemID " + workOrders.LineItemID.ToString() + ".  The remaining orders will still be processed.", "Error", MessageBoxButtons.OK);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // Closes LINES and then PO. Flushing before reading the builder ensures the
                    // whole document is in output.
                    PO_XML.WriteEndElement();
                    PO_XML.WriteEndElement();
                    PO_XML.Flush();
                    PO_XML.Close();

                    string exportedXML = output.ToString();

                    // A GUID file name keeps the temporary XML from clashing with files already in
                    // the folder. The file is deleted after the RTF export.
                    string sXMLFile = sFileName1 + Guid.NewGuid().ToString() + ".xml";
                    StreamWriter sw2 = new StreamWriter(sXMLFile);
                    sw2.Write(exportedXML);
                    sw2.Close();
                    
                    // The report reads the XML from the file path and runs. Its document is then
                    // exported as RTF to the path the user chose.
                    ActiveReportWrapper newReport = ActiveReportStandardReports.GetPurchaseReportGrouped(sXMLFile);
                    newReport.RunReport(false);
                    newReport.GetDocument().ExportRTFToFile(sRDXFFileName);
                    if (File.Exists(sXMLFile))
                    {
                        File.Delete(sXMLFile);
                    }
                }
            }
            return true;
        }

        #endregion

        #region Populates

       
        #region PO Ship Method		
        /// <summary>
        /// Appends each ship method's name as plain text. The list is not cleared first, so calling
        /// this twice repeats the entries.
        /// </summary>
        private void PopulatePOShipMethod()
        {
            //populate PO Ship Method Combo Box
            List<POShipMethod> alPOShipMethods = m_oDA.GetAllPOShipMethod();
            for (int i = 0; i < alPOShipMethods.Count; i++)
            {
                POShipMethod oTempPOShipMethod = (POShipMethod)alPOShipMethods[i];
                this.comboPOShipMethod.Items.Add(oTempPOShipMethod.Name);
            }
        }
        #endregion
        #region Currencies
        /// <summary>
        /// Populate Currencies Combo Box
        /// </summary>
        private void PopulateCurrencies(bool UseSoftDelCurrencies)
        {

            this.cboCurrencies.Items.Clear();
            int currencyID = 0;
            // GetCurrencies fills currencyID, which is then selected. When no currencies come
            // back, the combo stays empty and unbound.
            Dictionary<int, string> dictCurrencies = m_oDA.GetCurrencies(ref currencyID, UseSoftDelCurrencies);

            if (dictCurrencies.Count > 0)
            {
                cboCurrencies.DisplayMember = "Value";
                cboCurrencies.ValueMember = "Key";
                // Binding the dictionary makes the combo show each Value and makes SelectedValue
                // return the matching int Key.
                cboCurrencies.DataSource = new BindingSource(dictCurrencies, null);

                cboCurrencies.SelectedValue = currencyID;
            }
        }
        #endregion
        #region Free On Board
        /// <summary>
        /// Populate Free On Board Combo Box
        /// </summary>
        private void PopulateFreeOnBoard()
        {
            // The FreeOnBoard objects are added to Items directly, and DisplayMember makes the
            // combo show each one's Name. comboFOB_SelectedIndexChanged later casts SelectedItem
            // back to FreeOnBoard.
            comboFOB.DisplayMember = "Name";
            comboFOB.ValueMember = "FOBID";

            List<FreeOnBoard> alFOB = m_oDA.GetAllFreeOnBoard(true);
            for (int i = 0; i < alFOB.Count; i++)
            {
                FreeOnBoard oFOB = (FreeOnBoard)alFOB[i];

                this.comboFOB.Items.Add(oFOB);
            }
        }
        #endregion
        #endregion

        #region ControlChange
        #region Vendor

        /// <summary>
        /// Sets the vendor and tooltip on the form based on the selected 
        ///     item in the combo box for the vendors.
        /// </summary>
        private void SetFieldsFromSelectedVendor()
        {
            // With a vendor selected, copies its name, ID and fax/email method and clears
            // m_alPartsWithDescription. With none, the vendor and shipment fields on the order are
            // reset to empty and zero.
            if (this.cboVendors.SelectedItem != null)
            {
                POVendor oVendor = (POVendor)this.cboVendors.SelectedItem;
                m_sSelectedVendor = oVendor.Name;
                m_oPurchaseOrder.VendorID = oVendor.VendorID;
                this.m_alPartsWithDescription.Clear();

                m_iPOFaxEmailMethod = oVendor.POFaxEmailMethod;

                toolTip1.SetToolTip(this.cboVendors, oVendor.ToString());
            }
            else
            {
                m_sSelectedVendor = string.Empty;
                m_oPurchaseOrder.VendorID = 0;
                m_oPurchaseOrder.VendorShipmentID = 0;
                m_oPurchaseOrder.VendorShipmentName = string.Empty;
                toolTip1.SetToolTip(cboVendors, string.Empty);
            }
        }

        /// <summary>
        /// Reacts to vendor changes outside the initial load, although the choose-shipment button
        /// is updated even during that load. When a different vendor replaces an existing one, the
        /// user's answer decides the outcome. Yes clears the vendor cost list, applies the vendor
        /// and marks the order dirty. No applies the vendor fields without marking the order dirty
        /// or calling VendorChanged. Cancel puts the old vendor back in the combo.
        /// </summary>
        private void cboVendors_SelectedIndexChanged(object sender, EventArgs e)
        {
            // We don't want this method to run when setting the initial data on the PO
            if (!m_InitialLoadInProgress)
            {
                bool bShouldSetVendorOnPO = true;

                if (this.cboVendors.SelectedItem != null)
                {
                    POVendor newSelectedVendor = (POVendor)this.cboVendors.SelectedItem;

                    //  check if the PO's vendor has been set and if the user is deliberately changing the vendor
                    if (m_oPurchaseOrder.HasVendor && newSelectedVendor.VendorID != m_oPurchaseOrder.VendorID)
                    {
                        // This flag is set as soon as the vendor differs, whatever the user
                        // answers.
                        m_bRunRefreshPpgAtNextPopulate = true;

                        // Ask the user if they want to reset the PPGs
                        List<string> hasOptions = new List<string>();
                        StringBuilder messageText = new StringBuilder();
                        messageText.Append("The vendor is being changed. Would you like to reset the existing grouping rules, ");
                        hasOptions.Add("costs");
                        hasOptions.Add("expected date");
                        if (m_oDA.SchedulerConfiguration.LandedCosts)
                        {
                            hasOptions.Add("landed costs");
                        }
                        if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                        {
                            hasOptions.Add("discounts");
                        }
                        // Joins the options with commas and puts "and " before the last one. Four
                        // options give "costs, expected date, landed costs, and discounts", and
                        // two give "costs, and expected date".
                        for (int i = 0; i < hasOptions.Count; ++i)
                        {
                            if (i == hasOptions.Count - 1)
                            {
                                messageText.Append("and ");
                            }
                            messageText.Append(hasOptions[i]);
                            if (i != hasOptions.Count - 1)
                            {
                                messageText.Append(", ");
                            }
                        }
                        messageText.Append(" on the purchase order and use the values from the new vendor?");
                        DialogResult result = MessageBox.Show(messageText.ToString(), this.ParentForm.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

                        /*
                         * if user cancels, do not let him keep the new vendor selection
                         */
                        if (result != DialogResult.Yes)
                        {
                            bShouldSetVendorOnPO = false;
                            if (result == DialogResult.Cancel)
                            {
                                // Reselecting the old vendor raises this handler again. On that
                                // pass the vendor matches the order's, so it takes the else branch
                                // and does not mark the order dirty.
                                foreach (POVendor oTempVendor in this.cboVendors.Items)
                                {
                                    if (oTempVendor.VendorID == m_oPurchaseOrder.VendorID)
                                    {
                                        this.cboVendors.SelectedItem = oTempVendor;
                                        break;
                                    }
                                }
                            }
                        }

                        /*
                         * if the user does not cancel, apply the new vendor selection
                         */
                        if (result != DialogResult.Cancel)
                        {
                            if (result == DialogResult.Yes)
                            {
                                // clear vendor description and vendor cost list on the PO
                                m_alPartsWithVendorDescAndCost.Clear();
                            }
                            this.SetFieldsFromSelectedVendor();
                        }
                    }
                    else
                    {
                        // Reached when the vendor is unchanged or the order had none. Only a first
                        // vendor assignment marks the order dirty and calls VendorChanged.
                        if (m_oPurchaseOrder.HasVendor)
                        {
                            bShouldSetVendorOnPO = false;
                        }
                        SetFieldsFromSelectedVendor();
                    }
                }
                else
                {
                    // if the user did not select a vendor, clear the vendor cost history and set based on null vendor
                    m_alPartsWithVendorDescAndCost.Clear();
                    SetFieldsFromSelectedVendor();
                }

                // if it should set the vendor, set is dirty to true and handle the vendor change
                if (bShouldSetVendorOnPO)
                {
                    this.SetFlagIsDirty(true);
                    VendorChanged();
                }
            }

            btnChooseVendorShipment.Enabled = cboVendors.SelectedItem != null;
        }
        #endregion	
        private void comboPOShipMethod_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.SetFlagIsDirty(true);
            // The order is marked dirty even for empty text, but ShippingMethod is only
            // overwritten by non-empty text.
            if (comboPOShipMethod.Text.Length > 0)
                this.m_oPurchaseOrder.ShippingMethod = this.comboPOShipMethod.Text;
        }
        #region Expected Date
        private void dtpExpectedDate_ValueChanged(object sender, EventArgs e)
        {
            this.SetFlagIsDirty(true);
            this.m_oPurchaseOrder.ExpectedDate = this.dtpExpectedDate.Value;
        }
        #endregion
        #region Shipping Cost
        /// <summary>
        /// Does nothing when landed costs are enabled. Otherwise the text is parsed as a decimal
        /// after removing any "$", so "$12.50" gives 12.5. Empty or unparsable text stores
        /// double.MinValue as the shipping cost, and then the totals are recalculated.
        /// </summary>
        private void txtShippingCost_TextChanged(object sender, EventArgs e)
        {
            if (!m_oDA.SchedulerConfiguration.LandedCosts)
            {
                this.SetFlagIsDirty(true);

                double shipCost = double.MinValue;
                if (txtShippingCost.Text.Length > 0)
                {
                    decimal parsedShipCost;
                    if (decimal.TryParse(txtShippingCost.Text.Replace("$", ""), out parsedShipCost))
                    {
                        shipCost = (double)parsedShipCost;
                    }
                }
                m_oPurchaseOrder.ShippingCost = shipCost;
                CalculateTotalPartCost();
            }
        }
        #endregion
        #region FOB
        private void comboFOB_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.SetFlagIsDirty(true);

            // The FOB fields change only when an item is selected, but clearing the selection
            // still marks the order dirty.
            if (comboFOB.SelectedItem != null)
            {
                FreeOnBoard oFOB = (FreeOnBoard)comboFOB.SelectedItem;
                this.m_oPurchaseOrder.FreeOnBoardID = oFOB.FOBID;
                this.m_oPurchaseOrder.FreeOnBoardName = oFOB.Name;
            }
        }
        #endregion

        #region POStatusChange
        /// <summary>
        /// Moving into Canceled from any other status needs confirmation, unless a group cancel is
        /// already running. Declining restores the previous status and returns before anything on
        /// the order changes. A confirmed cancel cancels all parts, then saves and closes the form
        /// at the end of this handler.
        /// </summary>
        private void comboStatus_SelectedIndexChanged(object sender, EventArgs e)
        {
            //confirm allowing the cancelation
            if (_previousPoStatus != PurchasedPartStatusEnum.Canceled &&
                IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Canceled) && !_currentlyCancelingPPG)
            {
                // we want to explicitly let the user know that the selection of canceling will update all the PPG(above) statuses. 
                if (MessageBox.Show("The purchase order and all unreceived lines will be canceled. To ensure the PO and all lines are in the correct status, the form will Save and close. Reopen the PO to make further changes.", "Confirm cancel purchase order", MessageBoxButtons.OKCancel) != DialogResult.OK)
                {
                    SelectComboStatusEnumValue(_previousPoStatus);
                    return;
                }
            }

            // dummy records that a cancel happened, so save-and-close runs only after the status
            // bookkeeping below has finished.
            bool dummy = false;
            this.SetFlagIsDirty(true);
            CheckStatusPO();
            if (comboStatus.SelectedItem != null)
            {
                if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Closed))
                {
                    m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Closed;

                    // Only a Closed selection made by the user, not one set by code, is recorded
                    // as a manual close.
                    if (m_bChangingPOStatusInCode == false)
                    {
                        m_bPOWasManuallySetToClosed = true;
                    }
                }
                else if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.FullyReceived))
                {
                    // We check if the PO was previously closed or fully received
                    if (m_oPurchaseOrder.PreviousStatus == PurchasedPartStatusEnum.Closed ||
                    m_oPurchaseOrder.PreviousStatus == PurchasedPartStatusEnum.FullyReceived)
                    {
                        // if it was, set it to FullyReceived
                        m_oPurchaseOrder.Status = PurchasedPartStatusEnum.FullyReceived;
                    }
                    else
                    {
                        // show a message to the user with that information
                        ZALDETIABox.Show("This status is only available for purchase orders that have already been saved in the closed status.", "Error");
                    }
                }
                else if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Canceled) && _previousPoStatus != PurchasedPartStatusEnum.Canceled && !_currentlyCancelingPPG)
                {
                    CancelAllParts();
                    dummy = true;
                }
                else
                {
                    // Any other status is mapped from the combo's display text back to the enum.
                    m_oPurchaseOrder.Status = GetEnumValueFromDisplayString<PurchasedPartStatusEnum>(comboStatus.SelectedItem.ToString());
                }

            }
            // Vendor, branch and currency can be changed only while the order is not Closed.
            cboVendors.Enabled = cboBranches.Enabled = cboCurrencies.Enabled = !(m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Closed);

            // The acceptance checkbox shows only when receiving thresholds are on and the order
            // has an AwaitingAcceptance value.
            chkReceptionsAccepted.Visible = m_oDA.SchedulerConfiguration.EnablePurchaseOrderReceivingThresholds && m_oPurchaseOrder.AwaitingAcceptance.HasValue;


            // The new selection becomes the baseline for the next change, and the cancel
            // confirmation compares against it.
            _previousPoStatus = GetEnumValueFromDisplayString<PurchasedPartStatusEnum>(comboStatus.SelectedItem.ToString());
            if (dummy)
            {
                this.btnSaveAndClose_Click(null, null);
            }
        }

        /// <summary>
        /// Sets whether the purchase order has unsaved changes and updates the print/fax and vendor EDI buttons.
        /// </summary>
        /// <param name="isDirty">True if the purchase order has unsaved changes</param>
        private void SetFlagIsDirty(bool isDirty)
        {
            // The flag is stored before the buttons are recomputed, because both expressions read
            // it.
            m_bIsPODirty = isDirty;

            //print fax button is only enabled for saved purchase orders without unsaved changes
            this.btnPrintFax.Enabled = m_bUnapprovedStatusFlag && m_bSetPrintSecurity && !m_bIsPODirty && m_oPurchaseOrder != null && m_oPurchaseOrder.PurchaseOrderID != 0;

            // The EDI button is updated only for vendors with integration info; otherwise it keeps
            // its current state.
            if (m_VendorHasIntegrationInfo)
            {
                btnVendorEDI.Enabled = !m_bIsPODirty && m_bAllowVendorEDI && m_bUnapprovedStatusFlag;
            }
        }
        #endregion
        #endregion

        /// <summary>
        /// Finds parts whose received quantity differs from the ordered quantity and that are not
        /// Closed. For each one not already in m_alVariance (matched by PurchasedPartID), it builds
        /// a POVariance. The new entries are then merged into m_alVariance by line number.
        /// </summary>
        private void GetVarianceForPO()
        {
            List<POVariance> la_Dirty = new List<POVariance>();

            foreach (PurchasedPartsGroup grp in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                foreach (PurchasedPart oPart in grp.PurchasedParts)
                {
                    // Parts that are fully received or closed produce no variance.
                    if (oPart.Quantity != oPart.QuantityReceived && oPart.Status != PurchasedPartStatusEnum.Closed)
                    {
                        bool b_hasVariance = false;
                        if (m_alVariance != null && m_alVariance.Count > 0)
                        {
                            for (int i = 0; i < m_alVariance.Count; i++)
                            {
                                if (m_alVariance[i].PurchasedPartID == oPart.PurchasedPartID)
                                {
                                    b_hasVariance = true;
                                    break;
                                }
                            }
                        }
                        if (!b_hasVariance)
                        {
                            POVariance oVariance = new POVariance();
                            // Stock groups report PartOrder plus one as the line number, and other
                            // groups report PartOrder itself.
                            if (grp.Type == PurchaseOrderType.Stock)
                                oVariance.LineNumber = (grp.PartOrder + 1).ToString();
                            else
                                oVariance.LineNumber = (grp.PartOrder).ToString();
                            oVariance.PurchasedPartID = oPart.PurchasedPartID;
                            oVariance.Code = grp.PartCode;
                            // The quantity is received minus ordered. 10 ordered and 7 received
                            // gives -3 with sign "-", and 10 ordered and 12 received gives 2 with
                            // "+".
                            oVariance.QtyOrdered = oPart.QuantityReceived - oPart.Quantity;
                            oVariance.QtyDefault = oPart.QuantityReceived - oPart.Quantity;
                            if (oVariance.QtyOrdered < 0)
                                oVariance.QtyVariance = "-";
                            else
                                oVariance.QtyVariance = "+";
                            oVariance.PurchaseUoM = grp.PurchaseUoM;
                            oVariance.StockUoM = oPart.StockUoM;
                            oVariance.ConversionFactor = grp.ConversionFactor;

                            oVariance.isStock = (grp.Type == PurchaseOrderType.Stock);
                            oVariance.IsNewItem = IsNewItem(grp);
                            oVariance.Variance = null;

                            la_Dirty.Add(oVariance);
                        }
                    }
                }
            }

            //If there weren't any variances in the list then use the new list
            if (m_alVariance == null || m_alVariance.Count == 0)
            {
                m_alVariance = la_Dirty;
            }
            else
            {
                //Compare to previous received and add any new variances
                if (la_Dirty.Count > 0)
                {
                    List<POVariance> la_temp = new List<POVariance>();
                    int marker = -1;
                    for (int j = 0; j < m_alVariance.Count; j++)
                    {
                        for (int k = marker + 1; k < la_Dirty.Count; k++)
                        {
                            if (int.Parse(m_alVariance[j].LineNumber) > int.Parse(la_Dirty[k].LineNumber))
                            {
                                la_temp.Add(la_Dirty[k]);
                                marker = k;
                            }
                        }
                        la_temp.Add(m_alVariance[j]);
                        if (j == (m_alVariance.Count - 1) && la_temp.Count != (la_Dirty.Count + m_alVariance.Count))
                        {
                            for (int m = marker + 1; m < la_Dirty.Count; m++)
                            {
                                la_temp.Add(la_Dirty[m]);
                            }
                        }
                    }
                    m_alVariance = la_temp;
                }
            }
        }
    }
}
