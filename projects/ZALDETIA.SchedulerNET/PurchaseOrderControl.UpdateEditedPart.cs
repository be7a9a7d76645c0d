/*
 * Applies an edited purchase-order line to the order and saves the order from a Windows Forms
 * control. UpdateEditedPart copies the edited values onto a PurchasedPart and adjusts that item's
 * purchase lots to match the change in received quantity. It then spreads the received change
 * across the part's group, derives the order status shown in comboStatus, and records quantity
 * variances in m_alVariance before refreshing the grid and totals. btnSave_Click leads to
 * SaveData, which validates, checks the lock, saves and reloads, offers optional export files, and
 * may write an integration file through a class loaded by name. All of these share
 * m_oPurchaseOrder, m_oDA, m_oSchedulerConfig and the m_sPO* integration fields.
 */
using System;
using System.Reflection;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;

using ZALDETIA.Reporting;
using ZALDETIA.Errorhandler;
using TormeVex;
using ZALDETIA.InventoryManager;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	public partial class PurchaseOrderControl : System.Windows.Forms.UserControl
	{
		#region Control Implementation

		/// <summary>
		/// Cost arrives as text and is parsed with Convert.ToDecimal, so non-numeric text throws
		/// before any field except Reintegrate has changed. ReceivedQuantity and Quantity are in
		/// purchase units, and ConversionFactor turns them into stock units. The later steps read
		/// values written by the earlier ones: the lot step uses the new ConversionFactor and the
		/// group loop copies the fields set at the top, so the order of the steps matters.
		/// </summary>
		public void UpdateEditedPart(PurchasedPart oPurchasedPart, string Cost, string Description, PurchasedPartStatusEnum Status, DateTime PartPromisedDate, string PurchaseUoM, double ConversionFactor, double DefaultPurchaseConversionFactor, bool IsOutstanding, bool UpdateAllComments, string Comment, string WorkOrderNumber, double ReceivedQuantity, bool IsNewReception, DateTime PartExpectedDate, bool IsOverwriteExpectedDate, string VendorPartNumber, double Quantity, string GLAccountNumber)
		{
			oPurchasedPart.Reintegrate = true;
			oPurchasedPart.Cost = (double)System.Convert.ToDecimal(Cost);
			oPurchasedPart.Description = Description;
			oPurchasedPart.Status = Status;
			oPurchasedPart.PartPromisedDate = PartPromisedDate;
			oPurchasedPart.PurchaseUoM = PurchaseUoM;
			oPurchasedPart.ConversionFactor = ConversionFactor;
			oPurchasedPart.DefaultPurchaseConversionFactor = DefaultPurchaseConversionFactor;
			// The flag can only be raised here; passing false leaves the order's IsOutstanding and
			// the check box unchanged.
			if(IsOutstanding)
			{
				this.m_oPurchaseOrder.IsOutstanding = true;
				this.chkOutstanding.Checked = this.m_oPurchaseOrder.IsOutstanding;
			}
			
			// With UpdateAllComments the comment goes to every part in the order, including parts
			// flagged for deletion.
			if (UpdateAllComments)
			{
				foreach (PurchasedPart Part in this.m_oPurchaseOrder.PurchasedParts)
				{
					Part.Comment = Comment;
				}
			}
			else
			{
				oPurchasedPart.Comment = Comment;
			}
			oPurchasedPart.WorkOrderNumber = WorkOrderNumber;


			// Lots are adjusted only for a part that already has a stored ID. An unsaved part
			// carries the empty Guid string, or "0" under the other schema.
			if (oPurchasedPart.ID != System.Guid.Empty.ToString() && oPurchasedPart.ID != "0")
			{
				PurchaseLot purchaseLot;
				List<PurchaseLot> filteredList = this.m_oPurchaseOrder.PurchaseLots.FilteredList(oPurchasedPart.ItemMasterID, oPurchasedPart.PurchasedPartsGroupsID);
				// The change is in stock units. For example, ReceivedQuantity 10,
				// PreviousQuantityReceived 4 and ConversionFactor 12 give (10 - 4) * 12 = 72.
				double quantityChange = (ReceivedQuantity - oPurchasedPart.PreviousQuantityReceived) * oPurchasedPart.ConversionFactor;
				/*
				 * Get the exchange rate in the currency used with the PO. When using IL it is already stored in ML.
				 */
				double exchRate = 1;
				// exchRate stays 1 unless multiple currencies are on, so ReceivedCost below is
				// divided by 1 in single-currency setups.
				if(m_oSchedulerConfig.UseMultipleCurrencies)
					exchRate = m_oDA.GetCurrentExchangeRate(Convert.ToInt32(m_oPurchaseOrder.CurrencyID));

				// A drop in receipts is taken back from the lots in list order. For example, with
				// 30 to remove and lots of 20 and 25, the first lot falls into the else branch,
				// leaving Received at 10 with a change of -20. The second lot then takes the if
				// branch with a change of -10 and Received becomes 0, which ends the loop.
				if (quantityChange < 0)
				{
					double Received = -quantityChange;
					int i;
					for(i = 0; Received > 0 && i < filteredList.Count; i++)
					{
						purchaseLot = filteredList[i];
						// The unit cost is stored per stock unit in the order's currency. For
						// example, Cost "24", ConversionFactor 12 and exchRate 2 give 24 / 12 / 2
						// = 1.
						purchaseLot.ReceivedCost = (double)Convert.ToDouble(Cost) / oPurchasedPart.ConversionFactor / exchRate;
						if(Received < filteredList[i].ReceivedQuantity)
						{
							// A lot that IsNew has no stored receipt yet, so it gets no
							// ReceivedQuantityChange.
							if(!(purchaseLot.IsNew()))
								purchaseLot.ReceivedQuantityChange = -Received;
							Received = 0;
							//didn't receive the whole lot
						}
						else
						{
							Received = Received - purchaseLot.ReceivedQuantity;
							if(!(purchaseLot.IsNew()))
								purchaseLot.ReceivedQuantityChange += - purchaseLot.ReceivedQuantity;
						}
					}
					// ReceivedQuantityChange is set to 0 on the lots from index i + 1 to the end
					// of the list.
					for (int j = i + 1; j < filteredList.Count; j++)
					{
						filteredList[j].ReceivedQuantityChange = 0;
					}
				}
				else if (quantityChange > 0)
				{
					// A new reception, or an item with no lots yet, gets a fresh lot. toReceive
					// sums QuantityOnHand over all of the item's locations and is passed to Create
					// along with the server date. If GetInventoryItem returns null, no lot is
					// created.
					if (IsNewReception == true || filteredList.Count == 0)
					{
						double toReceive = 0;
						InventoryItem II = this.m_oDA.GetInventoryItem(oPurchasedPart.ItemMasterID);
						if (II != null)
						{
							foreach (ItemLocation il in (ArrayList)II.ItemLocations)
							{
								toReceive += il.QuantityOnHand;
							}
							
							purchaseLot = this.m_oPurchaseOrder.PurchaseLots.Create(this.m_oPurchaseOrder.POID, oPurchasedPart.ItemMasterID, toReceive, this.m_oDA.GetServerDate());
							// The lot's ReceivedQuantity is the stock-unit change, not the on-hand
							// total passed to Create.
							purchaseLot.ReceivedQuantity = quantityChange;
							purchaseLot.ReceivedCost = (double)Convert.ToDouble(Cost) / oPurchasedPart.ConversionFactor / exchRate;
							purchaseLot.PurchasedPartsGroupsID = oPurchasedPart.PurchasedPartsGroupsID;
						}
					}
					else if ((filteredList != null) && (filteredList.Count > 0))
					{
						
						// Otherwise the whole increase goes onto the last lot in the filtered
						// list.
						purchaseLot = filteredList[filteredList.Count - 1];
						
						/* ***********************************************************
						 * If this is a new PO the Reception is not saved in the database so should not have the change added onto it
						 * If this was saved previously the new reception should add the change onto the reception already saved in the database
						 * **************************************************************/
						if (purchaseLot.IsNew())
							purchaseLot.ReceivedQuantity = quantityChange;
						else
							purchaseLot.ReceivedQuantityChange = quantityChange;
						purchaseLot.ReceivedCost = (double)Convert.ToDouble(Cost) / oPurchasedPart.ConversionFactor / exchRate;
					}
				}
				else if ((filteredList != null) && (filteredList.Count > 0))
				{
					// When the quantity is unchanged, only the cost on the first lot is refreshed,
					// for example after a price edit.
					purchaseLot = filteredList[0];
					purchaseLot.ReceivedCost = (double)Convert.ToDouble(Cost) / oPurchasedPart.ConversionFactor / exchRate;
				}
			}
			// The expected date and its overwrite flag go to PartExpectedDate together as a
			// Hashtable under these two keys.
			Hashtable hTable = new Hashtable();
			hTable["ExpectedReceiveDate"] = PartExpectedDate;
			hTable["IsOverwriteExpectedDate"] = IsOverwriteExpectedDate;
			oPurchasedPart.PartExpectedDate = hTable;

			//if the part was OPEN and the UOM was different, qty received would be greater than qty
			if (oPurchasedPart.QuantityReceived < oPurchasedPart.Quantity || oPurchasedPart.Status == PurchasedPartStatusEnum.Closed)
				oPurchasedPart.QuantityReceived = ReceivedQuantity;
			else if (oPurchasedPart.Status == PurchasedPartStatusEnum.Open)
				oPurchasedPart.QuantityReceived = 0;
			else if (oPurchasedPart.Status == PurchasedPartStatusEnum.Outstanding)
				oPurchasedPart.QuantityReceived = ReceivedQuantity;

			oPurchasedPart.VendorPartNumber = VendorPartNumber;
			oPurchasedPart.Quantity = Quantity;
			// Stock quantities are derived after the final values are set. For example, Quantity 5
			// with ConversionFactor 12 gives QuantityStock 60.
			oPurchasedPart.QuantityStock = oPurchasedPart.Quantity * oPurchasedPart.ConversionFactor;
			oPurchasedPart.QuantityStockReceived = oPurchasedPart.QuantityReceived * oPurchasedPart.ConversionFactor;
			oPurchasedPart.GLAccountNumber = Convert.ToString(GLAccountNumber);
			// Unlike quantityChange above, this change stays in purchase units because the group
			// loop compares it with each part's Quantity.
			double qtyChange = (oPurchasedPart.QuantityReceived - oPurchasedPart.PreviousQuantityReceived);
			int firstIndex = -1;
			// Each part in the group receives the edited header values. Quantity, UoM and the
			// conversion factors are copied only when the edited part has no line item ID, that is
			// the empty Guid string or "0".
			foreach (PurchasedPart Part in oPurchasedPart.PurchasedPartGroupParts)
			{
				Part.Reintegrate = oPurchasedPart.Reintegrate;
				// IndexOf gives -1 for a part that is not in the order's list, so firstIndex ends
				// up as the position of the first group part that is in the list.
				if (firstIndex == -1)
					firstIndex = this.m_oPurchaseOrder.PurchasedParts.IndexOf(Part);
				if (oPurchasedPart.LineItemID == System.Guid.Empty.ToString() || oPurchasedPart.LineItemID == "0")
				{
					Part.Quantity = oPurchasedPart.Quantity;
					Part.PurchaseUoM = oPurchasedPart.PurchaseUoM;
					Part.ConversionFactor = oPurchasedPart.ConversionFactor;
					Part.DefaultPurchaseConversionFactor = oPurchasedPart.DefaultPurchaseConversionFactor;
				}
				Part.Cost = oPurchasedPart.Cost;
				Part.Description = oPurchasedPart.Description;
				Part.VendorPartNumber = oPurchasedPart.VendorPartNumber;
				Part.Status = oPurchasedPart.Status;
				Part.PartPromisedDate = oPurchasedPart.PartPromisedDate;
				Part.PartExpectedDate = oPurchasedPart.PartExpectedDate;
				// The work-order link flag is sticky: once set it stays true, and it is set
				// whenever the number changes.
				Part.UpdateWorkOrderLink = Part.UpdateWorkOrderLink || (Part.WorkOrderNumber != oPurchasedPart.WorkOrderNumber);
				Part.WorkOrderNumber = oPurchasedPart.WorkOrderNumber;
				Part.Comment = oPurchasedPart.Comment;
				Part.GLAccountNumber = oPurchasedPart.GLAccountNumber;

				/*
				 * Reset the quantity received and redistribute it to the other parts
				 * */
				Part.QuantityReceived = 0;
				// An increase fills each part up to its remaining room, Quantity -
				// PreviousQuantityReceived. For example, qtyChange 8 with rooms of 5 and 10 gives
				// the first part 5 and leaves 3, then gives the second part 3 and leaves 0.
				if (qtyChange > 0)
				{
					double qtyDist = Part.Quantity - Part.PreviousQuantityReceived;
					if (qtyDist > 0)
					{
						if (qtyDist < qtyChange)
						{
							Part.QuantityReceived += qtyDist;
							qtyChange -= qtyDist;
						}
						else
						{
							Part.QuantityReceived += qtyChange;
							qtyChange = 0;
						}
					}
				}
				else
				{
					// A decrease is taken back from each part up to its PreviousQuantityReceived.
					// For example, qtyChange -6 with previous receipts of 4 and 10 sets the first
					// part to -4 and leaves -2, then sets the second part to -2 and leaves 0.
					double qtyDist = Part.PreviousQuantityReceived;
					if (qtyDist > 0)
					{
						if (qtyDist < -qtyChange)
						{
							Part.QuantityReceived -= qtyDist;
							qtyChange += qtyDist;
						}
						else
						{
							Part.QuantityReceived += qtyChange;
							qtyChange = 0;
						}
					}
				}
			}
			// Any increase beyond the room of all group parts is added to the first group part
			// found in the order list. For example, rooms of 5 and 10 with a change of 20 leave 5
			// to add there.
			if (firstIndex > -1 && qtyChange > 0)
			{
				((PurchasedPart)this.m_oPurchaseOrder.PurchasedParts[firstIndex]).QuantityReceived += qtyChange;
			}

			// poStatusCount counts the parts not flagged for deletion. It is the total that the
			// "all parts" comparisons below are made against.
			int poStatusCount = 0;
			foreach (PurchasedPart part in m_oPurchaseOrder.PurchasedParts)
			{
				if (!part.isFlaggedForDeletion)
				{
					poStatusCount++;
				}
			}

			if (m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.Pending || m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.Cancel)
			{
				int openCount = 0;
				int outstandingCount = 0;
				int cancelCount = 0;
				// The status combo is updated while the scan runs, so a later part can override an
				// earlier choice. An Outstanding part selects Outstanding and stops the scan. As
				// written, openCount counts Closed parts, cancelCount counts Open parts and
				// outstandingCount counts Pending parts, all ignoring parts flagged for deletion.
				foreach (PurchasedPart part in m_oPurchaseOrder.PurchasedParts)
				{
					if (part.Status == PurchasedPartStatusEnum.Outstanding)
					{
						comboStatus.SelectedItem = PurchasedPartStatusEnum.Outstanding;
						break;
					}

                    if (part.Status == PurchasedPartStatusEnum.Closed && !part.isFlaggedForDeletion)
					{
						openCount++;
					}

                    else if (part.Status == PurchasedPartStatusEnum.Open && !part.isFlaggedForDeletion)
					{
						cancelCount++;
					}
 
                    else if (part.Status == PurchasedPartStatusEnum.Pending && !part.isFlaggedForDeletion)
					{
						outstandingCount++;
					}

                    // The combo gets the string "Closed" here rather than the enum value. SaveData
                    // therefore compares the selected item's text with "Closed" before it casts.
                    if (openCount == poStatusCount)
					{
						comboStatus.SelectedItem = "Closed";
					}
                    // For example, a stock order with one Open part and one Pending part and no
                    // Closed parts gives 1 + 1 = 2 = poStatusCount, so Open is selected.
                    if (cancelCount == poStatusCount ||
					(isStock && outstandingCount > 0 && cancelCount + outstandingCount == poStatusCount && openCount <= 0 ))
					{
						comboStatus.SelectedItem = PurchasedPartStatusEnum.Open;
					}

                    // A mix of Closed parts with Open parts, or with Pending parts on a stock
                    // order, that covers every live part selects Outstanding.
                    if (openCount > 0)
					{
						if (cancelCount > 0 || outstandingCount > 0)
						{
							if (openCount + cancelCount == poStatusCount ||
							(isStock && openCount + cancelCount + outstandingCount == poStatusCount))
							{
								comboStatus.SelectedItem = PurchasedPartStatusEnum.Outstanding;
							}
						}
					}
				}
			}
			if (this.comboStatus.SelectedItem != null)
			{
				// The text comparison works whether the combo holds an enum value or the "Closed"
				// string. chkOutstanding can be changed only while the order shows Open or
				// Outstanding.
				if (this.comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.Open.ToString() || this.comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.Outstanding.ToString())
				{
					this.chkOutstanding.Enabled = true;
				}
				else
				{
					this.chkOutstanding.Checked = false;
					this.chkOutstanding.Enabled = false;
				}

			}
			//Recalculate the totals and repopulate the Parts Grid
			PopulatePartsListToGrid();
			CalculateTotalPartCost();

			// Variances are kept only once a variance list exists and the order was not Pending
			// when it was loaded. The variance is QuantityReceived - Quantity. For example, 8
			// received against 10 ordered gives -2 with the sign "-".
			if (m_alVariance != null && m_PurchaseOrderOriginalStatus != PurchasedPartStatusEnum.Pending)
			{
				bool updateExistingVariance = false;
				for (int i = 0; i < m_alVariance.Count; i++)
				{
					if ((oPurchasedPart.ID == ((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).PurchasedPartID) && ((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).Variance == null && oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity != 0)
					{
						((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).QtyOrdered = oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity;
						((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).QtyDefault = oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity;
						if (((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).QtyOrdered < 0)
						{
							((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).QtyVariance = "-";
						}
						else
						{
							((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).QtyVariance = "+";
						}
						updateExistingVariance = true;
						break;
					}
					else if ((oPurchasedPart.ID == ((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).PurchasedPartID) && ((ZALDETIA.InventoryManager.POVariance)m_alVariance[i]).Variance == null && oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity == 0)
					{
						// The loop ends straight after RemoveAt, so the shifted indexes are never
						// visited.
						m_alVariance.RemoveAt(i);
						updateExistingVariance = true;
						break;
					}
				}
				// When no unresolved entry for this part exists, a new one is built, even if the
				// difference is zero; zero is not below 0, so it gets "+".
				if (updateExistingVariance == false)
				{
					ZALDETIA.InventoryManager.POVariance poVar = new ZALDETIA.InventoryManager.POVariance(m_oSchedulerConfig.UseFENMEROSchema);
					// Stock orders number their lines from one higher than PurchasedPartOrder.
					if (isStock)
						poVar.LineNumber = Convert.ToString(oPurchasedPart.PurchasedPartOrder + 1);
					else
						poVar.LineNumber = Convert.ToString(oPurchasedPart.PurchasedPartOrder);
					poVar.PurchasedPartID = oPurchasedPart.ID;
					poVar.Code = oPurchasedPart.PartNumber;
					poVar.QtyOrdered = oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity;
					poVar.QtyDefault = oPurchasedPart.QuantityReceived - oPurchasedPart.Quantity;
					if (poVar.QtyOrdered < 0)
					{
						poVar.QtyVariance = "-";
					}
					else
					{
						poVar.QtyVariance = "+";
					}
					poVar.IsNewItem = IsNewItem(oPurchasedPart);
					poVar.Variance = null;
					ArrayList temp = new ArrayList();
					int tempCount = 0;
					// The new entry is placed at its line position. For example, LineNumber "3"
					// with five existing entries copies entries 0 and 1, adds the new entry, then
					// copies entries 2 to 4. An entry marked IsNewItem is left out and the list is
					// only rebuilt.
					for (int i = 0; i < (Int32.Parse(poVar.LineNumber) - 1); i++)
					{
						if (tempCount < m_alVariance.Count)
						{
							temp.Add((ZALDETIA.InventoryManager.POVariance)m_alVariance[tempCount]);
							tempCount++;
						}
					}
					if (poVar.IsNewItem == false)
					{
						temp.Add(poVar);
					}

					for (int t = tempCount; t < m_alVariance.Count; t++)
					{
						temp.Add((ZALDETIA.InventoryManager.POVariance)m_alVariance[t]);
					}
					m_alVariance = temp;
				}
			}
		}

		/// <summary>
		/// Before saving, the grid is sorted by the line-number column and, when landed costs are
		/// on, the landed-cost grid is refreshed. SaveData(false) keeps the form open.
		/// </summary>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			if (OkToContinue() == true)
			{
				this.dgvParts.Sort(this.dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
				if (this.m_oSchedulerConfig.LandedCosts == true)
				{
					this.landedCostControl1.RefreshGrid();
				}
				SaveData(false);
			}
		}

		#region Save Data Method
		/// <summary>
		/// CloseForm decides whether the parent form is unlocked and closed after the save. Any
		/// exception is shown in an ErrorHandler dialog and is not passed on.
		/// </summary>
		private void SaveData(bool CloseForm)
		{
			try
			{
				TormeVex.Inventory.Vendor oVendor = null;
				_ = this.m_oSchedulerConfig.PurchaseOrderIntegrationAssembly;
				_ = this.m_oSchedulerConfig.PurchaseOrderIntegrationClass;
				_ = this.m_oSchedulerConfig.PurchaseOrderIntegrationFilePath;
				if (ValidateForm() == false)
				{
					// Exit
				}
				else
				{
					// The vendor's own integration settings replace the m_sPO* values only where
					// they are non-empty; otherwise the earlier values stay.
					oVendor = m_oDA.GetVendorInv(PurchaseOrder.VendorID);
					if (oVendor.IntegrationAssembly != null && oVendor.IntegrationAssembly.Length > 0)
					{
						m_sPOAssembly = oVendor.IntegrationAssembly;
					}
					if (oVendor.IntegrationClass != null && oVendor.IntegrationClass.Length > 0)
					{
						m_sPOClass = oVendor.IntegrationClass;
					}
					if (oVendor.IntegrationFilePath != null && oVendor.IntegrationFilePath.Length > 0)
					{
						m_sPOFilePath = oVendor.IntegrationFilePath;
					}
					if (bEdit)	// CheckSum of PO Parts is Checked
					{
						CheckSumOfPurchasedPart();
					}

					// A save happens only when the order or its parts changed, the order is a
					// reorder, or the order is not being edited.
					if (HasPOChanged() || HavePartsChanged() || bIsReorder || !bEdit)
					{
						// A new order, with no ID yet, saves without a lock; an existing order
						// needs a lock ID that ValidateLockID confirms.
						if (m_oPurchaseOrder.POID == System.Guid.Empty.ToString() || m_oPurchaseOrder.POID == "0" ||
							(m_LockID != System.Guid.Empty.ToString() && m_LockID != "0" && ValidateLockID()))
						{
							m_bNotSilentSave = true;
							if (this.m_bRemovePart && (m_oPOInfos != null && m_oPOInfos.Count > 0))
							{
								this.m_oDA.AdjustOrderedQtyOfItemLocation(m_oPOInfos);
							}

							PurchasedPartStatusEnum selectedStatus;
							// The item may be the "Closed" string set in UpdateEditedPart, which
							// cannot be cast to the enum, so that case is mapped by hand.
							if (this.comboStatus.SelectedItem.ToString() != "Closed")
							{
								selectedStatus = (PurchasedPartStatusEnum)this.comboStatus.SelectedItem;
							}
							else
							{
								selectedStatus = PurchasedPartStatusEnum.Closed;
							}
							//  Check for Variance
							if (this.m_oSchedulerConfig.ShowVarianceReasons && selectedStatus == PurchasedPartStatusEnum.Closed)
							{
								// The variance-reasons dialog appears only for a Closed order,
								// with the setting on, and when at least one reason exists.
								DataTable dtAvailableReasons = this.m_oDA.GetAllVarianceReasons();
								if (dtAvailableReasons != null && dtAvailableReasons.Rows != null && dtAvailableReasons.Rows.Count > 0)
								{
									CheckForVariance(dtAvailableReasons);
								}
							}
							//end available reasons checking

							SavePO();

							if (this.m_oPurchaseOrder.PurchasedPartStatusEnum == PurchasedPartStatusEnum.Pending)
							{
								this.tlbAdd.Enabled = true;
								this.mnuAdd.Enabled = true;
							}
							//if the print security is set, diable the vendor and locations
							//listviews so the user doesnt accidentaly make a change
							if (m_bSetPrintSecurity == true)
							{
								// Under print security the vendor and location are captured and
								// their lists are disabled. The location list must have a
								// selection at this point, or SelectedItems[0] throws.
								Vendor vend = (Vendor)cboVendors.SelectedItem;
								this.m_iPOFaxEmailMethod = vend.POFaxEmailMethod;
								m_sSelectedVendor = vend.Name;
								if (this.cboVendors.Enabled || this.lvwBranches.Enabled)
								{
									ListViewItem lvi = this.lvwBranches.SelectedItems[0];
									m_sSelectedLocation = lvi.Text;
									this.cboVendors.Enabled = false;
									this.lvwBranches.Enabled = false;
								}
							}

							// The order is reloaded after SavePO. With CloseForm, DialogResult is
							// set here, but the form closes only after the export prompts below.
							ReloadPurchaseOrder();
							if (CloseForm == true)
							{
								Unlock();
								this.ParentForm.DialogResult = DialogResult.OK;
							}

							if (m_oSchedulerConfig != null)
							{
								if (m_oSchedulerConfig.BnBView != string.Empty && !isStock)
								{
									// Make sure this vendor is included.
									if (m_oSchedulerConfig.BnBVendor != string.Empty)
									{
										// GetVendor returns a braced ID only when this vendor is
										// listed in BnBVendor; its default has no braces, so an
										// unlisted vendor never matches.
										if (GetVendor().ToLower() == "{" + m_oPurchaseOrder.VendorID.ToLower() + "}")
										{
											if (m_oPurchaseOrder.VendorID != System.Guid.Empty.ToString() && m_oPurchaseOrder.VendorID != "0")
											{
												if (ZALDETIABox.Show("Generate B&B file?", "Purchase Order",
													MessageBoxButtons.YesNo) == DialogResult.Yes)
												{
													CreateBnBView();
												}
											}
										}
									}
								}
								if (m_oSchedulerConfig.PODecraliteImage && !isStock)
								{
									if (ZALDETIABox.Show("Generate Decralite image files?", "Purchase Order",
										MessageBoxButtons.YesNo) == DialogResult.Yes)
									{
										CreateDFXFile();
									}
								}

								if (m_oSchedulerConfig.GlassExportView && !isStock)
								{
									if (ZALDETIABox.Show("Generate glass export file?", "Purchase Order",
										MessageBoxButtons.YesNo) == DialogResult.Yes)
									{
										CreateGlassExportFile();
									}
								}
							}
							if (CloseForm == true)
							{
								Unlock();
								this.ParentForm.Close();
							}
						}
						else
						{
							// A lock held by someone else blocks the save; with CloseForm the form
							// is unlocked and closes with Cancel.
							ZALDETIABox.Show("This PO is current locked by another user.  You cannot save at this time.", "Purchase Order Save");
							if (CloseForm == true)
							{
								Unlock();
								this.ParentForm.DialogResult = DialogResult.Cancel;
								this.ParentForm.Close();
							}
						}
					}
					else
					{
						if (CloseForm == true)
						{
							Unlock();
							this.ParentForm.Close();
						}
					}

				}
				// The integration file is tried after every path through the code above, including
				// a failed validation, whenever all three settings are non-empty.
				if(m_sPOAssembly.Length > 0 && m_sPOClass.Length > 0 && m_sPOFilePath.Length > 0)
				{
					this.CreatePurchaseOrderIntegrationFile();
				}
			}
			catch (Exception Ex)
			{
				ErrorHandler ErrHandler = new ErrorHandler(Ex);
				ErrHandler.ShowDialog();
				ErrHandler.Dispose();
			}
		}

		/// <summary>
		/// The output directory must already exist; otherwise the exception is thrown and reported
		/// by the local catch. The loaded object is initialised with the data access, the PO number
		/// and the path, and the file-name dialog appears only when DataExists is true. The file is
		/// written only when the dialog returns OK.
		/// </summary>
		private void CreatePurchaseOrderIntegrationFile()
		{
			string sAssemblyName;
			string sClassName;
			string sFilePath;
			IPuchaseOrderIntegrationFile POIntegrationObject;
			DialogResult result;
			FormIntegrationDialog fidForm;

			sAssemblyName = m_sPOAssembly;
			sClassName = m_sPOClass;
			sFilePath = m_sPOFilePath;
			if (sAssemblyName.Length > 0 && sClassName.Length > 0)
			{
				try
				{
					if (System.IO.Directory.Exists(sFilePath))
					{
						POIntegrationObject = CreatePOIntegrationObject(sAssemblyName, sClassName);
						if (POIntegrationObject != null)
						{
							POIntegrationObject.Initialize(this.m_oDA, this.m_oPurchaseOrder.PurchaseOrderNumber.ToString(), sFilePath);
							if (POIntegrationObject.DataExists() == true)
							{
								fidForm = new FormIntegrationDialog();
								fidForm.Initialize(this.m_oPurchaseOrder.PurchaseOrderNumber.ToString(), POIntegrationObject.FileName());
								result = fidForm.ShowDialog(this);
								// FileName is read from the dialog after it is hidden but before
								// it is disposed.
								fidForm.Hide();
								if (result == DialogResult.OK)
								{
									POIntegrationObject.CreateFile(fidForm.FileName);
								}
								fidForm.Dispose();
							}
						}
					}
					else
					{
						throw new Exception("FilePath '" + sFilePath + "' does not exist.  This can be changed with the 'PurchaseOrderIntegrationFilePath' configuration setting");
					}
				}
				catch(Exception ex)
				{
					ErrorHandler oError = new ErrorHandler(ex);
					oError.ShowDialog();
					oError.Dispose();
				}
			}
		}

		/// <summary>
		/// Returns null after showing a message for any failure. Assembly.Load throws on an unknown
		/// name, and the cast throws when the class does not implement the interface; both land in
		/// the catch. CreateInstance is called with ignoreCase true and returns null for an unknown
		/// class name.
		/// </summary>
		private IPuchaseOrderIntegrationFile CreatePOIntegrationObject(string assemblyName, string className)
		{
			IPuchaseOrderIntegrationFile POFile = null;

			try
			{
				string sAssemblyName = assemblyName;
				string sClassName = className;
				if (sAssemblyName.Length == 0 || sClassName.Length == 0)
				{
					ZALDETIABox.Show("PO Integration's assembly and/or class fields are not set", "PO Integration Error", MessageBoxButtons.OK);
				}
				else
				{
					Assembly pOIntegrationAssembly = Assembly.Load(sAssemblyName);
					if (pOIntegrationAssembly != null)
					{
						POFile = (IPuchaseOrderIntegrationFile)pOIntegrationAssembly.CreateInstance(sClassName, true);
						if (POFile == null)
						{
							ZALDETIABox.Show("Error occurred when attempting to create IPuchaseOrderIntegrationFile class " + assemblyName + "." + className, "Error", MessageBoxButtons.OK);
						}
					}
					else
					{
						ZALDETIABox.Show("Error occurred when attempting to create IPuchaseOrderIntegrationFile assembly " + assemblyName + "." + className, "Error", MessageBoxButtons.OK);
					}
				}
			}
			catch
			{
				ZALDETIABox.Show("Error occurred when attempting to create IPuchaseOrderIntegrationFile object " + assemblyName + "." + className, "Error", MessageBoxButtons.OK);
			}
			return POFile;
		}

		private void CheckForVariance(DataTable dtAvailableReasons)
		{
			List<PurchasedPart> availableParts = new List<PurchasedPart>();
			foreach (PurchasedPart tempPart in m_oPurchaseOrder.PurchasedParts)
			{
				// A part is listed when its previous and current receipts together differ from
				// Quantity. For example, ordered 10, previous 6 and now 3 gives 9, so the part is
				// listed.
				if (tempPart.PreviousQuantityReceived + tempPart.QuantityReceived < tempPart.Quantity || tempPart.PreviousQuantityReceived + tempPart.QuantityReceived > tempPart.Quantity)
				{
					availableParts.Add(tempPart);
				}
			}
			if (availableParts.Count > 0)
			{
				FormPurchaseOrderVariance varForm = new FormPurchaseOrderVariance();
				varForm.Initialize(dtAvailableReasons, availableParts, m_oSchedulerConfig);
				varForm.ShowDialog();
				varForm.Dispose();
			}
		}

		/// <summary>
		/// BnBVendor is a comma-separated list. Each entry is compared, ignoring case, with the
		/// vendor ID wrapped in braces, and the entry is returned as written.
		/// </summary>
		private string GetVendor()
		{
			// The default is the empty ID in the same form as the schema uses ("0" for the FENMERO
			// schema), so it never matches a vendor in the list.
			string sName = Guid.Empty.ToString();
			if (m_oSchedulerConfig.UseFENMEROSchema) 
				sName = "0";
			if (m_oSchedulerConfig.BnBVendor != string.Empty)
			{
				ArrayList alBnBVendors = new ArrayList();
				alBnBVendors.AddRange(m_oSchedulerConfig.BnBVendor.Split(new [] {','}));
				for (int i = 0; i < alBnBVendors.Count; i++)
				{
					if (alBnBVendors[i].ToString().ToLower() == "{" + m_oPurchaseOrder.VendorID.ToLower() + "}")
					{
						sName = alBnBVendors[i].ToString();
						break;
					}
				}
			}
			return sName;
		}
		#endregion

		#endregion Control Implementation
	}
}
