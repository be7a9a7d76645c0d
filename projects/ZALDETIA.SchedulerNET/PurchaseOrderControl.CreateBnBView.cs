/*
 * Saves, validates, prints and exports the purchase order held in m_oPurchaseOrder, using m_oDA
 * for data access and m_oSchedulerConfig for schema and feature switches. SavePO saves any
 * variance, then calls SavePurchaseOrder, which reads the form controls into one
 * m_oPurchaseOrder.Save call, and then requests a record lock if none is held. ValidateForm checks
 * the form and the order lines in a fixed order and can change comboStatus to "Closed", which
 * SavePurchaseOrder later maps back to the enum. CreateBnBView writes the lines to a CSV file
 * through a configured view, and CreateDFXFile writes one DXF and one text file per combined line.
 */
using System;
using System.IO;
using System.Resources;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using ZALDETIA.Errorhandler;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.Data;
using ZALDETIA.View;
using TormeVex;
using ZALDETIA.InventoryManager;
using TormeVex.Inventory;
using TormeVex.Scheduling;


namespace ZALDETIA.SchedulerNET
{
	public partial class PurchaseOrderControl : System.Windows.Forms.UserControl
	{
		#region Buttons/AddRemovePart
		/// <summary>
		/// Takes the first view whose Name equals the configured BnBView name and builds the whole
		/// CSV in memory before writing it. Each line of the combined parts list becomes one row.
		/// For example, a view with fields A and B gives the header
		/// "PONumber,LineNumber,Warehouse,DateRequired,A,B".
		/// </summary>
		private void CreateBnBView()
		{
			ArrayList views = m_oDA.GetAllViews();
			IView oBnBView = null;
			for(int i = 0; i < views.Count; i++)
			{
				if(((IView)views[i]).Name == m_oSchedulerConfig.BnBView)
				{
					oBnBView = (IView)views[i];
					break;
				}
			}

			// The export needs this vendor's ID to equal the VendorID stored on the order. A
			// missing view, a missing vendor or a mismatch all lead to the same message in the
			// else branch.
			TormeVex.Inventory.Vendor oVendor = m_oDA.GetVendorInv(System.Convert.ToString(this.GetVendor()));
			string sFileContent = string.Empty;

			// These statuses are passed only to the special-order lookup in the non-stock branch.
			ArrayList alPurchasedPartStatuses = new ArrayList();
			alPurchasedPartStatuses.Add(PurchasedPartStatusEnum.Entered);
			alPurchasedPartStatuses.Add(PurchasedPartStatusEnum.None);
			alPurchasedPartStatuses.Add(PurchasedPartStatusEnum.Outstanding);
			alPurchasedPartStatuses.Add(PurchasedPartStatusEnum.Closed);
			alPurchasedPartStatuses.Add(PurchasedPartStatusEnum.PartiallyReceived);

			if((oBnBView != null) && (oVendor != null) && (oVendor.ID == this.m_oPurchaseOrder.VendorID))
			{
				System.Windows.Forms.SaveFileDialog oSaveFileDialog = new System.Windows.Forms.SaveFileDialog();
				oSaveFileDialog.InitialDirectory = @".";
				oSaveFileDialog.Filter = "CSV files (*.csv)|*.csv";
				oSaveFileDialog.FilterIndex = 1;
				// Suggests a default name such as "PO1234.csv" for purchase order number 1234.
				oSaveFileDialog.FileName = "PO" + txtPurchaseOrderNumber.Text + ".csv";
				oSaveFileDialog.OverwritePrompt = true;
				
				System.Windows.Forms.DialogResult result = oSaveFileDialog.ShowDialog(this);
				// Cancelling the dialog, or leaving the name empty, writes nothing and shows no
				// message.
				if(result == System.Windows.Forms.DialogResult.OK && oSaveFileDialog.FileName != string.Empty)
				{
					string sFileName = oSaveFileDialog.FileName;
					sFileContent += "PONumber,LineNumber,Warehouse,DateRequired,";
					foreach(ViewField oViewField in oBnBView.Fields)
					{
						sFileContent += oViewField.Name + ",";
					}
					// Drops the trailing comma before the newline, so "…,A,B," becomes "…,A,B\n".
					// With no view fields, it removes the comma after DateRequired instead.
					sFileContent = sFileContent.Substring(0, sFileContent.Length - 1) + "\n";
                    int iLineCounter = 1;
                    // Identical parts are merged first, so LineNumber counts merged lines from 1,
                    // not the parts in the grid.
                    foreach (PurchasedPart oPurchasedPart in PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts))
                    {
                        // Looks up the same branch for every line and reads Rows[0], so the lookup
                        // must return at least one row.
                        DataRow row = m_oDA.GetBranch(m_oPurchaseOrder.ShippingAddressID).Rows[0];
                        string sBranchName = row["Name"].ToString();
                        sFileContent += m_oPurchaseOrder.PurchaseOrderNumber + "," + iLineCounter.ToString() + "," + sBranchName + "," + m_oPurchaseOrder.ExpectedDate.ToShortDateString() + ",";
                        // Each line fills its own clone of the view, and only the clone's first
                        // view item is written out.
                        IView oStatefulView = oBnBView.CloneMe();

                        // Stock lines look up by PartID and fall back to ItemMasterID. When both
                        // are unset (the empty Guid string or "0"), no lookup runs and the row has
                        // only the four leading columns.
                        if (this.isStock)
                        {
                            if (oPurchasedPart.PartID != Guid.Empty.ToString() && oPurchasedPart.PartID != "0")
                            {
                                m_oDA.GetOrderPartViewItems(oStatefulView, oPurchasedPart.PartID, m_oPurchaseOrder.VendorID);
                            }
                            else if (oPurchasedPart.ItemMasterID != Guid.Empty.ToString() && oPurchasedPart.ItemMasterID != "0")
                            {
                                m_oDA.GetOrderPartViewItems(oStatefulView, oPurchasedPart.ItemMasterID, m_oPurchaseOrder.VendorID);
                            }
                        }
                        else
                        {
                            m_oDA.GetSpecialOrderPartViewItems(oStatefulView, alPurchasedPartStatuses, null, oPurchasedPart.PartID, oPurchasedPart.PartSequenceID, m_oPurchaseOrder.VendorID);
                        }

                        // Commas inside values become semicolons so the columns stay aligned, for
                        // example "10,5" is written as "10;5". When no view item was found, the
                        // row ends right after the DateRequired comma.
                        if (oStatefulView.ViewItems.Count > 0)
                        {
                            for (int j = 0; j < ((ViewItem)oStatefulView.ViewItems[0]).Fields.Count; j++)
                            {
                                IViewValue oViewField = ((ViewItem)oStatefulView.ViewItems[0]).Fields[j];

                                sFileContent += oViewField.Value.Replace(",", ";");
                                if (j < ((ViewItem)oStatefulView.ViewItems[0]).Fields.Count - 1)
                                {
                                    sFileContent = sFileContent + ",";
                                }
                            }
                        }
                        // Rows end with a bare "\n", not Environment.NewLine.
                        sFileContent += "\n";
                        iLineCounter++;
                    }

					// write to file
					FileInfo fw = new FileInfo(sFileName);
					// CreateText overwrites an existing file. The dialog has already asked the
					// user through OverwritePrompt.
					TextWriter tw = fw.CreateText();
					tw.Write(sFileContent);
					tw.Close();

				}
			}
			else
			{
				ZALDETIABox.Show("No match view for B && B View \nNo B && B File Generated.", "B & B View", MessageBoxButtons.OK);
			}
		}

		/// <summary>
		/// Saves any variance first, then the order. SavePurchaseOrder catches its own exceptions,
		/// so the lock request below runs whether or not the save got through.
		/// </summary>
		public void SavePO()
		{
			if(m_alVariance != null)
				m_oDA.SaveVariance(m_alVariance);

			SavePurchaseOrder();

			// Both the empty Guid string and "0" (the FENMERO schema form) mean that no lock is
			// held. A granted lock is remembered in m_LockID and flagged through m_UnlockOnClose.
			if(m_LockID == Guid.Empty.ToString() || m_LockID == "0")
			{
				LockInfo lockInfo = IxraRa.RequestLock(m_oSchedulerConfig, m_oAppObject.User.UserID.ToString(), 
					"CalnoVio", MasterTables.PurchaseOrder, m_oPurchaseOrder.POID, true);

				if(lockInfo != null)
				{
                    m_UnlockOnClose = true;
					m_LockID = lockInfo.LockID;
				}
			}

			btnPrintFax.Enabled = m_bSetPrintSecurity;
		}

		/// <summary>
		/// Gathers the order's values from the controls, fills in schema-specific "unset" IDs, and
		/// passes everything to m_oPurchaseOrder.Save. Any exception, including a failed
		/// conversion, is shown in the ErrorHandler dialog.
		/// </summary>
		public void SavePurchaseOrder()
		{	
			this.Cursor = Cursors.WaitCursor;
			try
			{	
				string sAddressID = Guid.Empty.ToString();

				if(m_oSchedulerConfig.UseFENMEROSchema)
				{
					// "0" replaces the empty Guid as the unset ID on the FENMERO schema. A selected
					// branch overrides it below.
					sAddressID = "0";
				}
				// A non-silent save reads the first selected branch; ValidateForm refuses to pass
				// when none is selected. A silent save looks for the branch whose text matches
				// m_sSelectedLocation, and if none matches the unset default is kept.
				if (this.m_bNotSilentSave) 
				{
					sAddressID = System.Convert.ToString(lvwBranches.SelectedItems[0].Tag);
				}
				else
				{
					if(!this.m_sSelectedLocation.Equals(string.Empty))
					{
						foreach(ListViewItem item in this.lvwBranches.Items)
						{				
							if(item.Text.Equals(this.m_sSelectedLocation))
							{
								sAddressID = System.Convert.ToString(item.Tag);
								break;
							}
						}
					}
				}

				// -9999 is passed to Save when no shipping cost is entered or when landed costs
				// are on. Otherwise the text is parsed with Convert.ToDecimal in the current
				// culture.
				double dShippingCost = -9999;

				if(txtShippingCost.Text.Length > 0)
				{
					if(!m_oSchedulerConfig.LandedCosts)
						dShippingCost = (double)System.Convert.ToDecimal(txtShippingCost.Text);
				}
				
				// Links each pending inventory item to the selected vendor.
				// CreateItemRelationToVendor skips items that already have a link.
				if(m_bCreateItemReleationToVendor && m_aInventoryItems != null)
				{
					for(int i = 0; i < m_aInventoryItems.Count; i++)
					{
						CreateItemRelationToVendor((InventoryItem)m_aInventoryItems[i], (Vendor)cboVendors.SelectedItem);
					}
				}

				PurchasedPartStatusEnum ePurchaseStatus;
				// ValidateForm may set SelectedItem to the string "Closed", which cannot be cast
				// to the enum. That case is therefore mapped by its text.
				if(this.comboStatus.SelectedItem.ToString() != "Closed")
				{
					ePurchaseStatus = (PurchasedPartStatusEnum)this.comboStatus.SelectedItem;
				}
				else
					ePurchaseStatus = PurchasedPartStatusEnum.Closed;
				
				// Save may give the order a new number. The old one is kept for the comparison
				// after the save.
				int iOldPONumber = m_oPurchaseOrder.PurchaseOrderNumber;

				string sVendorID = Guid.Empty.ToString();

				if(m_oSchedulerConfig.UseFENMEROSchema)
				{
					sVendorID = "0";
				}
				// A previously known m_gVendorID is used only when no vendor is selected in the
				// combo. Both branches overwrite the schema default set just above.
				if(cboVendors.SelectedItem == null && m_gVendorID != Guid.Empty.ToString() && m_gVendorID != "0")
				{
					sVendorID = m_gVendorID;
				}
				else
					sVendorID = ((Vendor)cboVendors.SelectedItem).VendorID;

				string sFOBPointID = Guid.Empty.ToString();
				string sFOBDescription = "";

				if(m_oSchedulerConfig.UseFENMEROSchema)
				{
					sFOBPointID = "0";
				}
				// Without a selected FOB point, the unset ID and an empty description are saved.
				if(this.comboFOB.SelectedItem != null)
				{
					sFOBPointID = ((FreeOnBoard)this.comboFOB.SelectedItem).FOBID;
					sFOBDescription = ((FreeOnBoard)this.comboFOB.SelectedItem).Name;
				}

                if (this.cboCurrencies.SelectedValue != null)
                {
                    this.m_oPurchaseOrder.CurrencyID = Convert.ToInt32(cboCurrencies.SelectedValue);
                    this.m_oPurchaseOrder.CurrencyName = cboCurrencies.Text;
                }
				// The outstanding flag is taken from the checkbox only while the checkbox is
				// enabled.
				if (this.chkOutstanding.Enabled)
					m_oPurchaseOrder.IsOutstanding = this.chkOutstanding.Checked;
				
				// IsSent is nullable. It stays null for an order that never had a value while the
				// box is unchecked, and is otherwise set from the box.
				if (m_oPurchaseOrder.IsSent.HasValue || chkSent.Checked)
				{
					m_oPurchaseOrder.IsSent = chkSent.Checked;
				}

				// An unchecked vendor hold date is passed as DateTime.MinValue. Currency,
				// outstanding, landed costs and sent are read back from the order object set
				// above.
				m_oPurchaseOrder.Save(sVendorID, 
									sAddressID, 
									this.comboPOShipMethod.Text, 
									this.dtpExpectedDate.Value, 
									dShippingCost,
									this.m_oPurchaseOrder.PurchasedParts,
									ePurchaseStatus, 
									this.isStock,
									HasPOChanged(),
									sFOBPointID,
									sFOBDescription,
									this.txtVendorInvoice.Text,
                                    this.m_bInternalRequisition,
                                    this.txtComment.Text,
                                    dtpVendorHoldDate.Checked ? dtpVendorHoldDate.Value : DateTime.MinValue,
									m_oPurchaseOrder.CurrencyID,
									m_oPurchaseOrder.IsOutstanding,
									m_oPurchaseOrder.LandedCosts,
									m_oPurchaseOrder.IsSent);

				
				this.Cursor = Cursors.Default;

				// When Save changed the number, for example from 1005 to 1012, the label is
				// refreshed and the user is told the new number.
				if(iOldPONumber != m_oPurchaseOrder.PurchaseOrderNumber)
				{
					PopulatePurchaseOrderLabel();
					ZALDETIABox.Show(string.Format("The original Purchase Order Number '{0}' have expired. The Purchase Order have been saved with new number '{1}'", 
						iOldPONumber, m_oPurchaseOrder.PurchaseOrderNumber), "Information", MessageBoxButtons.OK);
				}

				// Reached only when no exception was thrown, so a failed save leaves the control
				// marked dirty.
				SetFlagIsDirty(false);
			}
			catch(Exception ex)
			{
				ErrorHandler eh = new ErrorHandler(ex);
				eh.ShowDialog();
				eh.Dispose();
			}
		}

		/// <summary>
		/// Builds the link from the inventory item, using its Code as both the product code and the
		/// vendor part number, with zero cost and an empty description. It is added only when no
		/// vendor part already exists for this item and vendor, so repeated saves do not add
		/// duplicates.
		/// </summary>
		private void CreateItemRelationToVendor(InventoryItem oInventoryItem, Vendor oVendor)
		{
			VendorPart oVendorPart		= new VendorPart();

			oVendorPart.ItemID			= oInventoryItem.ItemID;
			oVendorPart.Group			= oInventoryItem.GroupName;
			oVendorPart.ProductCode		= oInventoryItem.Code;
			oVendorPart.Category		= oInventoryItem.Category;
			oVendorPart.VendorPartNumber	= oInventoryItem.Code;
			oVendorPart.VendorPartDescription = string.Empty;
			oVendorPart.Cost			= 0;
			oVendorPart.VendorName		= oVendor.Name;
			oVendorPart.VendorID		= oVendor.VendorID;

			VendorPartList oVendorParts = m_oDA.GetVendorPartBasedOnVendorAndItem(oVendorPart.ItemID, oVendorPart.VendorID);
			if(oVendorParts.Count == 0)
			{
				m_oDA.AddVendorPartForItem(oVendorPart);
			}
		}

		/// <summary>
		/// The chooser forwards print, view and fax requests to PurchasingReportingLogic. An OK
		/// result marks the order as sent in the database, on the object and on the checkbox.
		/// </summary>
		public void PrintPurchaseOrder()
		{
			ArrayList aReports = m_oDA.GetReports(SchedulerActiveReportTypes.PurchasingForm);

			PurchasingReportingLogic purchasingReportingLogic = new PurchasingReportingLogic(
				m_oDA, 
				m_oPurchaseOrder, 
				sAppPath, 
				m_oSchedulerConfig,
				m_oIcon,
				m_oAppObject,
                m_iPOFaxEmailMethod);

            ReportChooser oReportChooser = new ReportChooser(aReports, true, true);
			oReportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(purchasingReportingLogic.PrintReports);
			oReportChooser.ViewReport += new ReportChooser.OnViewReportHandler(purchasingReportingLogic.ViewReport);
			oReportChooser.FaxReports += new ReportChooser.OnFaxReportsHandler(purchasingReportingLogic.FaxReports);

            if (oReportChooser.ShowDialog(this) == DialogResult.OK)
            {
                List<string> lstPOIds = new List<string>();
                lstPOIds.Add(m_oPurchaseOrder.POID);
                m_oDA.UpdateSentFlagForPurchaseOrders(lstPOIds, true);
                m_oPurchaseOrder.IsSent = true;
                chkSent.Checked = true;
            }

            oReportChooser.Dispose();
		}
		#endregion

		#region Validation
		/// <summary>
		/// Runs its checks in order. The first failure focuses the related control, shows a message
		/// and returns false. The PartiallyReceived check can instead change comboStatus to
		/// "Closed" and let validation continue.
		/// </summary>
		private bool ValidateForm()
		{
			if(cboVendors.SelectedIndex <= -1)
			{
				cboVendors.Focus();
				ZALDETIABox.Show("Vendor is not selected", "Warning", MessageBoxButtons.OK);
				return false;
			}

			if(this.lvwBranches.SelectedItems.Count <= 0)
			{
				this.lvwBranches.Focus();
				ZALDETIABox.Show("Ship to location is not selected", "Warning", MessageBoxButtons.OK);
				return false;
			}
			
			if(this.txtShippingCost.Text.Length > 0)
			{
				// A non-numeric cost is accepted when landed costs are on, because
				// SavePurchaseOrder ignores the text in that case.
				if(!PurchaseOrderControl.IsNumeric(this.txtShippingCost.Text) && !m_oSchedulerConfig.LandedCosts)
				{
					this.txtShippingCost.Focus();
					ZALDETIABox.Show("Shipping cost is not a valid number", "Warning", MessageBoxButtons.OK);
					return false;
				}
			}

			if(this.comboStatus.SelectedItem != null && m_oPurchaseOrder.PurchasedParts != null)
			{
				foreach(PurchasedPart part in this.m_oPurchaseOrder.PurchasedParts)
				{
					// Zero quantities are allowed only on lines flagged for deletion.
					if(part.Quantity == 0 && !part.isFlaggedForDeletion)
					{
						this.dgvParts.Focus();
						ZALDETIABox.Show("All parts must have a quantity greater than 0 to be ordered", "Warning", MessageBoxButtons.OK);
						return false;
					}
					
					// Maximum order quantities are checked only for Entered orders with a vendor
					// set. double.MaxValue means no limit was found.
					if (this.m_oPurchaseOrder.PurchasedPartStatusEnum == PurchasedPartStatusEnum.Entered)
					{
						double dMaxOrderQuantity = double.MaxValue;
						if (this.m_oPurchaseOrder.VendorID != Guid.Empty.ToString() && this.m_oPurchaseOrder.VendorID != "0")
						{
							dMaxOrderQuantity = m_oDA.GetVendorPartMaxOrderQuantity(this.m_oPurchaseOrder.VendorID, part.VendorPartNumber, part.ItemMasterID);
						}

						if (dMaxOrderQuantity != double.MaxValue)
						{
							// Scales the limit into this line's units. For example, a limit of 100
							// with ConversionFactor 12 and DefaultPurchaseConversionFactor 1 gives
							// 8.33, so a quantity of 9 exceeds it.
							dMaxOrderQuantity /= part.ConversionFactor / part.DefaultPurchaseConversionFactor;
							if (part.Quantity > dMaxOrderQuantity)
							{
								// When exceeding the limit is allowed, the user can confirm and go
								// on. Otherwise the save is stopped.
								if (!m_bCannotExceedMaxOrderQuantity)
								{
									DialogResult resPurchaseExceedDialogResult = MessageBox.Show("You are about to exceed the maximum order quantity for part " + part.PartNumber + ". Are you sure you want to continue?", "Part Order Quantity Exceeded", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
									if (resPurchaseExceedDialogResult == DialogResult.No)
										return false;
								}
								else
								{
									MessageBox.Show("Please select a quantity that does not exceed the maximum order quantity for part " + part.PartNumber + ".", "Part Order Quantity Exceeded", MessageBoxButtons.OK, MessageBoxIcon.Stop);
									return false;
								}
							}
						}
					}
				}

				// When every part has PreviousQuantityReceived plus QuantityReceived at or above
				// Quantity, a partially received status is not allowed. An order with no parts
				// also counts as fully received here. Answering Yes switches the status to the
				// string "Closed".
				if(this.comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.PartiallyReceived.ToString())
				{
					bool bReceived = true;
					foreach(PurchasedPart part in this.m_oPurchaseOrder.PurchasedParts)
					{
						if(part.PreviousQuantityReceived + part.QuantityReceived < part.Quantity)
						{
							bReceived = false;
							break;
						}
					}

					if(bReceived)
					{
						System.Windows.Forms.DialogResult result = MessageBox.Show("All parts have been received. The status of the purchase order can not be PartiallyReceived or Outstanding. "
							 + "Would you like \nto change the status to Closed?", 
							 "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

						if(result == System.Windows.Forms.DialogResult.Yes)
							this.comboStatus.SelectedItem = "Closed";
						else
							return false;
					}
				}
			}

			// Reorder rules are checked against the single selected branch's item location, over
			// the merged parts list.
			if(this.lvwBranches.SelectedItems.Count == 1 && (this.m_oPurchaseOrder.PurchasedPartStatusEnum == PurchasedPartStatusEnum.Entered) && m_oPurchaseOrder.PurchasedParts != null)
			{
				TempDataAccess oTempDA = new TempDataAccess(m_oDA);

				ArrayList aParts = m_oPurchaseOrder.PurchasedParts;
				ArrayList aPartsMinQuantityError = new ArrayList();
				bool bPassed = true;
				
				List<PurchasedPart> CP = PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts);
				for(int i = 0; i < CP.Count; i++)
				{
					PurchasedPart oPart = CP[i];
					ItemLocation oLocation = oTempDA.GetItemLocation(Convert.ToString(lvwBranches.SelectedItems[0].Tag), oPart.ItemMasterID);
					// Converts the line quantity to stock units. For example, 3 × 12 × 1 = 36.
					double dConvertedPartQty = oPart.Quantity * oPart.ConversionFactor * oPart.DefaultPurchaseConversionFactor;					
					// A zero minimum or fixed quantity means that rule is not set, and the minimum
					// rule is checked first. With 36 units, a minimum of 50 fails. A fixed
					// quantity of 24 leaves a remainder of 12 and fails, while 48 units would
					// pass. Rounding to 5 places absorbs floating-point remainders.
					if(oLocation.MinimumReorderQuantity != 0 && dConvertedPartQty < oLocation.MinimumReorderQuantity)
					{
						// Line numbers are 1-based positions in the merged list, which can differ
						// from grid rows when lines were merged.
						aPartsMinQuantityError.Add(i + 1);
						bPassed = false;
					}
					else if(oLocation.FixedReorderQuantity != 0 && Math.Round((dConvertedPartQty % oLocation.FixedReorderQuantity), 5) != 0) 
					{
						aPartsMinQuantityError.Add(i + 1);
						bPassed = false;
					}
				}

				if(!bPassed)
				{
					String sMessage = "Quantity of line ";
					for(int i = 0; i < aPartsMinQuantityError.Count; i++)
					{
						sMessage += aPartsMinQuantityError[i].ToString() + ", ";
					}
					sMessage = sMessage.Substring(0, sMessage.Length-2) + " must be greater than minimum reorder quantity";
					ZALDETIABox.Show(sMessage, "Warning", MessageBoxButtons.OK);
					return bPassed;
				}
			}

			return true;
		}

		/// <summary>
		/// Parses with the current culture. A null argument throws inside the try, so it also
		/// returns false.
		/// </summary>
		public static bool IsDate(Object dt) 
		{
			try 
			{ 
				DateTime.Parse(dt.ToString()); 
				return true;
			} 
			catch 
			{
				return false;
			}
		}  

		/// <summary>
		/// Decimal.Parse uses the current culture and accepts thousands separators, so "1,250.50"
		/// passes under en-US. Null returns false.
		/// </summary>
		public static bool IsNumeric(Object dt)
		{
			try 
			{ 
				Decimal.Parse(dt.ToString()); 
				return true;
			} 
			catch 
			{
				return false;
			}
		}
		
		#endregion			

		#region Electronic files

		private void buttonElectronicFile_Click(object sender, System.EventArgs e)
		{
			this.CreateElectronicPO();
		}



		/// <summary>
		/// Looks up the work order by the part's WorkOrderNumber, then creates an assembly, an
		/// assembly sequence, a part and a part sequence, each from the previous ID. Finally it
		/// links the part sequence to the purchased part. The same connection is passed by ref
		/// through every call.
		/// </summary>
		private void AttachPurchasedPartsToWorkOrders(PurchasedPart pp)
		{
			SqlConnection conn = null;			

			string sParentWorkOrderID, sWorkOrderID,sAssemblyID,sAsy_SeqID, sPartID, sPartSequenceID;;
			sParentWorkOrderID = Guid.Empty.ToString();
			sWorkOrderID = Guid.Empty.ToString();
			this.GetWorkOrderInfo(pp.WorkOrderNumber, ref sParentWorkOrderID, ref sWorkOrderID);

			if(sParentWorkOrderID!=null && sParentWorkOrderID.Length>0 && sWorkOrderID!=null && sWorkOrderID.Length>0)
			{	
				sAssemblyID = m_oDA.AddAssembly(ref conn, Guid.Empty.ToString(), BomAssemblyTypes.EngineeringBOM, string.Empty, pp.PartNumber, 
					"1", pp.PartNumber, sParentWorkOrderID, false);
				sAsy_SeqID = m_oDA.AddAssemblySequence(ref conn, sAssemblyID, sWorkOrderID, false, 
					false, "");
				sPartID = m_oDA.AddPart(ref conn, sAssemblyID, pp.PartNumber, pp.Quantity.ToString(), false,
					pp.Description);
				sPartSequenceID = m_oDA.AddPartSequence(ref conn, sPartID, sAsy_SeqID, false, "", "");
				m_oDA.LinkPartSeqToPurchasePart(ref conn, sPartSequenceID, pp.ID);
			}

		}

		/// <summary>
		/// Reads only the first row. Each ref argument is set only when its column is not DBNull
		/// and otherwise keeps the caller's value. Returns false, changing nothing, when there are
		/// no rows.
		/// </summary>
		private bool GetWorkOrderInfo(string WorkOrderNumber, ref string ParentLineItemID, ref string WorkOrderID)
		{
			DataSet ds = m_oDA.GetWorkOrderDataFromNumber(WorkOrderNumber);

			if(ds.Tables[0].Rows.Count>0)
			{
				if(ds.Tables[0].Rows[0]["LineItemID"] != System.DBNull.Value)
				{
					ParentLineItemID = ds.Tables[0].Rows[0]["LineItemID"].ToString();
				}
				
				if(ds.Tables[0].Rows[0]["WorkOrderID"] != System.DBNull.Value)
				{
					WorkOrderID = ds.Tables[0].Rows[0]["WorkOrderID"].ToString();
				}

				return true;
			}

			return false;
		}

		/// <summary>
		/// Writes two files for each merged line. For example, choosing "C:\out\PO_77.txt" for PO
		/// 77 gives "C:\out\PO_77_1.txt" and "C:\out\PO_77_1_Brarerel.dxf" for the first line. The
		/// DXF name is always built from the PO number, not from the chosen name.
		/// </summary>
		private void CreateDFXFile()
		{
			SaveDialog.InitialDirectory = @".";
			SaveDialog.Filter = "TXT files (*.txt)|*.txt";
			SaveDialog.FilterIndex = 1;
			SaveDialog.FileName = "PO_" + this.txtPurchaseOrderNumber.Text.ToString();
			SaveDialog.OverwritePrompt = true;
			
			DialogResult result = SaveDialog.ShowDialog(this);
			if(result == DialogResult.OK)
			{
				string sFileName = SaveDialog.FileName;

				// Runs only for orders whose PONumberID is set.
				if(this.m_oPurchaseOrder.PONumberID != Guid.Empty.ToString() && this.m_oPurchaseOrder.PONumberID != "0")
				{
					ArrayList aPartsSequenceIDs = new ArrayList();
					foreach(PurchasedPart pp in this.m_oPurchaseOrder.PurchasedParts)
					{
						aPartsSequenceIDs.Add(pp.PartSequenceID);
					}

					// The directory keeps its trailing backslash, and the base name keeps the path
					// but drops the extension.
					int nCutAtString = sFileName.LastIndexOf('\\') + 1;
					int nCutAtTXT = sFileName.LastIndexOf('.');
					string sDirectoryPath = sFileName.Remove(nCutAtString, sFileName.Length - nCutAtString);
					string sFileNameWithoutExtension = sFileName.Substring(0, nCutAtTXT);

					if(aPartsSequenceIDs.Count > 0)
					{
						DataTable oTableWorkOrderData = m_oDA.GetLineItemIDByPartSequenceID(aPartsSequenceIDs);
						// A non-empty image layer layout switches the DXF output from parts mode
						// to layout mode.
						string sLayoutID = m_oDA.LoadImageLayer();
						bool bParts = true;
						if(sLayoutID.Length > 0)
							bParts = false;
						
						ArrayList aRows = new ArrayList();
						ArrayList aRowsCombined = new ArrayList();

						if(oTableWorkOrderData != null)
						{
							foreach(DataRow rowPurchasedPatrs in oTableWorkOrderData.Rows)
							{
								// Builds a row with fixed positions: 0 WindowID, 1 quantity, 2
								// description, 3 quote number, 4 line item line number, 5 master
								// line number, 6 and 7 drawings, 8 part sequence, 9 line item, 10
								// line item master, 11 work order, 12 drawing reference. Null
								// values become "", except the drawing reference, which becomes
								// "-1" because it is later converted to int.
								ArrayList row = new ArrayList();
								
								if(rowPurchasedPatrs["WindowID"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["WindowID"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["PurchasedPartQuantity"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["PurchasedPartQuantity"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["Description"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["Description"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["QuoteNumber"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["QuoteNumber"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["LineItemsLineNumber"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["LineItemsLineNumber"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["LineItemMasterLineNumber"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["LineItemMasterLineNumber"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["UnitDrawing"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["UnitDrawing"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["UnitDrawingComp"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["UnitDrawingComp"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["PartSequenceID"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["PartSequenceID"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["LineItemID"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["LineItemID"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["LineItemMasterID"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["LineItemMasterID"]);
								else
									row.Add("");
								if(rowPurchasedPatrs["WorkOrderNumber"] != DBNull.Value)							
									row.Add(rowPurchasedPatrs["WorkOrderNumber"]);
								else
									row.Add("");
								if (rowPurchasedPatrs.Table.Columns.Contains("DrawingReferenceID") && rowPurchasedPatrs["DrawingReferenceID"] != DBNull.Value)
									row.Add(rowPurchasedPatrs["DrawingReferenceID"]);
								else
									row.Add("-1");

								aRows.Add(row);
							}
							oTableWorkOrderData.Dispose();
							oTableWorkOrderData = null;

							// rowCount numbers the output files from 1 over the merged rows.
							aRowsCombined = PurchaseLib.CombineIdenticalPurchasedPartsForBrarerel(aRows);
							int rowCount = 0;

							foreach(ArrayList row in aRowsCombined)
							{
								rowCount++;

								MemoryStream memStream = new MemoryStream();
								string strText = string.Empty;
								strText = "DATE: " + System.DateTime.Today.ToShortDateString() + System.Environment.NewLine;
								strText += "PO: " +  this.txtPurchaseOrderNumber.Text + System.Environment.NewLine;

								// The image uses the two drawing columns, the WindowID cast to
								// Guid and the drawing reference.
								string sOut = m_oDA.CreateWorkOrderImageToDFX(row[6], row[7], sLayoutID, bParts, (Guid)row[0], ViewImagePullFrom.Production, string.Empty, Convert.ToInt32(row[12]));
								string tempFileName = sDirectoryPath + "PO_" + this.txtPurchaseOrderNumber.Text.ToString() + "_" + rowCount.ToString() + "_Brarerel.dxf";
								// KILL OLD FILE AND CREATE AND PUT NEW                        
								if (File.Exists(tempFileName))
									File.Delete(tempFileName);
								StreamWriter oStreamWriterToPrintDXFFile = new StreamWriter(tempFileName, false);
								oStreamWriterToPrintDXFFile.Write(sOut);
								oStreamWriterToPrintDXFFile.Flush();
								oStreamWriterToPrintDXFFile.Close();
								oStreamWriterToPrintDXFFile = null;
                            	
								strText += "REF ACK#: " + Convert.ToString(row[3]) + " " + Convert.ToString(row[5]) + "/" + Convert.ToString(row[4]) + System.Environment.NewLine;
								strText += "CAD FILE NAME: " + tempFileName + System.Environment.NewLine + System.Environment.NewLine;
								strText += Convert.ToString(row[2]) + System.Environment.NewLine + System.Environment.NewLine;
								strText += "QUANTITY: " + Convert.ToString(row[1]) + System.Environment.NewLine + System.Environment.NewLine;
								
								string newSFileName = sFileNameWithoutExtension + "_" + rowCount.ToString() + ".txt";

								if (File.Exists(newSFileName))
									File.Delete(newSFileName);
								StreamWriter oStreamWriterToPrintTXTFile = new StreamWriter(newSFileName);
								oStreamWriterToPrintTXTFile.Write(strText);
								oStreamWriterToPrintTXTFile.Flush();
								oStreamWriterToPrintTXTFile.Close();
								oStreamWriterToPrintTXTFile = null;
							}      
						}
					}
					aPartsSequenceIDs.Clear();
					aPartsSequenceIDs = null;
				}
			}
		}

		#endregion
		
		#region Utils
		/// <summary>
		/// A layer is visible unless it is listed in m_ExcludedLayers.
		/// </summary>
		private bool FindLayerVisible(string Value)
		{
			if(m_ExcludedLayers.Contains(Value))
				return false;
			return true;
		}

		/// <summary>
		/// Uses the first selected grid row. For stock orders it checks that the chStatus cell
		/// reads "None". Otherwise it finds the part whose PartSequenceNumber equals the trimmed
		/// chSequence cell and checks that its SequenceNumber is empty. With no selection the
		/// result is false.
		/// </summary>
		private bool isSelectedStatusNone()
		{
			bool bRetValue = false;

			int gridrow = -1;
			if (this.dgvParts.SelectedRows != null
				&& this.dgvParts.SelectedRows.Count > 0)
				gridrow = this.dgvParts.SelectedRows[0].Index;

			if(this.isStock && gridrow > -1)
			{
				// compare stock status
				bRetValue = System.Convert.ToString(dgvParts.Rows[gridrow].Cells["chStatus"].Value) == "None";
			}
			else
			{
				foreach(PurchasedPart pp in this.m_oPurchaseOrder.PurchasedParts)
				{
					if(gridrow > -1 && dgvParts.Rows.Count > gridrow && System.Convert.ToString(this.dgvParts.Rows[gridrow].Cells["chSequence"].Value).Trim() == pp.PartSequenceNumber)
					{
						bRetValue = pp.SequenceNumber == string.Empty;
						break;
					}
				}
			}

			if(bRetValue && dgvParts.Rows.Count > 0)
				return true;
			else
				return false;
		}
		#endregion
	}
}
