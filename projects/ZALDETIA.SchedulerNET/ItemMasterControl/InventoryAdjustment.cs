/*
 * Applies an express internal requisition to inventory stock. It reads the item's multilevel BOM
 * XML into pairs of part code and per-unit quantity, and subtracts the scaled quantity of each
 * perpetual child part at a chosen branch. It then adds the requested quantity to the parent if
 * the parent is perpetual. Each adjusted item gets one UpdateItemLocationAndInventoryTransaction
 * call through the injected BaseDataAccess.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;
using System.Xml;

namespace ZALDETIA.ItemMasterControl
{
    public class InventoryAdjustment
    {
        BaseDataAccess _DA;

        public InventoryAdjustment(BaseDataAccess pDA)
        {
            _DA = pDA;
        }

		/// <summary>
		/// Does nothing if no item has itemMasterID. Example: a BOM value of 2 and a qty of 5 post
		/// -10 on-hand and available to that child, then +5 to the parent.
		/// </summary>
		public void AdjustInventoryQuantityForExpressIR(int itemMasterID, int branchID, double qty, Guid userID)
        {
			InventoryItem item = _DA.GetInventoryItem(itemMasterID);

			if (item != null)
			{
				InventoryItem parentItem = (InventoryItem)item.Clone();

				// The list is empty, never null, when MultilevelBOM is an empty string.
				List<PartValue> childParts = GetChildParts(parentItem.MultilevelBOM);

				if (childParts != null && childParts.Count > 0)
				{
					foreach (PartValue partValue in childParts)
					{
						double childPartValue = -1 * partValue.Value * qty;
                        // A code that finds no item, or whose item is not perpetual, is skipped
                        // with no transaction.
                        InventoryItem childItem = _DA.GetInventoryItemByCode(partValue.PartCode);
                        if (childItem != null && childItem.Perpetual)
						{
							//only update parts that are perpetual
							double onHandQtyAdjustment = childPartValue;
							double availQtyAdjustment = childPartValue;
							InventoryItem currentChildItem = (InventoryItem)childItem.Clone();
							currentChildItem.OnHandQuantity = currentChildItem.OnHandQuantity - childPartValue;
							currentChildItem.AvailableQuantity = currentChildItem.AvailableQuantity - childPartValue;

							int perpetualBranch = 0;
							// The cast needs ItemLocations to be a List<ItemLocation> at runtime.
							// A default location with BranchID 0 falls through to the checks below
							// as if none were found.
							ItemLocation defaultLocation = ((List<ItemLocation>)childItem.ItemLocations).Find(x => x.DefaultLocation);
							//find branch for perpetual
							if (defaultLocation != null)
							{
								perpetualBranch = defaultLocation.BranchID;
							}

							//if we can't find default location, check the supplied branch id
							//if branch id is set to "All" then use the first selected item location
							if (perpetualBranch == 0)
							{
								// The child's branch comes from the default location first, then
								// the caller's branchID, then the clone's SelectedItemLocation
								// when branchID is 0.
								if (branchID != 0)
									perpetualBranch = branchID;
								else
									perpetualBranch = currentChildItem.SelectedItemLocation;
							}

                            _DA.UpdateItemLocationAndInventoryTransaction(childItem.ItemID,
                                perpetualBranch,
                                0.0,
                                onHandQtyAdjustment,
                                0.0,
                                availQtyAdjustment,
                                0.0,
                                0.0,
                                0.0,
                                "Processing express Internal Requisition child part",
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                userID,
                                default,
                                Inventory.IIT,
                                TransactionSources.WorkOrder,
                                default,
                                default,
                                new UpdateSubLocationInfo(default(int?)));
                        }
					}
				}

				// The parent skips the default-location lookup used for children and takes
				// branchID, or SelectedItemLocation when branchID is 0.
				if (parentItem.Perpetual)
				{
					//update parent value
					double onHandQtyAdjustment = qty;
					double availQtyAdjustment = qty;

                    _DA.UpdateItemLocationAndInventoryTransaction(parentItem.ItemID,
                                branchID != 0 ? branchID : parentItem.SelectedItemLocation,
                                0.0, 
                                onHandQtyAdjustment, 
                                0.0, 
                                availQtyAdjustment, 
                                0.0, 
                                0.0, 
                                0.0,
                                "Processing express Internal Requisition parent part",
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                default,
                                userID, 
                                default, 
                                Inventory.IIT,
                                TransactionSources.WorkOrder,
                                default,
                                default,
                                null);
                }
            }
        }

		private class PartValue
		{
			string _PartCode;
			double _Value;

			public string PartCode
			{
				get { return _PartCode; }
				set { _PartCode = value; }
			}

			public double Value
			{
				get { return _Value; }
				set { _Value = value; }
			}

			/// <summary>
			/// double.Parse uses the current culture and throws on non-numeric text. Parsing
			/// happens in GetChildParts before the adjustment loop, so such a failure stops the
			/// call before any stock is posted.
			/// </summary>
			public PartValue(string code, string value)
			{
				_PartCode = code;
				_Value = double.Parse(value);
			}
		}

		/// <summary>
		/// get child part code from multileveBOM Xml
		/// </summary>
		/// <param name="bomXML"></param>
		private List<PartValue> GetChildParts(string bomXML)
		{
			XmlDocument xmlDoc = new XmlDocument();
			string partCode = string.Empty;
			string partValue = string.Empty;

			List<PartValue> childParts = new List<PartValue>();

			// A null string throws here, an empty one returns an empty list, and malformed XML
			// makes LoadXml throw.
			if (bomXML.Length > 0)
			{
				xmlDoc.LoadXml(bomXML);

				// //parts matches parts elements at any depth, so every BOM level is flattened
				// into one list. A code listed twice yields two entries, and each is adjusted
				// separately.
				XmlNodeList xmlNodes = xmlDoc.SelectNodes("//parts");

				if (xmlNodes.Count > 0)
				{
					for (int i = 0; i < xmlNodes.Count; i++)
					{
						XmlNode xmlNode = xmlNodes.Item(i);

						if (xmlNode.HasChildNodes)
						{
							for (int j = 0; j < xmlNode.ChildNodes.Count; j++)
							{
								// Resetting these for each entry keeps a part that lacks id or
								// value from inheriting the previous entry's text.
								partCode = string.Empty;
								partValue = string.Empty;
								XmlNode childNode = xmlNode.ChildNodes.Item(j);
								for (int k = 0; k < childNode.ChildNodes.Count; k++)
								{
									XmlNode grandChildNode = childNode.ChildNodes.Item(k);
									// Names are compared case-insensitively, and any entry element
									// name is accepted. If id or value repeats, the last one wins.
									// Example: <parts><p><ID>A1</ID><Value>2</Value></p></parts>
									// yields A1 with 2.
									if (grandChildNode.Name.ToLower() == "id")
									{
										partCode = grandChildNode.InnerText;
									}
									if (grandChildNode.Name.ToLower() == "value")
									{
										partValue = grandChildNode.InnerText;
									}
								}

								// An entry lacking either field is dropped without error.
								if (partCode != string.Empty && partValue != string.Empty)
								{
									childParts.Add(new PartValue(partCode, partValue));
								}
							}
						}
					}
				}
			}

			return childParts;
		}
    }
}
