/*
 * Writes an XML inventory report to a file. The report has a dated InventoryReport root holding
 * one InventoryGroup per input group, and each group holds its name and one InventoryItem element
 * per item not flagged deleted. For each item, per-location quantities are totalled over the
 * selected branches, where a null branch entry stands for every location. Weeks on hand and
 * dollars on hand are derived from those totals. Item properties and totals are written as text
 * elements in a fixed order, the writer is flushed after each item and group, and it is closed in
 * the finally block even when writing fails.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// BaseReportCreator implements the IReportCreator interface, which
	/// defines the GenerateInventoryReportXML method, which can be used to create a report
	/// in XML for an input to excel or another report writer.
	/// </summary>
	public class BaseReportCreator : IReportCreator
	{
		public BaseReportCreator()
		{
		}

		/// <summary>
		/// Write out the inventory values of the given groups and locations
		/// as XML to the output file.
		/// </summary>
		public void GenerateInventoryReportXML(string OutputFile, List<InventoryItemGroup> InventoryGroups, List<Branch> selectedItemLocations)
		{
			// output data
			XmlTextWriter writer = new XmlTextWriter(OutputFile, null);
			// Everything after the file is opened runs inside this try, so an exception from a
			// null list, item or property still reaches the Close in the finally block.
			try
			{
			// Indented formatting puts each nested element on its own indented line; it changes
			// only the layout, not the content.
			writer.Formatting = Formatting.Indented;

			// start document
			writer.WriteStartDocument();

			// start elements
			writer.WriteStartElement("InventoryReport");

			writer.WriteStartElement("DateOfReport");
			// This is today's date in the current culture's short date format, so the text differs
			// between machines with different regional settings.
			writer.WriteString(DateTime.Today.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("InventoryGroups");

			// loop thru and output the groups
			int groupCount;
			// Groups are written in list order; each InventoryGroup element opened here is closed
			// after its items, which keeps the nesting balanced.
			for (groupCount = 0; groupCount < InventoryGroups.Count; groupCount++)
			{
				InventoryItemGroup Group = InventoryGroups[groupCount];
				writer.WriteStartElement("InventoryGroup");

				writer.WriteStartElement("Name");
				writer.WriteString(Group.Name);
				writer.WriteEndElement();

				int itemCount;
				for (itemCount = 0; itemCount < Group.Count; itemCount++)
				{
					InventoryItem Item = Group[itemCount];

					// Deleted items are skipped entirely, so a group whose items are all deleted
					// still gets an InventoryGroup element with only a Name.
					if (!Item.IsDeleted)
					{
						// These totals start at zero, so an item with no locations, or an empty
						// selection list, reports zero quantities, an empty location name and GL
						// account, and N/A weeks on hand.
						decimal usage = 0.0M;
						decimal onHand = 0.0M;
						decimal available = 0.0M;
						decimal allocated = 0.0M;
						decimal reorderPoint = 0.0M;
						decimal weeksOnHand = 0.0M;
						string locationName = string.Empty;

						decimal wip = 0.0M;
						decimal committed = 0.0M;
						decimal ordered = 0.0M;
						
						string glAccountNumber = "";
						decimal dollarsOnHand = 0.0M;

						if (Item.ItemLocations.Count >= 1)
						{
							// Each selected branch contributes in turn, so the totals are sums
							// across the selection. A null entry means all locations: it replaces
							// any branch names gathered so far with "All Location" and adds every
							// ItemLocation of the item.
							foreach (Branch itemLocation in selectedItemLocations)
							{
								if (itemLocation == null)
									locationName = "All Location";
								else
								{
									// Names are joined with a comma and a space; for example,
									// branches North then South give "North, South".
									if (locationName.Length > 0)
										locationName += ", ";
									locationName += itemLocation.BranchName;
								}

								foreach (ItemLocation locItem in Item.ItemLocations)
								{
									if (itemLocation == null)
									{
										// Each quantity is rounded to four decimal places before
										// it is added, so a value of 2.123456 contributes 2.1235.
										usage += Convert.ToDecimal(Math.Round(locItem.UsagePerWeek, 4));
										onHand += Convert.ToDecimal(Math.Round(locItem.QuantityOnHand, 4));
										available += Convert.ToDecimal(Math.Round(locItem.AvailableQuantity, 4));
										allocated += Convert.ToDecimal(Math.Round(locItem.QuantityAllocated, 4));
										reorderPoint += Convert.ToDecimal(Math.Round(locItem.ReorderPoint, 4));
										wip += Convert.ToDecimal(Math.Round(locItem.WIPQuantity, 4));
										committed += Convert.ToDecimal(Math.Round(locItem.CommittedQuantity, 4));
										ordered += Convert.ToDecimal(Math.Round(locItem.QuantityOnOrdered, 4));
										// In the all-locations case, every non-empty GL account
										// number is appended with a plain comma; for example, 4000
										// and 4100 give "4000,4100".
										if (!string.IsNullOrEmpty(locItem.GLAccountNumber))
										{
											if (glAccountNumber.Length > 0)
												glAccountNumber += ",";
											glAccountNumber += locItem.GLAccountNumber;
										}

									}
									else if (locItem.BranchID == itemLocation.BranchID)
									{
										// For a specific branch, only the first ItemLocation whose
										// BranchID matches is added. The break below stops the
										// scan, so later entries with the same BranchID are
										// ignored.
										usage += Convert.ToDecimal(Math.Round(locItem.UsagePerWeek, 4));
										onHand += Convert.ToDecimal(Math.Round(locItem.QuantityOnHand, 4));
										available += Convert.ToDecimal(Math.Round(locItem.AvailableQuantity, 4));
										allocated += Convert.ToDecimal(Math.Round(locItem.QuantityAllocated, 4));
										reorderPoint += Convert.ToDecimal(Math.Round(locItem.ReorderPoint, 4));
										wip += Convert.ToDecimal(Math.Round(locItem.WIPQuantity, 4));
										committed += Convert.ToDecimal(Math.Round(locItem.CommittedQuantity, 4));
										ordered += Convert.ToDecimal(Math.Round(locItem.QuantityOnOrdered, 4));
										if (!string.IsNullOrEmpty(locItem.GLAccountNumber))
										{
											// Here the GL account number is overwritten rather
											// than appended, so the latest matching non-empty
											// value replaces whatever text was built so far.
											glAccountNumber = locItem.GLAccountNumber;
										}
										break;
									}
								}
							}

							// calculate the weeks on hand
							if (usage > 0.0M)
								weeksOnHand = Convert.ToDecimal(Math.Round(onHand / usage, 4));
						}

						//calculate dollars on hand
						dollarsOnHand = onHand * Convert.ToDecimal(Item.Cost);

						// write the item
						writer.WriteStartElement("InventoryItem");

						// Element names and their order define the XML layout of the report file,
						// so renaming or reordering them changes the output format.
						writer.WriteStartElement("Code");
						writer.WriteString(Item.Code);
						writer.WriteEndElement();

						writer.WriteStartElement("Category");
						writer.WriteString(Item.Category);
						writer.WriteEndElement();

						writer.WriteStartElement("Description");
						writer.WriteString(Item.Description);
						writer.WriteEndElement();

						writer.WriteStartElement("ItemType");
						// Non-string properties are written with ToString, so their text follows
						// their type's default formatting and the current culture.
						writer.WriteString(Item.ItemType.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Cost");
						writer.WriteString(Item.Cost.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("PurchaseCost");
						writer.WriteString(Item.PurchaseCost.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("PreparationCost");
						writer.WriteString(Item.PreparationCost.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("CostMethod");
						writer.WriteString(Item.CostMethod.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("UnitOfStock");
						writer.WriteString(Item.UnitOfStock);
						writer.WriteEndElement();

						writer.WriteStartElement("UnitOfPurchase");
						writer.WriteString(Item.UnitOfPurchase);
						writer.WriteEndElement();

						writer.WriteStartElement("UnitOfResell");
						writer.WriteString(Item.UnitOfResell);
						writer.WriteEndElement();

						writer.WriteStartElement("OnHandQuantity");
						writer.WriteString(onHand.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("AllocatedQuantity");
						writer.WriteString(allocated.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("AvailableQuantity");
						writer.WriteString(available.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("ReorderPoint");
						writer.WriteString(reorderPoint.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("SalesTax");
						writer.WriteString(Item.SalesTax.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("PurchaseTax");
						writer.WriteString(Item.PurchaseTax.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("TypicalLotQuantity");
						writer.WriteString(Item.TypicalLotQuantity.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("PurchaseLeadTime");
						writer.WriteString(Item.PurchaseLeadTime.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("GroupName");
						writer.WriteString(Item.GroupName);
						writer.WriteEndElement();

						// LocationName is the joined branch names or "All Location". It is empty
						// when the item has no locations or no branch was selected.
						writer.WriteStartElement("LocationName");
						writer.WriteString(locationName);
						writer.WriteEndElement();

						writer.WriteStartElement("Perpetual");
						writer.WriteString(Item.Perpetual.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Resell");
						writer.WriteString(Item.Resell.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Purchase");
						writer.WriteString(Item.Purchase.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("SpecialOrder");
						writer.WriteString(Item.SpecialOrder.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("UsagePerWeek");
						writer.WriteString(usage.ToString());
						writer.WriteEndElement();

						// Weeks on hand is on-hand divided by weekly usage, rounded to four
						// places, and is computed only when usage is positive. For example, 30 on
						// hand with usage 4 gives 7.5. Zero or negative usage prints N/A instead.
						writer.WriteStartElement("WeeksOnHand");
						if (usage <= 0.0M)
							writer.WriteString("N/A");
						else
							writer.WriteString(weeksOnHand.ToString());
						writer.WriteEndElement();

						// Dollars on hand is the on-hand total times the item cost, with no
						// rounding; for example, 7.5 units at cost 2 gives 15. It is zero when the
						// item has no locations.
						writer.WriteStartElement("DollarsOnHand");
						writer.WriteString(dollarsOnHand.ToString());
						writer.WriteEndElement();

						// Element names do not always match property names: the conversion factors
						// come from PUOMConversionFactor and RUOMConversionFactor, and Owner comes
						// from OwnerName.
						writer.WriteStartElement("PurchasingConversionFactor");
						writer.WriteString(Item.PUOMConversionFactor.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("ResellConversionFactor");
						writer.WriteString(Item.RUOMConversionFactor.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Notes");
						writer.WriteString(Item.Notes);
						writer.WriteEndElement();

						writer.WriteStartElement("ExtraField1");
						writer.WriteString(Item.ExtraField1);
						writer.WriteEndElement();

						writer.WriteStartElement("ExtraField2");
						writer.WriteString(Item.ExtraField2);
						writer.WriteEndElement();

						writer.WriteStartElement("Length");
						writer.WriteString(Item.Length.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("WasteFactor");
						writer.WriteString(Item.WasteFactor.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Weight");
						writer.WriteString(Item.Weight.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Volume");
						writer.WriteString(Item.Volume.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("BinLocation");
						writer.WriteString(Item.BinLocation);
						writer.WriteEndElement();

						writer.WriteStartElement("ResellPrice");
						writer.WriteString(Item.ResellPrice.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("ResellLeadTime");
						writer.WriteString(Item.ResellLeadTime.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("AllowDecimalInResellQty");
						writer.WriteString(Item.AllowDecimalInResellQty.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("HasOwner");
						writer.WriteString(Item.HasOwner.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("Owner");
						writer.WriteString(Item.OwnerName);
						writer.WriteEndElement();

						writer.WriteStartElement("PurchaseDescription1");
						writer.WriteString(Item.PurchaseDescription1);
						writer.WriteEndElement();

						writer.WriteStartElement("PurchaseDescription2");
						writer.WriteString(Item.PurchaseDescription2);
						writer.WriteEndElement();

						// GLAccountNumber holds the comma-joined or last-matched account text
						// built while totalling the locations.
						writer.WriteStartElement("GLAccountNumber");
						writer.WriteString(glAccountNumber);
						writer.WriteEndElement();

						writer.WriteStartElement("Planner");
						writer.WriteString(Item.Planner);
						writer.WriteEndElement();

						writer.WriteStartElement("Class");
						writer.WriteString(Item.Class);
						writer.WriteEndElement();

						writer.WriteStartElement("CommittedQuantity");
						writer.WriteString(committed.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("WIPQuantity");
						writer.WriteString(wip.ToString());
						writer.WriteEndElement();

						writer.WriteStartElement("OrderedQuantity");
						writer.WriteString(ordered.ToString());
						writer.WriteEndElement();

						writer.WriteEndElement();

						writer.Flush();
					}
				}

				// Closes the InventoryGroup element opened at the top of this group's iteration,
				// after all its items.
				writer.WriteEndElement();

				// Flushing after each group, as after each item, pushes buffered text to the file
				// as the report grows.
				writer.Flush();

			}

			// Closes InventoryGroups; the next call closes the InventoryReport root, matching the
			// two elements opened before the group loop.
			writer.WriteEndElement();

			writer.WriteEndElement();

			// A final flush before the finally block closes the writer.
			writer.Flush();
			}
			finally
			{
			// Close also closes the file, and runs even when an exception is thrown earlier.
			writer.Close();
			}
		}

	}
}
