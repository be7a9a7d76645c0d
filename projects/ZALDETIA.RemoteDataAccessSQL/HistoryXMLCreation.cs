/*
 * Builds name/value snapshots of a quote header, and of each line item master with its line items,
 * as HistoryGroups keyed by backend names. It then compares a fresh snapshot with a stored older
 * one to produce history entries that carry an action and, when enabled, a list of changed values.
 * The Create methods fill the groups. The Generate methods parse the old serialized snapshot,
 * choose an action such as created, copied, modified, deleted or canceled, and diff the matching
 * groups and entries as strings. Name lookups go through the shared data access object on the
 * caller's connection and transaction. A missing application configuration falls back to defaults.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	///  Creates XML for quote history.
	/// </summary>
	public partial class HistoryXMLCreation
	{
		/// <summary>
		/// Data access object behind every name lookup here: clients, vendors, users, shipping
		/// methods and zones, two step companies, promotions and quote numbers. It also supplies
		/// the GenerateQuoteHistoryDetail and GenerateLIHistory switches that decide whether change
		/// details are computed. Each lookup is given the caller's connection and transaction.
		/// </summary>
		private ZALDETIA.IDataAccess.ARemoteDataAccessSQL		m_oRDASQL;
		/// <summary>
		/// Optional configuration. Every use in this class checks it for null and otherwise falls
		/// back to a default: no note entries, no promotions, no child line history, no history for
		/// negative line numbers, the labels "Comment" and "Installation", an empty system name in
		/// copy notes, and excluding incomplete payments from the cash deposit total.
		/// </summary>
		private clsApplicationConfiguration					m_oAppConfig;
		/// <summary>
		/// Numbers and dates use the invariant culture, so a snapshot written under one regional
		/// setting matches one written under another. ProcessGroup compares the stored strings
		/// directly, so culture-dependent text would show unchanged values as modified.
		/// </summary>
		private System.IFormatProvider m_ipFormat;
		/// <summary>
		/// Header prefix for unit configuration details. ProcessAttributeDisplayRows appends " | "
		/// and the unit number, giving labels such as "Unit Configuration | 2".
		/// </summary>
		private const string UNIT_CONFIGURATION_NAME="Unit Configuration";

		/// <summary>
		/// Both dependencies are kept for the life of the object. appConfig may be null, but rdaSQL
		/// must be set for any method that looks up a name or reads one of its history switches.
		/// </summary>
		public HistoryXMLCreation(ZALDETIA.IDataAccess.ARemoteDataAccessSQL rdaSQL, clsApplicationConfiguration appConfig)
		{
			m_oRDASQL		= rdaSQL;
			m_oAppConfig		= appConfig;
			m_ipFormat	= System.Globalization.CultureInfo.InvariantCulture;
		}

		#region General Heading Methods
		/// <summary>
		/// Creates line item master history item.
		/// </summary>
		/// <param name="lineItemMaster">Line item master object</param>
		/// <param name="conn"></param>
		/// <param name="trans"></param>
		/// <returns></returns>
		public LineItemMasterHistory CreateLineItemMasterHistoryXML(clsLineItemMaster lineItemMaster, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// The display number and the all-canceled flag are stored outside the groups.
			// GenerateLineItemMasterHistory reads them directly from an old snapshot to fill
			// OldMasterNumber and the line number detail, and to raise AllLinesCanceled.
			LineItemMasterHistory oLineItemMasterHistory = new LineItemMasterHistory();
			oLineItemMasterHistory.LineNumberForDisplay = lineItemMaster.NumberForDisplay;
			oLineItemMasterHistory.AllLinesCanceled = lineItemMaster.AllLinesCanceled;

			// Master-level groups go into the snapshot's own History, separate from the per-line
			// groups, so the master can be diffed on its own.
			CreateLineItemMasterHistoryXML(oLineItemMasterHistory, lineItemMaster, conn, trans);
			foreach (clsLineItem oLI in lineItemMaster.LineItems)
			{
				// Each top-level line gets a LineItemHistory registered under its LineItemID in
				// the snapshot's flat LineItemHistory collection. GenerateLineItemHistory later
				// finds lines with ContainsKey on that ID, so the ID, not the position or the
				// number, ties an old line to a new one.
				CreateLineItemHistoryXML(oLineItemMasterHistory, oLineItemMasterHistory.LineItemHistory.AddLineItemHistory(oLI.LineItemID, oLI.Number), oLI, conn, trans);
			}

			return oLineItemMasterHistory;
		}

		/// <summary>
		/// Creates line item master group XML for history.
		/// </summary>
		/// <param name="lineItemMaster">line item master object</param>
		private void CreateLineItemMasterHistoryXML(LineItemMasterHistory limHistory, clsLineItemMaster lineItemMaster, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Fills the master's General, PK Information and Vendor Information groups. Only the
			// vendor group uses the connection, for its name lookup.
			CreateLineItemMasterGeneralHistory(limHistory.History, lineItemMaster);
			CreateLineItemPKInformationHistory(limHistory.History, lineItemMaster);
			CreateLineItemMasterDealerVendorHistory(limHistory.History, lineItemMaster, conn, trans);

			return;
		}

		/// <summary>
		/// Creates line item master PK information history XML.
		/// </summary>
		private void CreateLineItemPKInformationHistory(HistoryGroups hgs, clsLineItemMaster lim)
		{
			// GenerateHistoryDetail matches groups to the old snapshot by BackendName, and
			// ProcessGroup matches entries by their backend names. The group and entry keys
			// written by the Create methods must therefore match those in stored snapshots, or the
			// affected group or entry yields no detail at all.
			HistoryGroup hg = hgs.CreateGroup("PK Information", "PKInformation");
			hg.HistoryEntries.AddEntry("Description", lim.Description);
			hg.HistoryEntries.AddEntry("PK Version", lim.PKVersionNumber.ToString());
			hg.HistoryEntries.AddEntry("Product Knowledge Version", lim.ProductKnowledgeVer.ToString());
			hg.HistoryEntries.AddEntry("Last Product Knowledge Update Skip Status", lim.LastPKUpdateSkipStatus.ToString());
		}

		/// <summary>
		/// Creates Line Item Master general history XML.
		/// </summary>
		private void CreateLineItemMasterGeneralHistory(HistoryGroups hgs, clsLineItemMaster lim)
		{
			HistoryGroup hg = hgs.CreateGroup("General", "General");

			hg.HistoryEntries.AddEntry("Deleted", lim.Deleted.ToString());
			hg.HistoryEntries.AddEntry("Quantity", lim.Quantity.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Reorder Flag", lim.ReorderFlag.ToString(m_ipFormat));
		}

		/// <summary>
		/// Creates Line Item Master vendor group XML for history.
		/// </summary>
		/// <param name="lim">Line item master</param>
		private void CreateLineItemMasterDealerVendorHistory(HistoryGroups hgs, clsLineItemMaster lim, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// The vendor is recorded by name rather than by ID, so a change of vendor shows the
			// readable old and new names.
			HistoryGroup hg = hgs.CreateGroup("Vendor Information", "VendorInformation");

			// The name is fetched only when a dealer vendor is attached with a positive VendorID.
			// A null vendor, or an ID of zero or below, records the literal "None", so removing
			// the vendor reads as a change to "None".
			hg.HistoryEntries.AddEntry("Vendor",
                (lim.DealerVendor != null && lim.DealerVendor.VendorID > 0) ? m_oRDASQL.GetDealerVendorName(lim.DealerVendor.VendorID, conn, trans) : "None"
                );
		}

		/// <summary>
		/// Creates line item XML for history.
		/// </summary>
		private void CreateLineItemHistoryXML(LineItemMasterHistory limHistory, LineItemHistory liHistory, clsLineItem li, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Only CanceledStatus.Canceled counts as canceled; every other status is stored as
			// false. GenerateLineItemHistory compares this flag from the old snapshot with the
			// line's current status to raise LineItemCanceled.
			liHistory.Canceled = (li.Canceled == CanceledStatus.Canceled);
			// Each helper adds one group to this line's own HistoryGroups. Of these, only the
			// General group resolves a name through the database, so only it receives the
			// connection and transaction.
			CreateLineItemManufacturerPricingHistory(liHistory.History, li);
			CreateLineItemGeneralHistory(liHistory.History, li, conn, trans);
			CreateLineItemPKInformationHistory(liHistory.History, li);
			CreateLineItemIntegrationHistory(liHistory.History, li);
			CreateLineItemCustomerPricingHistory(liHistory.History, li);
			CreateLineItemDealerPricingHistory(liHistory.History, li);
			CreateLineItemCustomUnitHistory(liHistory.History, li);
			CreateLineItemTwoStepHistory(liHistory.History, li);
			CreateLineItemPriceLockingHistory(liHistory.History, li);
			CreatePOLineItemHistory(liHistory.History, li);
			CreateLineItemProductGroupInformation(liHistory.History, li);
			CreateLineItemPriceOverridesHistory(liHistory.History, li);
			CreateLineItemNotesHistory(liHistory.History, li);

			// Generate History for Child Lines
			if (m_oAppConfig != null && m_oAppConfig.GenerateLineItemHistoryForChildLines)
			{
				foreach (clsLineItem childLine in li.LineItems)
				{
					// Children, and recursively their children, are registered in the master's
					// flat LineItemHistory collection rather than under their parent line, each
					// keyed by its own LineItemID.
					CreateLineItemHistoryXML(limHistory, limHistory.LineItemHistory.AddLineItemHistory(childLine.LineItemID, childLine.Number), childLine, conn, trans);
				}
			}
		}

		/// <summary>
		/// Creates line item pricing overrides XML for history.
		/// </summary>
		/// <param name="li">Line item object</param>
		private void CreateLineItemPriceOverridesHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Several of these flags also appear in the Customer Pricing and Dealer Pricing
			// groups. Because ProcessGroup diffs each group separately, a change to such a flag
			// produces one detail line for each group that holds it.
			HistoryGroup hg = hgs.CreateGroup("Pricing Overrides", "PricingOverrides");

			hg.HistoryEntries.AddEntry("Overridden Dealer Price", li.OverriddenDealerPrice.ToString());
			hg.HistoryEntries.AddEntry("Override Customer Price", li.OverrideCustomerPrice.ToString());
			hg.HistoryEntries.AddEntry("Override Dealer Discount", li.OverrideDealerDiscount.ToString());
			hg.HistoryEntries.AddEntry("Override Dealer Price", li.OverrideDealerPrice.ToString());
		}

		/// <summary>
		/// Creates line item manufacturer pricing XML for history.
		/// </summary>
		/// <param name="li">Line item object</param>
		private void CreateLineItemManufacturerPricingHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Manufacturer-side prices and costs, all written with the invariant culture.
			HistoryGroup hg = hgs.CreateGroup("Manufacturer Pricing", "ManufacturerPricing");

			hg.HistoryEntries.AddEntry("List Price",						li.ListPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Manufacturer Cost",					li.ManufacturerCost.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Manufacturer Extended Cost",		li.ManufacturerExtendedCost.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Manufacturer Extended Price",		li.ManufacturerExtendedPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Manufacturer Freight",				li.ManufacturerFreight.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Manufacturer Price",				li.ManufacturerPrice.ToString(m_ipFormat));
		}


		/// <summary>
		/// Creates the line item notes XML for history.
		/// </summary>
		/// <param name="li">Line item</param>
		private void CreateLineItemNotesHistory(HistoryGroups hgs, clsLineItem li)
		{
			// The group is created even when no entry is added, so the snapshot always contains a
			// Notes group to match against.
			HistoryGroup hg = hgs.CreateGroup("Notes", "Notes");

			// Note titles come from QuoteNoteConfigs, so without configuration no note entries are
			// recorded.
			if (m_oAppConfig != null)
			{
				// LINotes holds an XML document whose root's direct children are the individual
				// notes. LoadXml throws an XmlException on malformed text. Nothing here catches
				// it, so it propagates out of CreateLineItemMasterHistoryXML.
				if ((li.LINotes != null) && (li.LINotes.Length > 0))
				{
					System .Xml.XmlDocument xmlDoc = new XmlDocument();
					xmlDoc.LoadXml(li.LINotes);
					foreach (System.Xml.XmlNode childNode in xmlDoc.DocumentElement.ChildNodes)
					{
                        // Every digit anywhere in the element name is concatenated in order:
                        // "Note3" gives "3", "Note12" gives "12", and an element name with no
                        // digits is ignored.
                        System.Text.StringBuilder sbDigitsInNodeName = new System.Text.StringBuilder();
                        for (int i = 0; i < childNode.Name.Length; i++)
                        {
                            if (Char.IsDigit(childNode.Name[i]))
                            { sbDigitsInNodeName.Append(childNode.Name[i]); }
                        }

                        // LI Note Names are prefixed with "Note"; if we detected numbers, assume that's what this node is.
                        if (sbDigitsInNodeName.Length > 0)
                        {
                            // A digit string beyond the int range throws an OverflowException.
                            // Char.IsDigit also accepts non-ASCII decimal digits, which int.Parse
                            // rejects with a FormatException.
                            int iNoteNumGlobalIndex = int.Parse(sbDigitsInNodeName.ToString());

                            // The number is a one-based position in QuoteNoteConfigs, the same
                            // list that quote notes use: "Note3" maps to QuoteNoteConfigs[2]. It
                            // must lie between 1 and the number of configured notes.
                            QuoteNoteConfiguration qnc =
                                m_oAppConfig.QuoteNoteConfigs[iNoteNumGlobalIndex - 1];

                            // The configured title is the display name and the element name is the
                            // key, so renaming a note's title does not break matching with old
                            // snapshots. The value is the element's inner text.
                            hg.HistoryEntries.AddEntry(qnc.Name, childNode.Name, childNode.InnerText);
                        }
					}
				}
			}

			return;
		}

		/// <summary>
		/// Builds the line's General group. Besides plain fields, it resolves the shipping method
		/// name and takes the comment and installation charge labels from configuration.
		/// </summary>
		private void CreateLineItemGeneralHistory(HistoryGroups hgs, clsLineItem li, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			HistoryGroup hg = hgs.CreateGroup("General", "General");

			hg.HistoryEntries.AddEntry("Quantity", li.Quantity.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Calculate Price", li.CalculatePrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Canceled", li.Canceled.ToString());
			hg.HistoryEntries.AddEntry("Configuration Status", li.ConfigurationStatus.ToString());
			// Dates are cut to yyyy-MM-dd, so a change in time of day alone produces no
			// difference. HideDetail is stored with the entry and is carried into any detail that
			// ProcessGroup creates from it.
			hg.HistoryEntries.AddEntry("Order Date", li.OrderDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Project Name", li.ProjectName);
			hg.HistoryEntries.AddEntry("PO Number", li.PONumber);
			hg.HistoryEntries.AddEntry("CPR Number", li.CPRNumber);
			hg.HistoryEntries.AddEntry("Ship Date", li.ShipDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Lead Time", li.LeadTime.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Line Item Quantity", li.LineItemQuantity.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Number", li.Number.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Production Status", li.productionStatus.ToString());
			hg.HistoryEntries.AddEntry("Purchasing Lead-Time", li.PurchasingLeadTime.ToString());
			hg.HistoryEntries.AddEntry("Quantity Can Have Decimal", li.QuantityCanHaveDecimal.ToString());
			if (m_oAppConfig != null)
			{
				// The display title comes from configuration, but the key stays "Comment", so
				// changing CommentRoomFieldTitle still matches old snapshots. The value recorded
				// is the line's Room.
				hg.HistoryEntries.AddEntry(m_oAppConfig.CommentRoomFieldTitle, "Comment", li.Room);
			}
			else
			{
				hg.HistoryEntries.AddEntry("Comment", "Comment", li.Room);
			}
			// An empty ShippingMethodID skips the lookup and stores an empty string. The quote
			// header's shipping method in CreateRequiredDataHistory is looked up without this
			// check.
			if (li.ShippingMethodID != Guid.Empty)
			{
				hg.HistoryEntries.AddEntry("Shipping Method", m_oRDASQL.GetShippingMethodName(li.ShippingMethodID, conn, trans));
			}
			else
			{
				hg.HistoryEntries.AddEntry("Shipping Method", String.Empty);
			}

			hg.HistoryEntries.AddEntry("Shipping Volume", li.ShippingVolume.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Back Ordered", li.Backordered.ToString());
			hg.HistoryEntries.AddEntry("Can Have Service Charge", li.CanHaveServiceCharge.ToString());
			hg.HistoryEntries.AddEntry("Commissionable", li.Commissionable.ToString());
			hg.HistoryEntries.AddEntry("Custom Color", li.CustomColor.ToString());
			hg.HistoryEntries.AddEntry("Custom Color Type", li.CustomColorType);
			hg.HistoryEntries.AddEntry("Custom Line Type", li.CustomLineType.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom Text Field1", li.CustomTextField1);
			hg.HistoryEntries.AddEntry("Delayed Release Status", li.DelayedReleaseStatus.ToString());
			hg.HistoryEntries.AddEntry("Deleted", li.Deleted.ToString());
			hg.HistoryEntries.AddEntry("Discountable", li.Discountable.ToString());
			hg.HistoryEntries.AddEntry("GLCode", li.GLCode);
			hg.HistoryEntries.AddEntry("Installable", li.Installable.ToString());
			// The label defaults to "Installation" and is replaced by InstallationChargeLabel when
			// configured; with a label of "Setup" the entry is named "Setup Charge".
			string sInstallationTitle = "Installation";
			if (m_oAppConfig != null)
			{
				sInstallationTitle = m_oAppConfig.InstallationChargeLabel;
			}
			hg.HistoryEntries.AddEntry(sInstallationTitle + " Charge", li.InstallationCharge.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Last Reprice Date", li.LastRepriceDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Limitations", li.Limitations);
			hg.HistoryEntries.AddEntry("Lock Out ServiceFlag", li.LockOutServiceFlag.ToString());
			hg.HistoryEntries.AddEntry("Managed AccessoryCode", li.ManagedAccessoryCode);
			hg.HistoryEntries.AddEntry("Manufacturing Not Required", li.ManufacturingNotRequired.ToString());
			hg.HistoryEntries.AddEntry("Maximum Qty", li.MaximumQty.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Maximum Qty Enabled", li.MaximumQtyEnabled.ToString());
			hg.HistoryEntries.AddEntry("Needs Custom Color", li.NeedsCustomColor.ToString());
			hg.HistoryEntries.AddEntry("OSMCount", li.OSMCount.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Package Separate", li.PackageSeparate.ToString());
			hg.HistoryEntries.AddEntry("Reason Code", li.ReasonCode.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Reason Code Date",  li.ReasonCodeDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("RefItemNum", li.RefItemNum);
			hg.HistoryEntries.AddEntry("RefOrderNum", li.RefOrderNum);
			hg.HistoryEntries.AddEntry("RefSequenceNum", li.RefSequenceNum);
			hg.HistoryEntries.AddEntry("RefSpacerNum", li.RefSpacerNum);
			hg.HistoryEntries.AddEntry("Responsibility Code", li.ResponsibilityCode.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Restock Pct", li.RestockPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Rush Order", li.RushOrder.ToString());
			hg.HistoryEntries.AddEntry("Service Charge", li.ServiceCharge.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("TaskID", li.TaskID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total SurtaxAmt", li.TotalSurtaxAmt.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Zero Price", li.ZeroPrice.ToString());
		}

		private void CreateLineItemPKInformationHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Reads product fields and the ExtraDataClass values of the line. ExtraDataClass must
			// be set on every line passed in, since its members are read without a null check.
			HistoryGroup hg = hgs.CreateGroup("PK Information", "PKInformation");

			hg.HistoryEntries.AddEntry("Category1", li.Category1);
			hg.HistoryEntries.AddEntry("Category2", li.Category2);
			hg.HistoryEntries.AddEntry("Category3", li.Category3);
			hg.HistoryEntries.AddEntry("Category4", li.Category4);
			hg.HistoryEntries.AddEntry("Category5", li.Category5);
			hg.HistoryEntries.AddEntry("Weight", li.Weight.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Send To Manufacturing", li.SendToManufacturing.ToString());
			hg.HistoryEntries.AddEntry("Category Code", li.CategoryCode);
			hg.HistoryEntries.AddEntry("Description", li.Description);
			hg.HistoryEntries.AddEntry("Family", li.Family);
			hg.HistoryEntries.AddEntry("Product Code", li.ProductCode);
			hg.HistoryEntries.AddEntry("Series", li.Series);
			hg.HistoryEntries.AddEntry("Unit Type", li.UnitType);
			hg.HistoryEntries.AddEntry("Warehouse", li.Warehouse);
			hg.HistoryEntries.AddEntry("Air Infiltration 1", li.ExtraDataClass.AirInfiltration1);
			hg.HistoryEntries.AddEntry("Air Infiltration 2", li.ExtraDataClass.AirInfiltration2);
			hg.HistoryEntries.AddEntry("DPrating", li.ExtraDataClass.DPrating);
			hg.HistoryEntries.AddEntry("Long ConfigDesc", li.ExtraDataClass.LongConfigDesc);
			hg.HistoryEntries.AddEntry("OverAll UnitSize", li.ExtraDataClass.OverAllUnitSize);
			hg.HistoryEntries.AddEntry("Ro Height", li.ExtraDataClass.RoHeight);
			hg.HistoryEntries.AddEntry("Ro Width", li.ExtraDataClass.RoWidth);
			hg.HistoryEntries.AddEntry("Short ConfigDesc", li.ExtraDataClass.ShortConfigDesc);
			hg.HistoryEntries.AddEntry("Solar HeatGain 1", li.ExtraDataClass.SolarHeatGain);
			hg.HistoryEntries.AddEntry("Solar HeatGain 2", li.ExtraDataClass.SolarHeatGain2);
			hg.HistoryEntries.AddEntry("U Value", li.ExtraDataClass.UValue);
			hg.HistoryEntries.AddEntry("U Value2", li.ExtraDataClass.UValue2);
			hg.HistoryEntries.AddEntry("Visible Light Transmittance", li.ExtraDataClass.VisibleLightTransmittance);
			hg.HistoryEntries.AddEntry("Visible Light Transmittance 2", li.ExtraDataClass.VisibleLightTransmittance2);
			hg.HistoryEntries.AddEntry("WareHouse Location", li.ExtraDataClass.WareHouseLocation);
			hg.HistoryEntries.AddEntry("Assembly Type", li.AssemblyType.ToString());
			hg.HistoryEntries.AddEntry("Jamb Depth", li.JambDepth.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Jamb Depth Text", li.JambDepthText);
			hg.HistoryEntries.AddEntry("PK Notes", li.PKNotes);
			hg.HistoryEntries.AddEntry("Pre Finished", li.PreFinished.ToString());
			hg.HistoryEntries.AddEntry("Rough Opening Height", li.RoughOpeningHeight.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Rough Opening Width", li.RoughOpeningWidth.ToString(m_ipFormat));
		}

		private void CreateLineItemIntegrationHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Records only the line's IntegrationID.
			HistoryGroup hg = hgs.CreateGroup("Integration", "Integration");
			hg.HistoryEntries.AddEntry("IntegrationID", li.IntegrationID);
		}

		private void CreateLineItemCustomerPricingHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Customer-facing prices, freight, labor, markup and taxes. Flags use their own
			// ToString, while amounts use the invariant culture.
			HistoryGroup hg = hgs.CreateGroup("Customer Pricing", "CustomerPricing");

			hg.HistoryEntries.AddEntry("Customer Extended Price", li.CustomerExtendedPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Customer Price", li.CustomerPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Freight Charge", li.FreightCharge.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Freight Pct", li.FreightPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Freight Taxable", li.FreightTaxable.ToString());
			hg.HistoryEntries.AddEntry("Labor Bucket Amt", li.LaborBucketAmt.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Labor Bucket Pct", li.LaborBucketPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Labor Taxable", li.LaborTaxable.ToString());
			hg.HistoryEntries.AddEntry("Markup Amount", li.MarkupAmt.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Markup Percent", li.MarkupPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Override Customer Price", li.OverrideCustomerPrice.ToString());
			hg.HistoryEntries.AddEntry("Tax1", li.Tax1.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Tax2", li.Tax2.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Customer Is Taxable", li.CustomerIsTaxable.ToString());
			hg.HistoryEntries.AddEntry("Customer List Price", li.CustomerListPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Customer List Price Service", li.CustomerListPriceService.ToString(m_ipFormat));
			// Promotions are listed only when configuration turns on
			// ShowPromotionalCustomerPricing; otherwise the entry is absent from the group
			// altogether.
			if (m_oAppConfig != null && m_oAppConfig.ShowPromotionalCustomerPricing == true)
			{
				string sPromotions = string.Empty;
				// Each applied promotion becomes "Description (Savings)", and promotions are
				// joined with " | ". Promotions "Spring" saving 10.5 and "Bulk" saving 3 give
				// "Spring (10.5) | Bulk (3)". With no promotions, an empty string is still
				// recorded, so removing the last one shows as a change to empty.
				foreach (AppliedCustomerPromotion promo in li.AppliedCustomerPromotions)
				{
					if (sPromotions != string.Empty)
					{
						sPromotions = sPromotions + " | ";
					}
					sPromotions = sPromotions + promo.Description + " (" + promo.Savings.ToString(m_ipFormat) + ")";
				}
				hg.HistoryEntries.AddEntry("Customer Promotions", sPromotions);
			}
		}

		private void CreateLineItemDealerPricingHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Dealer-side prices, charges, markups, taxes and taxability flags.
			HistoryGroup hg = hgs.CreateGroup("Dealer Pricing", "DealerPricing");

			hg.HistoryEntries.AddEntry("Dealer Extended Price", li.DealerExtendedPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Freight", li.DealerFreight.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Handling", li.DealerHandling.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Misc", li.DealerMisc.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Freight Taxable", li.DealerFreightTaxable.ToString());
			hg.HistoryEntries.AddEntry("Dealer Handling Taxable", li.DealerHandlingTaxable.ToString());
			hg.HistoryEntries.AddEntry("Dealer Misc Taxable", li.DealerMiscTaxable.ToString());
			hg.HistoryEntries.AddEntry("Dealer Price", li.DealerPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Markup Amount", li.DealerMarkupAmt.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Markup Percent", li.DealerMarkupPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Override Dealer Price", li.OverrideDealerPrice.ToString());
			hg.HistoryEntries.AddEntry("Override Dealer Discount", li.OverrideDealerDiscount.ToString());
			hg.HistoryEntries.AddEntry("Packing Charge", li.PackingCharge.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Tax3", li.Tax3.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Tax4", li.Tax4.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Apply Discount To Overridden Dealer Price", li.ApplyDiscToOverriddenDealerPrice.ToString());
			hg.HistoryEntries.AddEntry("Dealer Quote Price", li.DealerQuotePrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Dealer Taxable Locked", li.DealerTaxableLocked.ToString());
		}

		private void CreateLineItemCustomUnitHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Special order fields of the line. The key "CustomUnit" is also used by the quote's
			// special order group, which lives in the separate quote snapshot.
			HistoryGroup hg = hgs.CreateGroup("Custom Unit", "CustomUnit");

			hg.HistoryEntries.AddEntry("SpecialOrder Approval", li.SpecialOrderApproval.ToString());
			hg.HistoryEntries.AddEntry("SpecialOrder ApprovalDate", li.SpecialOrderApprovalDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("SpecialOrder Can Copy", li.SpecialOrderCanCopy.ToString());
            hg.HistoryEntries.AddEntry("SpecialOrder Changes Document", li.SpecialOrderChangesDocument);
			hg.HistoryEntries.AddEntry("Special Order Changes Internal Notes", li.SpecialOrderChangesInternalNotes);
            hg.HistoryEntries.AddEntry("SpecialOrder Changes Not Approved", li.SpecialOrderChangesNotApproved);
            hg.HistoryEntries.AddEntry("SpecialOrder Date", li.SpecialOrderDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("SpecialOrder Email Sent", li.SpecialOrderEmailSent.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("SpecialOrder ExpireDate", li.SpecialOrderExpireDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("SpecialOrder Opened", li.SpecialOrderOpened.ToString());
			hg.HistoryEntries.AddEntry("SpecialOrder Status", li.specialOrderStatus.ToString());
			hg.HistoryEntries.AddEntry("Special OrderUnit", li.SpecialOrderUnit.ToString());
			hg.HistoryEntries.AddEntry("SpecialUnit DrawingSet", li.SpecialUnitDrawingSet.ToString());
			hg.HistoryEntries.AddEntry("SpecialUnit PricingSet", li.SpecialUnitPricingSet.ToString());
			hg.HistoryEntries.AddEntry("Once Special Order Approved", li.OnceSpecialOrderApproved.ToString());
			hg.HistoryEntries.AddEntry("Special Order Approval Saved", li.SpecialOrderApprovalSaved.ToString());
			hg.HistoryEntries.AddEntry("Special Order CustomField 1", li.SpecialOrderCustomField1.ToString());
			hg.HistoryEntries.AddEntry("Special Order CustomField 2", li.SpecialOrderCustomField2.ToString());
		}

		private void CreateLineItemTwoStepHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Two step prices and markups, formatted with the invariant culture.
			HistoryGroup hg = hgs.CreateGroup("Two-Step Pricing", "TwoStepPricing");

			hg.HistoryEntries.AddEntry("TwoStep Extended Price", li.TwoStepExtendedPrice.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("TwoStep MarkupAmt", li.TwoStepMarkupAmt.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("TwoStep MarkupPct", li.TwoStepMarkupPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("TwoStep Price", li.TwoStepPrice.ToString(m_ipFormat));
		}

		private void CreateLineItemPriceLockingHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Lock flags for each price level.
			HistoryGroup hg = hgs.CreateGroup("Price Locking", "PriceLocking");

			hg.HistoryEntries.AddEntry("Dealer Price Locked", li.DealerPriceLocked.ToString());
			hg.HistoryEntries.AddEntry("Manufacturer Pricing Locked", li.ManufacturerPricingLocked.ToString());
			hg.HistoryEntries.AddEntry("Customer Price Locked", li.CustomerPriceLocked.ToString());
			hg.HistoryEntries.AddEntry("CustomerListPriceLocked", li.CustomerListPriceLocked.ToString());
			hg.HistoryEntries.AddEntry("DealerQuotePriceLocked", li.DealerQuotePriceLocked.ToString());
		}

		private void CreatePOLineItemHistory(HistoryGroups hgs, clsLineItem li)
		{
			// Copies fields of the line's purchase order sub-object. POLineItem must be set, since
			// its members are read without a null check.
			HistoryGroup hg = hgs.CreateGroup("PO Information", "POInformation");

			hg.HistoryEntries.AddEntry("Integration Status 1", li.POLineItem.IntegrationStatus1.ToString());
			hg.HistoryEntries.AddEntry("Integration Status 2", li.POLineItem.IntegrationStatus2.ToString());
			hg.HistoryEntries.AddEntry("Invoiced", li.POLineItem.Invoiced.ToString());
			hg.HistoryEntries.AddEntry("Order Qty", li.POLineItem.OrderQty.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Original Translated Number", li.POLineItem.OrginalTranslatedNumber.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Rapid Response", li.POLineItem.RapidResponse.ToString());
			hg.HistoryEntries.AddEntry("Rapid Response Allowed", li.POLineItem.RapidResponseAllowed.ToString());
			hg.HistoryEntries.AddEntry("Shippable", li.POLineItem.Shippable.ToString());
			hg.HistoryEntries.AddEntry("Shipped", li.POLineItem.Shipped.ToString());
			hg.HistoryEntries.AddEntry("Special Notes", li.POLineItem.SpecialNotes);
			hg.HistoryEntries.AddEntry("Special Notes System", li.POLineItem.SpecialNotesSystem);
			hg.HistoryEntries.AddEntry("Status Code 1", li.POLineItem.StatusCode1.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Status Code 2", li.POLineItem.StatusCode2.ToString(m_ipFormat));
		}

		private void CreateLineItemProductGroupInformation(HistoryGroups hgs, clsLineItem li)
		{
			// Start and stop dates for quoting, ordering and shipping, each cut to yyyy-MM-dd and
			// marked HideDetail.
			HistoryGroup hg = hgs.CreateGroup("Product Group Information", "ProductGroupInformation");

			hg.HistoryEntries.AddEntry("Start Quote Date", li.StartQuoteDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Start Order Date",	li.StartOrderDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Start Ship Date",	li.StartShipDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Stop Quote Date",	li.StopQuoteDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Stop Order Date",	li.StopOrderDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Stop Ship Date",	li.StopShipDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
		}

		/// <summary>
		/// Decides whether a line came from another quote and, if so, marks historyItem as Copied
		/// with a note naming the source. It returns true only in that case, which lets
		/// GenerateLineItemHistory keep LineItemCreated for lines that were not copied.
		/// </summary>
		private bool CreateLineItemHistoryNote(Guid originalLineItemID, Guid quoteID, ref HistoryEntryLineItem historyItem, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			bool						bReturn		= false;

			Guid originalQuoteID;
			// The source quote is the one that owns the original line. With an empty
			// originalLineItemID, no lookup is made and the source is taken as Guid.Empty.
			if (originalLineItemID != Guid.Empty)
			{
				originalQuoteID = m_oRDASQL.GetQuoteID(originalLineItemID, conn, trans);
			}
			else
			{
				originalQuoteID = Guid.Empty;
			}

			// When the source quote equals quoteID, historyItem is left unchanged and false is
			// returned.
			if (originalQuoteID != quoteID)
			{
				historyItem.HistoryAction = HistoryAction.Copied;
				// The note names the source quote number when one is found. A null or empty number
				// uses the unsaved quote text instead, filled with the configured singular quote
				// name, or with an empty string when there is no configuration.
				string sQuoteNumber = m_oRDASQL.GetQuoteNumber(originalQuoteID, conn, trans);
                if (!string.IsNullOrEmpty(sQuoteNumber))
                { historyItem.Note = string.Format(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.LineItemCopiedFrom, sQuoteNumber); }
                else { historyItem.Note = string.Format(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.LineItemCopiedFromUnsavedQuote, m_oAppConfig != null ? m_oAppConfig.SystemNameRetailQuoteSingularCaps : string.Empty); }
				bReturn = true;
			}

			return bReturn;
		}
		#endregion

		// **************************************************************************
		// Quote Heading
		// **************************************************************************

		#region Quote Heading Methods
		/// <summary>
		/// Creates quote XML for history.
		/// </summary>
		/// <param name="quote">Quote</param>
		public QuoteHistory CreateQuoteHistoryXML(clsQuotation quote, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Fills one group for each area of the quote header into a new QuoteHistory. The
			// object is returned unserialized, and GenerateQuoteHistory compares it with the old
			// snapshot.
			QuoteHistory qHist = new QuoteHistory();

			// The client, required data, quote information and special order groups do name
			// lookups, so only they receive the connection and transaction.
			CreateClientInformationHistory(qHist.History, quote, conn, trans);
			CreateManufacturingDatesHistory(qHist.History, quote);
			CreateGeneralInfoHistory(qHist.History, quote);
			CreateRequiredDataHistory(qHist.History, quote, conn, trans);
			CreatePreferencesHistory(qHist.History, quote);
			CreateQuoteInformationHistory(qHist.History, quote, conn, trans);
			CreateDealerTotalsHistory(qHist.History, quote);
			CreateCreditHistory(qHist.History, quote);			
			CreateCustomFieldsHistory(qHist.History, quote);
			CreateQuoteNotesHistory(qHist.History, quote);
			CreateQuoteSiteMeasurementHistory(qHist.History, quote);
			CreateQuoteSpecialOrderHistory(qHist.History, quote, conn, trans);
			CreateCustomOrderVerificationHistory(qHist.History, quote);
			CreateQuoteDiscountHistory(qHist.History, quote);

			return qHist;
		}

		/// <summary>
		/// Creates Quote Special Order History XML
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateQuoteSpecialOrderHistory(HistoryGroups hgs, clsQuotation quote, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// The assigned user and the owner are recorded by user name, each through its own
			// lookup, so a reassignment shows readable names.
			HistoryGroup hg = hgs.CreateGroup("Custom Unit", "CustomUnit");

			hg.HistoryEntries.AddEntry("Approval", quote.SpecialOrderApproval.ToString(m_ipFormat));
            hg.HistoryEntries.AddEntry("Notes", quote.SpecialOrderApprovalNotes.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Assigned To User", m_oRDASQL.GetUserName(quote.SpecialOrderAssignedToUserID, conn, trans));
			hg.HistoryEntries.AddEntry("Engineer On Order", quote.SpecialOrderEngineerOnOrder.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Expire Date", quote.SpecialOrderExpireDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Owner", m_oRDASQL.GetUserName(quote.SpecialOrderOwnerUserID, conn, trans));
			hg.HistoryEntries.AddEntry("Process Complete", quote.SpecialOrderProcessComplete.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Quantity Reapproval", quote.SpecialOrderQuantityReapproval.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Is Special Order Quote", quote.SpecialOrderQuote.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Is Special Order Soft", quote.SpecialOrderQuoteSoft.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Status ID", quote.SpecialOrderStatusID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("User Requested Review", quote.SpecialOrderUserRequestedReview.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Work Status", quote.SpecialOrderWorkStatus.ToString());
		}

		/// <summary>
		/// Creates quote site measurement XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateQuoteSiteMeasurementHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Site measurement date, cut to a day, plus its status.
			HistoryGroup hg = hgs.CreateGroup("Site Measurement", "SiteMeasurement");

			hg.HistoryEntries.AddEntry("Site Measurement Date", quote.SiteMeasurementDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Site Measurement Status", quote.SiteMeasurementStatus.ToString());
		}

		/// <summary>
		/// Creates quote notes XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateQuoteNotesHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Parsed the same way as line notes in CreateLineItemNotesHistory. Digits in each
			// child element name give a one-based position in QuoteNoteConfigs, which must lie
			// between 1 and the number of configured notes, and malformed XML makes LoadXml throw.
			HistoryGroup hg = hgs.CreateGroup("Notes", "Notes");

			if (m_oAppConfig != null)
			{
				if ((quote.Notes != null) && (quote.Notes.Length > 0))
				{
					System.Xml.XmlDocument xmlDoc = new XmlDocument();
					xmlDoc.LoadXml(quote.Notes);
					foreach (System.Xml.XmlNode childNode in xmlDoc.DocumentElement.ChildNodes)
					{
                        System.Text.StringBuilder sbDigitsInNodeName = new System.Text.StringBuilder();
                        for(int i = 0; i < childNode.Name.Length; i++)
                        { 
                            if (Char.IsDigit(childNode.Name[i]))
                            { sbDigitsInNodeName.Append(childNode.Name[i]); } 
                        }

                        // Quote Note Names are prefixed with "QuoteNote"; if we detected numbers, assume that's what this node is.
                        if (sbDigitsInNodeName.Length > 0)
                        {  
                            int iNoteNumGlobalIndex = int.Parse(sbDigitsInNodeName.ToString());

                            QuoteNoteConfiguration qnc =
                                m_oAppConfig.QuoteNoteConfigs[iNoteNumGlobalIndex - 1];

                            hg.HistoryEntries.AddEntry(qnc.Name, childNode.Name, childNode.InnerText);
                        }
					}
				}
			}
		}

		/// <summary>
		/// Creates quote custom fields XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateCustomFieldsHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Six small custom values and the event ID, all formatted with the invariant culture.
			HistoryGroup hg = hgs.CreateGroup("Custom Fields", "CustomFields");

			hg.HistoryEntries.AddEntry("Custom 1 Tiny", quote.Custom1Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom 2 Tiny", quote.Custom2Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom 3 Tiny", quote.Custom3Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom 4 Tiny", quote.Custom4Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom 5 Tiny", quote.Custom5Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Custom 6 Tiny", quote.Custom6Tiny.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Event ID", quote.EventID.ToString(m_ipFormat));
		}

		/// <summary>
		/// Creates the quote discount xml entries.
		/// </summary>
		/// <param name="hisGroups"></param>
		/// <param name="quote"></param>
		private void CreateQuoteDiscountHistory(HistoryGroups hisGroups, clsQuotation quote)
		{
			// One entry per discount: the display name is the discount's Name, the key its ID, and
			// the value its whole XML serialization. Any change inside a discount therefore shows
			// as old and new XML. A discount present in only one snapshot yields no detail, since
			// ProcessGroup compares only keys found in both.
			HistoryGroup hg = hisGroups.CreateGroup("Quote Discounts", "QuoteDiscounts");
			foreach (QuoteDiscount discount in quote.QuoteDiscounts)
			{
				StringBuilder sb = new StringBuilder();
				// Each discount writes into its own StringBuilder through an XmlWriter built with
				// the shared XmlSettingHelper settings.
				XmlWriter xWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
				discount.GetSerialization(xWriter, true);
				// Flush and Close push the writer's buffered output into the StringBuilder;
				// reading it before them could give partial XML.
				xWriter.Flush();
				xWriter.Close();

				hg.HistoryEntries.AddEntry(discount.Name, discount.ID.ToString(), sb.ToString());
			}
		}

		/// <summary>
		/// Creates the order verification fields xml entries.
		/// </summary>
		/// <param name="hisGroups"></param>
		/// <param name="quote"></param>
		private void CreateCustomOrderVerificationHistory(HistoryGroups hisGroups, clsQuotation quote)
		{
			// OrderVerificationFields must be set on the quote. Its two dates are cut to a day and
			// marked HideDetail.
			HistoryGroup hg = hisGroups.CreateGroup("Order Verification Fields", "CustomOrderVerificationFields");
			hg.HistoryEntries.AddEntry("Verification Date", quote.OrderVerificationFields.VerificationDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Verification Complete Date", quote.OrderVerificationFields.VerificationCompleteDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Verifier Name", quote.OrderVerificationFields.VerifierName);
		}
		
		/// <summary>
		/// Creates quote credit XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateCreditHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Credit discount, difference amounts and reference fields of the quote.
			HistoryGroup hg = hgs.CreateGroup("Credit", "Credit");
			hg.HistoryEntries.AddEntry("Credit/Cash Discount Pct", quote.CreditCashDiscountPct.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Credit Comments", quote.CreditComments);
			hg.HistoryEntries.AddEntry("Credit Diff Amt1", quote.CreditDiffAmt1.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Credit Diff Amt2", quote.CreditDiffAmt2.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Credit Diff Amt3", quote.CreditDiffAmt3.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("CreditInternal", quote.CreditInternal.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Credit Memo Number", quote.CreditMemoNumber);
			hg.HistoryEntries.AddEntry("Credit Prior Year", quote.CreditPriorYear.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Credit RGA", quote.CreditRGA);
		}

		/// <summary>
		/// Creates quote dealer totals XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateDealerTotalsHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Dealer-level totals and their overrides, plus the cash deposit total.
			HistoryGroup hg = hgs.CreateGroup("Dealer Totals", "DealerTotals");

			hg.HistoryEntries.AddEntry("Total Dealer Handling", quote.TotalDealerH.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Handling OverRide", quote.TotalDealerHOverRide.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Misc", quote.TotalDealerMisc.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Misc OverRide", quote.TotalDealerMiscOverRide.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Shipping", quote.TotalDealerSH.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Shipping OverRide", quote.TotalDealerSHOverRide.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Tax1 OverRide", quote.TotalDealerTax1OverRide.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Dealer Tax2 OverRide", quote.TotalDealerTax2OverRide.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Freight Charges", quote.TotalFreightCharges.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Total Sales Tax", quote.TotalSalesTax.ToString(m_ipFormat));

			if (m_oAppConfig != null)
			{
				// The deposit total is rounded to two places before formatting, so 1234.567 is
				// stored as "1234.57". Math.Round without a mode rounds halves to even. The
				// configuration decides whether incomplete payments count; without it they are
				// excluded.
				hg.HistoryEntries.AddEntry("Cash Deposits Total", Convert.ToString(Math.Round(quote.CashDepositsTotal(m_oAppConfig.IncludeIncompletePaymentsInTotals), 2), m_ipFormat));
			}
			else
			{
				hg.HistoryEntries.AddEntry("Cash Deposits Total", Convert.ToString(Math.Round(quote.CashDepositsTotal(false), 2), m_ipFormat));
			}
		}

		/// <summary>
		/// Creates quote information XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateQuoteInformationHistory(HistoryGroups hgs, clsQuotation quote, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Quote-level dates, codes and flags, with the two step company and the promotion
			// resolved to names.
			HistoryGroup hg = hgs.CreateGroup("Quote Information", "QuoteInformation");

			hg.HistoryEntries.AddEntry("Expiration Date", quote.ExpirationDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Order Date", quote.OrderDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Quote Type", quote.QuoteType.ToString());
			hg.HistoryEntries.AddEntry("Send Order Acknowledgement", quote.SendOrderAcknowledgement.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Ship Date", quote.ShipDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			// The two step company name is looked up on every snapshot, whatever TwoStepCompanyID
			// holds.
			hg.HistoryEntries.AddEntry("TwoStep Company", m_oRDASQL.GetTwoStepCompanyName(quote.TwoStepCompanyID, conn, trans));
			hg.HistoryEntries.AddEntry("Book Date", quote.BookDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Business Segment", quote.BusinessSegment.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Cancled", quote.Cancled.ToString());
			hg.HistoryEntries.AddEntry("ClientTaxCodeID", quote.ClientTaxCodeID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Construction SubType", quote.ConstructionSubType.ToString());
			hg.HistoryEntries.AddEntry("Construction Type", quote.ConstructionType.ToString());
			hg.HistoryEntries.AddEntry("ContractDate", quote.ContractDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Currency ID", quote.CurrencyID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Customer Payment Terms ID", quote.CustomerPaymentTermsID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Customer TaxCode ID", quote.CustomerTaxCodeID.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Forecast", quote.Forecast.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("InvoiceID", quote.InvoiceID);
			hg.HistoryEntries.AddEntry("Is Alternate Quote", quote.IsAlternateQuote.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Is Invoiced", quote.IsInvoiced.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Lot", quote.Lot.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Model", quote.Model);
			hg.HistoryEntries.AddEntry("Order Type", quote.OrderType.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Packed For Export", quote.PackedForExport.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Payment Discount Amount", quote.PaymentDiscountAmount.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Payment Discount Percent", quote.PaymentDiscountPercent.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("PK CustomSetupCharge Removed", quote.PKCustomSetupChargeRemoved.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("PO Status Code", quote.POStatusCode.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Prefinish Defaulted", quote.PrefinishDefaulted.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Prefinish Selected", quote.PrefinishSelected.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Price Book", quote.PriceBook.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Read Only", quote.ReadOnly.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Ship Full Order", quote.ShipFullOrder.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Special Routing Charge", quote.SpecialRoutingCharge.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Team Member", quote.TeamMember);
			// A promotion is looked up only for a positive PromotionID; zero or below records an
			// empty string.
			if (quote.PromotionID > 0)
			{
				hg.HistoryEntries.AddEntry("Promotion", m_oRDASQL.GetPromotionName(quote.PromotionID, conn, trans));
			}
			else
			{
				hg.HistoryEntries.AddEntry("Promotion", String.Empty);
			}
		}

		/// <summary>
		/// Creates quote preferences XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreatePreferencesHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Pricing defaults stored on the quote, all amounts in the invariant culture.
			HistoryGroup hg = hgs.CreateGroup("Preferences", "Preferences");
			hg.HistoryEntries.AddEntry("Disclaimer Preference", quote.DisclaimerPreference);
			hg.HistoryEntries.AddEntry("Freight Pct Preference", quote.FreightPctPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Freight Taxable Preference", quote.FreightTaxablePreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Labor Amt Preference", quote.LaborAmtPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Labor Pct Preference", quote.LaborPctPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Labor Taxable Preference", quote.LaborTaxablePreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Margin Amt Preference", quote.MarginAmtPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Margin Pct Preference", quote.MarginPctPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Markup Type", quote.MarkupType.ToString());
			hg.HistoryEntries.AddEntry("Freight Amt Preference", quote.FreightAmtPreference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Tax1 Preference", quote.Tax1Preference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Tax2 Preference", quote.Tax2Preference.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("TwoStep Margin Amt Preference", quote.TwoStepMarginAmtPreference.ToString(m_ipFormat));
            hg.HistoryEntries.AddEntry("TwoStep Margin Pct Preference", quote.TwoStepMarginPctPreference.ToString(m_ipFormat));
            hg.HistoryEntries.AddEntry("CPC Margin Amt Preference", quote.CPCMarginAmtPreference.ToString(m_ipFormat));
            hg.HistoryEntries.AddEntry("CPC Margin Pct Preference", quote.CPCMarginPctPreference.ToString(m_ipFormat));
        }

		/// <summary>
		/// Creates quote client information XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateClientInformationHistory(HistoryGroups hgs, clsQuotation quote, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// The client is stored by name through a lookup, and the dealer PO number is stored as
			// entered.
			HistoryGroup hg = hgs.CreateGroup("Client Information", "ClientInformation");

			hg.HistoryEntries.AddEntry("Client", m_oRDASQL.GetClientName(quote.ClientID, conn, trans));
			hg.HistoryEntries.AddEntry("Dealer PO Number", quote.DealerPONumber);
		}

		/// <summary>
		/// Creates quote manufacturing dates XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateManufacturingDatesHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Four manufacturing milestone dates, each cut to a day and marked HideDetail.
			HistoryGroup hg = hgs.CreateGroup("Manufacturing Dates", "ManufacturingDates");

			hg.HistoryEntries.AddEntry("Completion Date",				quote.CompletionDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Customer Delivery Date",		quote.CustomerDeliveryDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Engineering Date",				quote.EngineeringDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("First Engineering Date",		quote.FirstSentToEngineeringDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
		}

		/// <summary>
		/// Creates quote required data XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateRequiredDataHistory(HistoryGroups hgs, clsQuotation quote, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Typed header fields come first; ProcessXMLForHistory then adds entries taken from
			// the free-form header XML into this same group.
			HistoryGroup hg = hgs.CreateGroup("Required Data", "RequiredData");

			hg.HistoryEntries.AddEntry("Date Requested", quote.DateRequested.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("PO Number", quote.PONumber);
			hg.HistoryEntries.AddEntry("CPR Number", quote.CPRNumber);
            hg.HistoryEntries.AddEntry("Drop Number", quote.DropNumber);
			hg.HistoryEntries.AddEntry("FOB", quote.FOB.ToString());
			hg.HistoryEntries.AddEntry("Load Date", quote.LoadDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Pay Terms Code", quote.PayTermsCode);
			hg.HistoryEntries.AddEntry("Project Name", quote.ProjectName);
			hg.HistoryEntries.AddEntry("Quote Name", quote.QuotationName);
            hg.HistoryEntries.AddEntry("Rush", quote.Rush.ToString(m_ipFormat));
		    hg.HistoryEntries.AddEntry("Hold", quote.Hold.ToString(m_ipFormat));
		    hg.HistoryEntries.AddEntry("Skip Credit Hold", quote.SkipCreditHold.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Sales Rep Code", quote.SalesRepCode.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Shipping Method", m_oRDASQL.GetShippingMethodName(quote.ShippingMethodID, conn, trans));
			hg.HistoryEntries.AddEntry("Shipping Zone", m_oRDASQL.GetShippingZoneName(quote.ShippingZoneID, conn, trans));
			hg.HistoryEntries.AddEntry("TrackingNumber", quote.TrackingNumber);
			// A missing EffectiveDate is stored as an empty string, and a set one is cut to
			// yyyy-MM-dd in the invariant culture.
			hg.HistoryEntries.AddEntry("Quote Effective Date", !quote.EffectiveDate.HasValue ? "" : quote.EffectiveDate.Value.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture));
			// A value equal to DateTime.MinValue is stored as an empty string, and any other value
			// is cut to yyyy-MM-dd. Setting a date therefore reads as a change from empty.
			hg.HistoryEntries.AddEntry("Price Lock Expiration", quote.PriceLockExpiration == DateTime.MinValue ? string.Empty : quote.PriceLockExpiration.ToString("yyyy-MM-dd", m_ipFormat));
			hg.HistoryEntries.AddEntry("Price Lock Reference", quote.PriceLockReference == DateTime.MinValue ? string.Empty : quote.PriceLockReference.ToString("yyyy-MM-dd", m_ipFormat));
			ProcessXMLForHistory(quote, hg);
		}

		/// <summary>
		/// Creates quote general information XML.
		/// </summary>
		/// <param name="quote">The quote</param>
		private void CreateGeneralInfoHistory(HistoryGroups hgs, clsQuotation quote)
		{
			// Identity, deposit, acknowledgement and restock fields of the quote.
			HistoryGroup hg = hgs.CreateGroup("General Info", "GeneralInfo");

			hg.HistoryEntries.AddEntry("Quote Number", quote.UserQuoteNumber);
			hg.HistoryEntries.AddEntry("Integration ID", quote.IntegrationID);
			hg.HistoryEntries.AddEntry("Deposit Received", quote.DepositReceived.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Deposit Required", quote.DepositRequired.ToString(m_ipFormat));
			hg.HistoryEntries.AddEntry("Order Acknowledgement Date", quote.OrderAcknowledgementDate.ToString("yyyy-MM-dd", m_ipFormat), HistoryDetailHandling.HideDetail);
			hg.HistoryEntries.AddEntry("Order Acknowledgement Type", quote.OrderAcknowledgementType.ToString());
			hg.HistoryEntries.AddEntry("Authorization Number", quote.AuthorizationNumber);
			hg.HistoryEntries.AddEntry("Block", quote.Block);
			hg.HistoryEntries.AddEntry("Restock Pct", quote.RestockPct.ToString(m_ipFormat));
		}

        /// <summary>
        /// Process XMLForHistory
        /// </summary>
        /// <param name="quote">The quote</param>
        /// <param name="hg">The history group xml</param>
        private void ProcessXMLForHistory(clsQuotation quote, HistoryGroup hg)
        {
            // Does nothing without a header, or when the header XML is null or empty; malformed
            // XML makes LoadXml throw. Parsing starts at the root element with an empty key
            // prefix.
            if (quote.QuoteHeader != null)
            {
                if ((quote.QuoteHeader.QuoteHeaderXML != null) && (quote.QuoteHeader.QuoteHeaderXML.Length > 0))
                {
                    System.Xml.XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
                    ProcessNode(xmlDoc.DocumentElement, hg, String.Empty);
                }
            }

            return;
        }

        /// <summary>
        /// Process Node
        /// </summary>
        /// <param name="node">The node</param>
        /// <param name="hg">The history group</param>
        /// <param name="rootName">The root name</param>
        private void ProcessNode(XmlNode node, HistoryGroup hg, string rootName)
        {
            // Examines the direct children of node. After the switch, the recursive call is made
            // for each child of childNode, so the next call examines that child's own children.
            // The switch therefore sees the root's children, then their great-grandchildren, while
            // an element two levels down is recorded through its text child in the Text branch.
            // Keys are rootName plus the element name, with ancestor names joined without
            // separators; display names are parent:child.
            foreach (XmlNode childNode in node.ChildNodes)
            {
                switch (childNode.Name)
                {
                    // These element names produce no entry here. The break leaves only the switch,
                    // so the recursion below still runs for their descendants.
                    case "salespersonID":
                    case "dateneeded":
                    case "QuoteEffectiveDate":
                    case "dropnumber":
                    case "shippingzone":
                    case "shippingbranch":
                    case "shippingmethod":
                    case "ponumber":
                    case "tax1":
                    case "tax2":
                    case "tax3":
                    case "tax4":
                    {
                        break;
                    }
                    // A commission element is recorded only if it has at least one attribute.
                    // Under root header, <commission ID="2" SalesRep="R7" Value="60"/> gives
                    // display "header:commission:R7", key "commission2" and value "60". A missing
                    // Value records "100", and a missing ID or SalesRep leaves that part empty, so
                    // two commissions without an ID share the key "commission".
                    case "commission":
                    {
                        if (childNode.Attributes != null && childNode.Attributes.Count > 0)
                        {
                            string sCommission = "100";
                            string sSalesRepID = "";
                            string sID = "";
                          
                            if (childNode.Attributes["ID"] != null) 
                            { sID = childNode.Attributes["ID"].Value; }
                            if (childNode.Attributes["SalesRep"] != null)
                            { sSalesRepID = childNode.Attributes["SalesRep"].Value; }
                            if (childNode.Attributes["Value"] != null) 
                            { sCommission = childNode.Attributes["Value"].Value; }
                            hg.HistoryEntries.AddEntry(node.Name + ":" + childNode.Name + ":" + sSalesRepID, rootName + childNode.Name + sID, sCommission);
                        }
                        break;
                    }
                    default:
                    {
                        if (childNode.Attributes != null && childNode.Attributes.Count > 0)
                        {
                            // For other elements with attributes, the value is the first attribute
                            // in document order, whatever its name. An element whose name contains
                            // "Configurable" and that has a non-empty Name attribute shows that
                            // name instead of its element name. Under header, <ConfigurableA
                            // Value="Red" Name="Color"/> gives display "header:Color", key
                            // "ConfigurableA" and value "Red".
                            string sParentNodeName = node.Name + ":" + childNode.Name;
                            if(childNode.Name.Contains("Configurable") && childNode.Attributes["Name"] != null)
                            {
                                string sName = childNode.Attributes["Name"].Value;
                                if(!string.IsNullOrEmpty(sName))
                                {
                                    sParentNodeName = node.Name + ":" + sName;                              
                                }
                            }
                            hg.HistoryEntries.AddEntry(sParentNodeName, rootName + childNode.Name, childNode.Attributes[0].Value);
                        }
                        else if (childNode.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            // The text of a plain field one level below a group is recorded under the field's name.
                            hg.HistoryEntries.AddEntry(node.ParentNode.Name + ":" + node.Name, rootName + node.Name, childNode.InnerText);
                        }
                        else if (childNode.ChildNodes.Count == 0 || (childNode.ChildNodes.Count == 1 && childNode.ChildNodes[0].NodeType == System.Xml.XmlNodeType.Text))
                        {
                            // An element with no children, or with a single text child, records
                            // its inner text. Under header, <glass>Low-E</glass> gives display
                            // "header:glass", key "glass" and value "Low-E"; an empty element
                            // records an empty string.
                            hg.HistoryEntries.AddEntry(node.Name + ":" + childNode.Name, rootName + childNode.Name, childNode.InnerText);
                        }
                        break;
                    }
                }

                // Descends with rootName extended by childNode's name. For
                // <header><options><glass>Low-E</glass></options></header>, the nested call on
                // glass records display "options:glass", key "optionsglass" and value "Low-E"
                // through the Text branch, while options itself records nothing.
                if (childNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node2 in childNode.ChildNodes)
                    { ProcessNode(node2, hg, rootName + childNode.Name); }
                }
            }
            return;
        }
		#endregion

		#region HistoryItem Methods
		/// <summary>
		/// Produces Deleted entries for every master queued in LineItemMasterListToDelete: first
		/// the master's own entry, then one per top-level line. Their children follow through
		/// GenerateLineItemHistory when child history is configured.
		/// </summary>
		public HistoryEntryList GenerateDeletedLineItemMasterHistory(clsQuotation newQuote, Guid quoteHistoryID, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			HistoryEntryList limHistoryItems = new HistoryEntryList();
			foreach (clsLineItemMaster lim in newQuote.LineItemMasterListToDelete)
			{
				limHistoryItems.AddRange(GenerateDeletedLineItemMasterHistory(lim, quoteHistoryID, newQuote.QuotationID, conn, trans));
				foreach (clsLineItem oLineItem in lim.LineItems)
				{
					limHistoryItems.AddRange(GenerateDeletedLineItemHistory(lim, oLineItem, quoteHistoryID, newQuote.QuotationID, conn, trans));
				}
			}
			return limHistoryItems;
		}

        /// <summary>
		/// Generate deleted line item history for the top most line item.
        /// </summary>
		public HistoryEntryList GenerateDeletedLineItemMasterHistory(clsLineItemMaster lim, Guid quoteHistoryID, Guid quoteID, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			HistoryEntryList limHistoryItems = new HistoryEntryList();
			// Deleted with no snapshots, so the private builder skips every comparison. The entry
			// carries only the IDs, the action and the master's display number.
			limHistoryItems.AddRange(GenerateLineItemMasterHistory(HistoryAction.Deleted, quoteHistoryID, quoteID, lim, null, null, true, null, null, conn, trans));
			return limHistoryItems;
		}

		/// <summary>
		/// Generate deleted line item history for the top most line item.
		/// </summary>
		public HistoryEntryList GenerateDeletedLineItemHistory(clsLineItemMaster lim, clsLineItem oLI, Guid quoteHistoryID, Guid quoteID, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			HistoryEntryList limHistoryItems = new HistoryEntryList();

			// do not generate history for any lines with number < 0
			// this is the default setting (configuration values not set) 
			if (oLI.Number >= 0 || (m_oAppConfig != null && m_oAppConfig.GenerateLineItemHistoryForNumbersLessThanZero))
			{
				// This check wraps the whole call, so the children of a skipped line get no
				// Deleted entries here. GenerateLineItemHistory, by contrast, still visits
				// children when it skips their parent.
				limHistoryItems.AddRange(GenerateLineItemHistory(HistoryAction.Deleted, quoteHistoryID, quoteID, lim, oLI, null, null, true, conn, trans));
			}

			return limHistoryItems;
		}

		/// <summary>
		/// Generates the quote history items.
		/// </summary>
		/// <param name="newQuote"></param>
		/// <param name="oldQuoteHistoryXML"></param>
		/// <returns></returns>
		public HistoryEntry GenerateQuoteHistory(clsQuotation newQuote, QuoteHistory newQuoteHistory, string oldQuoteHistoryXML, HistoryAction? overrideHistoryAction, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			QuoteHistory oldQuoteHistory = null;
			// A null or empty stored XML means there is no old snapshot, which
			// GenerateQuoteHistory treats as a new or copied quote.
			if (oldQuoteHistoryXML !=null && oldQuoteHistoryXML.Length > 0)
			{
				oldQuoteHistory = new QuoteHistory();
				oldQuoteHistory.LoadSerialization(oldQuoteHistoryXML);
			}

			return GenerateQuoteHistory(newQuote, newQuoteHistory, oldQuoteHistory, overrideHistoryAction, conn, trans);
		}

		/// <summary>
		///	Generates the Quote History
		/// </summary>
		/// <param name="newQuote"></param>
		/// <param name="newQuoteHistory"></param>
		/// <param name="oldQuoteHistory"></param>
		/// <returns></returns>
		public HistoryEntry GenerateQuoteHistory(clsQuotation newQuote, QuoteHistory newQuoteHistory, QuoteHistory oldQuoteHistory,  HistoryAction? overrideHistoryAction, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// The entry is tied to the quote ID and always carries the quote's current status.
			HistoryEntry hei = new HistoryEntry(newQuote.QuotationID);

			hei.Status = newQuote.Status;

			// Action precedence: an explicit override wins, then an Accepted status, then the
			// presence of an old snapshot. The Accepted branch is the only one that leaves
			// Sequence untouched.
			if (overrideHistoryAction.HasValue)
			{
				hei.HistoryAction = overrideHistoryAction.Value;
				hei.Sequence = 1;
			}
			else if (newQuote.Status == QuoteStatus.Accepted)
			{
				hei.HistoryAction = HistoryAction.Accepted;
			}
			else
			{
				// Without an override or acceptance, an old snapshot means HeaderModified. No old
				// snapshot, plus a SourceQuoteID on a non-alternate quote, means Copied with a
				// note; anything else is Created. An alternate quote with a source and no old
				// snapshot is therefore Created.
				if (oldQuoteHistory != null)
				{
					//quote was checked out before so it's an existing quote
					hei.HistoryAction = HistoryAction.HeaderModified;
				}
				else if (newQuote.SourceQuoteID != Guid.Empty && !newQuote.IsAlternateQuote)
				{
					// NOTE: the quote has been saved at this point and the entire quote object has been checked in.
					// If we have an old quote available, it should be equal to the quote we just saved.  Therefore
					// we cannot compare the two to determine whether or not header has been modified.
					
					// new quote so keep history as it was copied best not to clear
					string sNumber = m_oRDASQL.GetQuoteNumber(newQuote.SourceQuoteID, conn, trans);
					// The note uses the source quote's number, or the unsaved quote text with the
					// configured singular quote name when no number is found.
					hei.HistoryAction = HistoryAction.Copied;
                    if (!string.IsNullOrEmpty(sNumber))
                    { hei.Note = string.Format(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.QuoteCopiedFrom, sNumber); }
                    else { hei.Note = string.Format(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.QuoteCopiedFromUnsavedQuote, m_oAppConfig != null ? m_oAppConfig.SystemNameRetailQuoteSingularCaps : string.Empty); }
				}
				else
				{
					hei.HistoryAction = HistoryAction.Created;
				}

				hei.Sequence = 1;
			}
			
			// Details are computed only when the data access switch is on and an old snapshot
			// exists. Created and Copied entries therefore never carry details, while an
			// overridden or Accepted entry does when an old snapshot is present; newQuoteHistory
			// must then be non-null.
			if (m_oRDASQL.GenerateQuoteHistoryDetail && oldQuoteHistory != null)
			{
				hei.HistoryEntryDetailHeaderList = GenerateHistoryDetail(newQuoteHistory.History, oldQuoteHistory.History);
			}

			return hei;
		}

		/// <summary>
		/// Generate History Details for Unit Configuration 
		/// </summary>
		/// <param name="newAttributeXML"></param>
		/// <param name="oldAttributeXML"></param>
		/// <returns></returns>
		private HistoryEntryDetailHeaderList GenerateHistoryDetailForUnitConfig(string newAttributeXML, string oldAttributeXML)
		{
			// copy old history to new
			HistoryEntryDetailHeaderList hehlNew = new HistoryEntryDetailHeaderList();

			// Both XML strings must be non-null, or the result is an empty list. Rows are paired
			// by UnitNumber: old units 1 and 2 against new units 2 and 3 give an update for 2, an
			// insert for 3 and a delete for 1.
			if (newAttributeXML != null && oldAttributeXML != null)
			{
				AttributeDisplayData adold = new AttributeDisplayData();
				AttributeDisplayData adnew = new AttributeDisplayData();
				adold.LoadSerialization((string)oldAttributeXML);
				adnew.LoadSerialization((string)newAttributeXML);

				foreach (AttributeDisplayRow adrnew in adnew.AttributeDisplayRows)
				{
					bool bFound = false;
					foreach (AttributeDisplayRow adrold in adold.AttributeDisplayRows)
					{
						if (adrnew.UnitNumber == adrold.UnitNumber)
						{
							bFound = true;
							ProcessAttributeDisplayRows(hehlNew, adrnew, adrold, adrnew.UnitNumber);
							// Only the first old row with a matching UnitNumber is compared.
							break;
						}
					}
					if (bFound == false)
					{
						ProcessAttributeDisplayRows(hehlNew, adrnew, null, adrnew.UnitNumber);
					}
				}
				// The second pass finds old units missing from the new data and records all their
				// answers as removed.
				foreach (AttributeDisplayRow adrold in adold.AttributeDisplayRows)
				{
					bool bFound = false;
					foreach (AttributeDisplayRow adrnew in adnew.AttributeDisplayRows)
					{
						if (adrnew.UnitNumber == adrold.UnitNumber)
						{
							bFound = true;						
							break;
						}
					}
					if (bFound == false)
					{
						ProcessAttributeDisplayRows(hehlNew, null, adrold, adrold.UnitNumber);
					}
				}
			}
			return hehlNew;
		}

		/// <summary>
		/// Generates the History Detail
		/// </summary>
		/// <param name="newHistory"></param>
		/// <param name="oldHistory"></param>
		/// <returns></returns>
		private HistoryEntryDetailHeaderList GenerateHistoryDetail(HistoryGroups newHistory, HistoryGroups oldHistory)
		{
			// copy old history to new
			HistoryEntryDetailHeaderList hehlNew = new HistoryEntryDetailHeaderList();

			// Only groups present in both snapshots are compared, matched by BackendName; a group
			// that appears or disappears yields no detail.
			foreach (HistoryGroup hg in newHistory.Values)
			{
				// if this entry is in the old history calculate Detail
				if (oldHistory.ContainsKey(hg.BackendName))
				{
					HistoryGroup hgOld = (HistoryGroup)oldHistory[hg.BackendName];
					ProcessGroup(hehlNew, hg, hgOld);
				}
			}

			return hehlNew;
		}

		/// <summary>
		/// Process AttributeDisplayRows to Calculate History Differences
		/// </summary>
		/// <param name="headers"></param>
		/// <param name="newRow"></param>
		/// <param name="oldRow"></param>
		/// <param name="unitLocation"></param>
		private void ProcessAttributeDisplayRows(HistoryEntryDetailHeaderList headers, AttributeDisplayRow newRow, AttributeDisplayRow oldRow, string unitLocation)
		{
			// Every caller passes at least one row. For a newly added unit, every answer except
			// "N/A" is recorded with an empty old value.
			if (oldRow == null && newRow != null)
			{
				// Insert only
				foreach (AttributeDisplayRecord adr in newRow.AttributeDisplay)
				{
					if(adr.AnswerName != "N/A")
					{
						headers.AddHistoryEntryDetail(UNIT_CONFIGURATION_NAME + " | " + unitLocation, HistoryDetailHandling.Standard, adr.DisplayName, string.Empty, adr.AnswerName);
					}
				}
			}
			else if (newRow == null && oldRow != null)
			{
				// Delete only
				foreach (AttributeDisplayRecord adr in oldRow.AttributeDisplay)
				{
					// For a removed unit, each answer except "N/A" is recorded as the old value,
					// with an empty new value.
					if(adr.AnswerName != "N/A")
					{ headers.AddHistoryEntryDetail(UNIT_CONFIGURATION_NAME + " | " + unitLocation, HistoryDetailHandling.Standard, adr.DisplayName, adr.AnswerName, string.Empty); }
				}
			}
			else
			{
				//Update
				foreach (AttributeDisplayRecord adrNew in newRow.AttributeDisplay)
				{
					// New records are matched to old ones by DisplayName. A matched pair with
					// different answers is recorded even when one side is "N/A", and an unmatched
					// new record is recorded as added unless its answer is "N/A". Records found
					// only in the old row produce nothing.
					bool bFound = false;
					foreach (AttributeDisplayRecord adrOld in oldRow.AttributeDisplay)
					{
						if(adrNew.DisplayName == adrOld.DisplayName)
						{
							bFound = true;
							if (adrNew.AnswerName != adrOld.AnswerName)
							{
								headers.AddHistoryEntryDetail(UNIT_CONFIGURATION_NAME + " | " + unitLocation, HistoryDetailHandling.Standard, adrNew.DisplayName, adrOld.AnswerName, adrNew.AnswerName);
							}
							break;
						}
					}
					if (bFound == false && adrNew.AnswerName != "N/A")
					{
						headers.AddHistoryEntryDetail(UNIT_CONFIGURATION_NAME + " | " + unitLocation, HistoryDetailHandling.Standard, adrNew.DisplayName, string.Empty, adrNew.AnswerName);
					}
				}
			}
		}

		/// <summary>
		/// Process group to calculate history differences.
		/// </summary>
		/// <param name="headers"></param>
		/// <param name="hgNew"></param>
		/// <param name="hgOld"></param>
		private void ProcessGroup(HistoryEntryDetailHeaderList headers, HistoryGroup hgNew, HistoryGroup hgOld)
		{
			// process every new history entry
			foreach (HistoryData hd in hgNew.HistoryEntries.Values)
			{
				// if it's in the old history
				if (hgOld.HistoryEntries.ContainsKey(hd.BackendName))
				{
					// Entries present in both groups are compared as strings; added or removed
					// entries give no detail. A Quantity entry of "2" before and "3" now gives a
					// detail under the new group's display name with old "2" and new "3". The
					// detail carries the new entry's handling, such as HideDetail for dates.
					HistoryData hdOld = (HistoryData)hgOld.HistoryEntries[hd.BackendName];
					if (hd.Data != hdOld.Data)
					{
						headers.AddHistoryEntryDetail(hgNew.DisplayName, hd.Handling, hd.DisplayName, hdOld.Data, hd.Data);
					}
				}
			}
		}

		/// <summary>
		/// Generates HistoryEntryLineItems for the changed LineItems.
		/// </summary>
		/// <param name="lim"></param>
		/// <param name="newLIMHistory"></param>
		/// <param name="oldLIMHistory"></param>
		/// <returns></returns>
		public HistoryEntryList GenerateLineItemMasterHistory(Guid quoteID, Guid parentID, clsLineItemMaster lim, LineItemMasterHistory newLIMHistory, string oldLIMHistory, LineItemMasterHashCode hc, string oldAttributeXML, string newAttributeXML, HistoryAction? overrideHistoryAction, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			LineItemMasterHistory oldLIMHistoryObject = null;
			// A null or empty stored snapshot is passed on as null, which the builders treat as a
			// line item master without earlier history.
			if (oldLIMHistory != null && oldLIMHistory.Length > 0)
			{
				oldLIMHistoryObject = new LineItemMasterHistory();
				oldLIMHistoryObject.LoadSerialization(oldLIMHistory);
			}

			return GenerateLineItemMasterHistory(quoteID, parentID, lim, newLIMHistory, oldLIMHistoryObject, hc, oldAttributeXML, newAttributeXML, overrideHistoryAction, conn, trans);
		}

		public HistoryEntryList GenerateLineItemMasterHistory(Guid quoteID, Guid parentID, clsLineItemMaster lim, LineItemMasterHistory newLIMHistory, LineItemMasterHistory oldLIMHistory, LineItemMasterHashCode hc, string oldAttributeXML, string newAttributeXML, HistoryAction? overrideHistoryAction, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			HistoryEntryList hils = new HistoryEntryList();
			HistoryAction action;
			// An override is used as is. Otherwise the action starts as Modified and is refined
			// from hc and the old snapshot.
			if (overrideHistoryAction.HasValue)
			{
				action = overrideHistoryAction.Value;
			}
			else
			{
				action = HistoryAction.Modified;
				if (hc != null)
				{
					// When hc is given, its HashCodeNoLineItemNumbers is compared with the
					// master's HashCodeNoLineNumbers first, and a difference gives Added. If those
					// match but the hashes with line numbers differ, the action is
					// LineItemQuantityChange. A null hc keeps Modified.
					if (hc.HashCodeNoLineItemNumbers != lim.HashCodeNoLineNumbers)
					{
						// added or removed a line item
						action = HistoryAction.Added;
					}
					else if (hc.HashCodeLineNumbers != lim.HashCodeLineItemNumbers)
					{
						// changed a line item
						// this could be caused by the addition of a new choice/accessory 
						action = HistoryAction.LineItemQuantityChange;
					}
				}
                // All line items have been canceled
                if (oldLIMHistory != null && !oldLIMHistory.AllLinesCanceled && lim.AllLinesCanceled)
                {
                    // AllLinesCanceled replaces any action chosen above, but only on the
                    // transition: the old snapshot had not all lines canceled and now they all
                    // are. With no old snapshot, it is never raised.
                    action = HistoryAction.AllLinesCanceled;
                }
            }
			if (oldLIMHistory != null)
			{
				// Lines in the old snapshot that the master no longer holds get Deleted entries,
				// built from a stub with the old ID and line number. processChildren is false, so
				// no child recursion happens for the stub.
				foreach (LineItemHistory lih in oldLIMHistory.LineItemHistory.Values)
				{
					// Look for a LineItemID that has been deleted.
					if (lim.GetLineItem(lih.LineItemID) == null)
					{
						hils.AddRange(GenerateLineItemHistory(HistoryAction.Deleted, parentID, quoteID, lim, CreateLIForDelete(lih), null, null, false, conn, trans));
					}
				}
			}
            // The master's entry comes first, then one entry per top-level line, all with the same
            // starting action. Child lines follow each parent when configured.
            hils.AddRange(GenerateLineItemMasterHistory(action, parentID, quoteID, lim, newLIMHistory, oldLIMHistory, true, oldAttributeXML, newAttributeXML, conn, trans));
			foreach (clsLineItem li in lim.LineItems)
            {
				hils.AddRange(GenerateLineItemHistory(action, parentID, quoteID, lim, li, newLIMHistory, oldLIMHistory, true, conn, trans));
			}
			return hils;
		}

		/// <summary>
		/// The stub carries only LineItemID and Number, which is all GenerateLineItemHistory reads
		/// from a line under the Deleted action without child processing.
		/// </summary>
		private clsLineItem CreateLIForDelete(LineItemHistory lih)
		{
			clsLineItem li = new clsLineItem();
			li.LineItemID = lih.LineItemID;
			li.Number = lih.LineNumber;
			return li;
		}

		private HistoryEntryList GenerateLineItemMasterHistory(HistoryAction action, Guid parentID, Guid quoteID
														  , clsLineItemMaster lim, LineItemMasterHistory newLIMHistory, LineItemMasterHistory oldLIMHistory, bool processChildren
														  , string oldAttributeXML, string newAttributeXML
                                                          , System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
            HistoryEntryList hils = new HistoryEntryList();

            // A new entry ID is generated on each call, so repeated calls produce distinct
            // entries.
            HistoryEntryLineItem hi = new HistoryEntryLineItem(LineItemHistoryTypes.LineItemMaster);
            hi.ID = Guid.NewGuid();
            hi.HistoryAction = action;
            hi.LineItemID = lim.LineItemMasterID;

            // the master line item number will be the min line item number
            hi.NewMasterNumber = lim.NumberForDisplay;
            hi.QuoteID = quoteID;
            hi.QuoteHistoryID = parentID;

            // Deleted entries, and calls with neither snapshot, skip all comparisons and keep the
            // given action.
            if (!(action == HistoryAction.Deleted))
            {
                if (!(newLIMHistory == null && oldLIMHistory == null))
                {
                    // didn't have a previous Line Item history so it's a new master
                    if (oldLIMHistory == null)
                    {
                        // With no old snapshot, the master is new. If it was copied, the quote
                        // owning the first line of the original master decides the copy note, and
                        // an original with no lines passes Guid.Empty.
                        if (lim.OriginalLineItemMasterID != Guid.Empty)
                        {
                            List<Guid> ids = m_oRDASQL.GetLineItemIDsFromLineItemMasterID(lim.OriginalLineItemMasterID, conn, trans);
                            Guid originalLineItemID = ids != null && ids.Count > 0 ? ids[0] : Guid.Empty;
                            CreateLineItemHistoryNote(originalLineItemID, quoteID, ref hi, conn, trans);
                        }
                    }
                    // try to get history for this item
                    else if (oldLIMHistory != null && newLIMHistory != null)
                    {
                        // The detail list combines the group diff of the master snapshots with the
                        // unit configuration diff, which is appended after it.
                        if (m_oRDASQL.GenerateLIHistory == true)
                        {							
							hi.HistoryEntryDetailHeaderList = GenerateHistoryDetail(newLIMHistory.History, oldLIMHistory.History);
                            hi.HistoryEntryDetailHeaderList.AddRange(GenerateHistoryDetailForUnitConfig(newAttributeXML, oldAttributeXML));
                        }

                        // it changed so add an entry for the number change
                        if (lim.Number != lim.OrigNumber)
                        {														
							if (oldLIMHistory != null)
							{
								hi.OldMasterNumber = oldLIMHistory.LineNumberForDisplay;
                                hi.HistoryEntryDetailHeaderList.AddHistoryEntryDetail("General", HistoryDetailHandling.Standard, "Line item number", oldLIMHistory.LineNumberForDisplay.ToString(), lim.Number.ToString());
							}
							else
							{
								hi.OldMasterNumber = lim.OrigNumber;
								hi.HistoryEntryDetailHeaderList.AddHistoryEntryDetail("General", HistoryDetailHandling.Standard, "Line item number", lim.OrigNumber.ToString(), lim.Number.ToString());
							}
                        }
                    }
                    // couldn't find previous line item history so add new line item
                    else
                    {
                        // Reached with an old snapshot but no new one, so the master is recorded
                        // as LineItemAdded.
                        hi.HistoryAction = HistoryAction.LineItemAdded;
                    }
                }
            }
            hils.Add(hi);

            return hils;
		}

		private HistoryEntryList GenerateLineItemHistory(HistoryAction action, Guid parentID, Guid quoteID
														, clsLineItemMaster lim, clsLineItem li, LineItemMasterHistory newLIMHistory, LineItemMasterHistory oldLIMHistory, bool processChildren
														, System.Data.SqlClient.SqlConnection conn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Builds at most one entry for this line, then entries for its children when asked and
			// configured.
			HistoryEntryList hils = new HistoryEntryList();

			// do not generate history for any lines with number < 0
			// this is the default setting (configuration values not set) 
			if (li.Number >= 0 || (m_oAppConfig != null && m_oAppConfig.GenerateLineItemHistoryForNumbersLessThanZero))
			{
				HistoryEntryLineItem hi = new HistoryEntryLineItem(LineItemHistoryTypes.LineItem);
				hi.ID = Guid.NewGuid();
				hi.HistoryAction = action;
				hi.LineItemID = li.LineItemID;

				// the master line item number will be the min line item number
				hi.NewMasterNumber = lim.NumberForDisplay;
				hi.NewMinorNumber = li.Number;
				hi.QuoteID = quoteID;
				hi.QuoteHistoryID = parentID;

				// As for the master, Deleted skips the comparisons. Otherwise newLIMHistory must
				// be non-null whenever oldLIMHistory is, since its collection is read first.
				if (!(action == HistoryAction.Deleted))
				{
					if (!(newLIMHistory == null && oldLIMHistory == null))
					{
                        // try to get history for this item
                        if (newLIMHistory.LineItemHistory.ContainsKey(li.LineItemID))
                        {
                            // The line is in the new snapshot, and either there is no old snapshot
                            // or the old one also holds it. ContainsKey guarantees that the old
                            // indexer lookup below finds the line.
                            if (oldLIMHistory == null || oldLIMHistory.LineItemHistory.ContainsKey(li.LineItemID))
                            {
                                LineItemHistory lihNew = (LineItemHistory)newLIMHistory.LineItemHistory[li.LineItemID];

                                LineItemHistory lihOld = null;
                                if (oldLIMHistory != null)
                                {
                                    hi.OldMasterNumber = oldLIMHistory.LineNumberForDisplay;
                                    lihOld = (LineItemHistory)oldLIMHistory.LineItemHistory[li.LineItemID];
                                }

                                if (lihOld != null)
                                {
                                    // OldMinorNumber comes from the old snapshot; with no old
                                    // snapshot, the else branch falls back to the current number.
                                    hi.OldMinorNumber = lihOld.LineNumber;
                                    // it changed so generate change history
                                    if (lihOld.Canceled == false && li.Canceled == CanceledStatus.Canceled)
                                    {
                                        // Only a transition from not canceled to
                                        // CanceledStatus.Canceled changes the action to
                                        // LineItemCanceled; a line that was already canceled keeps
                                        // the given action.
                                        hi.HistoryAction = HistoryAction.LineItemCanceled;
                                    }
                                }
                                else
                                {
                                    hi.OldMinorNumber = li.Number;
                                }
                                
								// A detail needs both the switch and an old entry, so a line
								// without an old snapshot gets none.
								if (m_oRDASQL.GenerateLIHistory == true && lihOld != null)
								{
									hi.HistoryEntryDetailHeaderList = GenerateHistoryDetail(lihNew.History, lihOld.History);
								}

                                
                                // copied quote
                                if (li.OriginalLineItemID != Guid.Empty && oldLIMHistory == null)
                                {
                                    // Without an old snapshot, a line with an OriginalLineItemID
                                    // may be marked Copied, with a note naming its source quote.
                                    CreateLineItemHistoryNote(li.OriginalLineItemID, quoteID, ref hi, conn, trans);
                                }
                            }
                            else
                            {
                                // couldn't find current line item history in old line item history so this is an option 
                                // that was added
                                LineItemHistory lihNew = (LineItemHistory)newLIMHistory.LineItemHistory[li.LineItemID];
                                // The line is new in a master that already had history. The old
                                // numbers come from the old master's display number and the
                                // current line number, and the action becomes LineItemCreated
                                // unless CreateLineItemHistoryNote marks it Copied.
                                hi.OldMasterNumber = oldLIMHistory.LineNumberForDisplay;
                                hi.OldMinorNumber = li.Number;

                                // copied quote
                                if (li.OriginalLineItemID == Guid.Empty || !CreateLineItemHistoryNote(li.OriginalLineItemID, quoteID, ref hi, conn, trans))
                                {
                                    hi.HistoryAction = HistoryAction.LineItemCreated;
                                }
                            }
                        }
                        // couldn't find line item history so add new line item
                        else
                        {
                            // A line absent from the new snapshot is recorded as LineItemAdded.
                            hi.HistoryAction = HistoryAction.LineItemAdded;
                        }
					}
				}
                hils.Add(hi);
			}

			// Children are visited even when the parent was skipped for a negative number, and
			// each is checked on its own number. Each child starts from the parent's action, which
			// its own comparison can then change.
			if (processChildren && m_oAppConfig != null && m_oAppConfig.GenerateLineItemHistoryForChildLines)
			{
				foreach (clsLineItem childLine in li.LineItems)
				{
					hils.AddRange(GenerateLineItemHistory(action, parentID, quoteID, lim, childLine, newLIMHistory, oldLIMHistory, processChildren, conn, trans));
				}
			}

			return hils;
		}
		#endregion
	}
}
