using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's purchase order report, discount and landed cost controls, PurchasingClassLibrary
    /// and PurchasingReportingLogicRevised). The revised purchase order's calls. A call handed a connection
    /// runs on it; handed none, on its own.
    /// </summary>
    public partial class BaseDataAccess
    {
        private DataTable QueryOn(SqlConnection Connection, string procedure, params object[] parameters)
        {
            if (Connection == null)
                return Query(procedure, parameters);
            DataTable table = new DataTable();
            new SqlDataAdapter(Procedure(Connection, procedure, parameters)).Fill(table);
            return table;
        }

        public virtual DataTable GetVendor(int VendorID)
        {
            return GetVendor(VendorID.ToString());
        }

        /// <summary>The first view of the type, or null.</summary>
        public virtual IView GetFirstViewByViewType(ViewTypes ViewType)
        {
            return GetAllViews(ViewType).Cast<IView>().FirstOrDefault();
        }

        /// <summary>Fills the view with the order's normal parts (item master and part sequence IDs) from the vendor shipped to the branch, of the transfer types.</summary>
        public virtual void GetSpecialOrderPartViewItems(IView View, List<int> TransferTypes, object Paging, List<Tuple<int, int>> Parts, int VendorID, int BranchID, bool ForPurchaseOrder)
        {
            FillViewItems(View, Query("GetPurchaseOrderPartViewItems", "@Parts", string.Join(",", Parts.Select(p => p.Item1 + ":" + p.Item2)),
                "@TransferTypes", string.Join(",", TransferTypes), "@VendorID", VendorID, "@BranchID", BranchID, "@ForPurchaseOrder", ForPurchaseOrder));
        }

        /// <summary>Fills the view with the order's special order parts (item master and part sequence IDs).</summary>
        public virtual void GetOrderPartViewItems(IView View, List<Tuple<int, int>> Parts)
        {
            FillViewItems(View, Query("GetPurchaseOrderSpecialPartViewItems", "@Parts", string.Join(",", Parts.Select(p => p.Item1 + ":" + p.Item2))));
        }

        /// <summary>Tables Template, Filters and RelatedItemMasterIDs of the discount template.</summary>
        public virtual DataSet GetVendorDiscountTemplateByTemplateID(int TemplateID)
        {
            return Named(QuerySet("GetVendorDiscountTemplateByTemplateID", "@VendorDiscountTemplateID", TemplateID), "Template", "Filters", "RelatedItemMasterIDs");
        }

        public virtual void GetVendorDiscountTemplateFiltersAndRelatedItemMasterIDsForTemplate(int TemplateID, out DataTable Filters, out DataTable RelatedItemMasterIDs)
        {
            DataSet data = Named(QuerySet("GetVendorDiscountTemplateFiltersAndRelatedItemMasterIDs", "@VendorDiscountTemplateID", TemplateID), "Filters", "RelatedItemMasterIDs");
            Filters = data.Tables["Filters"];
            RelatedItemMasterIDs = data.Tables["RelatedItemMasterIDs"];
        }

        /// <summary>Tables Templates, Filters and RelatedItemMasterIDs of the vendor's default discount templates for stock (false) or other orders.</summary>
        public virtual DataSet GetDefaultDiscountTemplatesForVendor(int VendorID, bool ForNonStock)
        {
            return Named(QuerySet("GetDefaultDiscountTemplatesForVendor", "@VendorID", VendorID, "@ForNonStock", ForNonStock), "Templates", "Filters", "RelatedItemMasterIDs");
        }

        /// <summary>The result sets under the names the callers read; a missing set is an empty table.</summary>
        private static DataSet Named(DataSet Data, params string[] Names)
        {
            for (int i = 0; i < Names.Length; i++)
            {
                if (i < Data.Tables.Count)
                    Data.Tables[i].TableName = Names[i];
                else
                    Data.Tables.Add(new DataTable(Names[i]));
            }
            return Data;
        }

        /// <summary>The active landed cost templates.</summary>
        public virtual DataTable GetLandedCostTemplates()
        {
            return Query("GetLandedCostTemplates");
        }

        public virtual DataTable GetLandedCostTemplateByTemplateID(int TemplateID)
        {
            return Query("GetLandedCostTemplateByTemplateID", "@LandedCostTemplateID", TemplateID);
        }

        public virtual DataTable GetLandedCostTemplateFiltersByTemplateID(int TemplateID)
        {
            return Query("GetLandedCostTemplateFiltersByTemplateID", "@LandedCostTemplateID", TemplateID);
        }

        public virtual DataTable GetLandedCostTemplatesThatApply(int VendorID, bool ForNonStock)
        {
            return Query("GetLandedCostTemplatesThatApply", "@VendorID", VendorID, "@ForNonStock", ForNonStock);
        }

        public virtual DataTable GetLandedCostTemplateFiltersThatApply(int VendorID)
        {
            return Query("GetLandedCostTemplateFiltersThatApply", "@VendorID", VendorID);
        }

        /// <summary>The vendor's shipment of the name (0 when there is none); SameName tells whether one of the name exists.</summary>
        public virtual int GetVendorShipmentIDForNameAndVendor(int VendorID, string Name, out bool SameName)
        {
            DataTable table = Query("GetVendorShipmentIDForNameAndVendor", "@VendorID", VendorID, "@Name", Name);
            SameName = table.Rows.Count > 0;
            return SameName && !table.Rows[0].IsNull(0) ? Convert.ToInt32(table.Rows[0][0]) : 0;
        }

        /// <summary>Per discount template (VendorDiscountTemplateID, TotalDiscountsForTemplate), the shipment's other orders' discounts.</summary>
        public virtual DataTable GetTotalDiscountsForVendorShipment(int VendorShipmentID, int ExcludedPurchaseOrderID)
        {
            return Query("GetTotalDiscountsForVendorShipment", "@VendorShipmentID", VendorShipmentID, "@PurchaseOrderID", ExcludedPurchaseOrderID);
        }

        /// <summary>Per landed cost template (LandedCostTemplateID, TotalLandedCostsForTemplate), the shipment's other orders' costs.</summary>
        public virtual DataTable GetTotalLandedCostsForVendorShipment(int VendorShipmentID, int ExcludedPurchaseOrderID)
        {
            return Query("GetTotalLandedCostsForVendorShipment", "@VendorShipmentID", VendorShipmentID, "@PurchaseOrderID", ExcludedPurchaseOrderID);
        }

        public virtual void UpdateSentFlagForPurchaseOrders(List<int> PurchaseOrderIDs, bool IsSent)
        {
            foreach (int id in PurchaseOrderIDs)
                Execute("UpdateSentFlagForPurchaseOrder", "@PurchaseOrderID", id, "@IsSent", IsSent);
        }

        /// <summary>All active report definitions with their sub-reports.</summary>
        public virtual ArrayList GetAllActiveReportSubReports()
        {
            return GetAllActiveReportsIncludingSubReports();
        }

        public virtual bool IsItemMasterLotControlled(int ItemMasterID, SqlConnection Connection = null)
        {
            return Convert.ToBoolean(ScalarOn(Connection, "IsItemMasterLotControlled", "@ItemMasterID", ItemMasterID) ?? false);
        }

        public virtual DataTable GetUnitsOfMeasureForItemMaster(int ItemMasterID, bool IncludeInactive, SqlConnection Connection)
        {
            return QueryOn(Connection, "GetUnitsOfMeasureForItemMaster", "@ItemMasterID", ItemMasterID, "@IncludeInactive", IncludeInactive);
        }

        /// <summary>The currency's current rate against the base currency (1 when none is stored).</summary>
        public virtual double GetCurrentExchangeRate(int CurrencyID, SqlConnection Connection)
        {
            object rate = ScalarOn(Connection, "GetCurrentExchangeRate", "@CurrencyID", CurrencyID);
            return rate == null || rate == DBNull.Value ? 1.0 : Convert.ToDouble(rate);
        }

        /// <summary>The item master's associated item masters of the type (SecondaryItemMasterID, ServiceQuantity).</summary>
        public virtual DataTable GetAssociatedItemMastersForItemMaster(int ItemMasterID, AssociatedItemMasterType Type, bool ActiveOnly, SqlConnection Connection)
        {
            return QueryOn(Connection, "GetAssociatedItemMastersForItemMaster", "@ItemMasterID", ItemMasterID, "@Type", (int)Type, "@ActiveOnly", ActiveOnly);
        }

        public virtual decimal GetStandardCostForItemMaster(string ItemMasterID, SqlConnection Connection)
        {
            object cost = ScalarOn(Connection, "GetStandardCostForItemMaster", "@ItemMasterID", ItemMasterID);
            return cost == null || cost == DBNull.Value ? 0M : Convert.ToDecimal(cost);
        }

        public virtual InventoryItem GetInventoryItem(int ItemMasterID, SqlConnection Connection)
        {
            return GetInventoryItem(ItemMasterID);
        }

        /// <summary>The purchase order's variance reasons (VarianceTypeID, VarianceName...).</summary>
        public virtual DataTable GetAllVarianceReasons()
        {
            return Query("GetAllVarianceReasons");
        }

        /// <summary>Records a variance of the reason on the purchase order line, stamped with who added it and when.</summary>
        public virtual void AddPurchasedPartsGroupsVariance(int PurchasedPartsGroupsID, int VarianceReasonID, string AddedBy)
        {
            Execute("AddPurchasedPartsGroupsVariance", "@PurchasedPartsGroupsID", PurchasedPartsGroupsID, "@VarianceTypeID", VarianceReasonID, "@AddedBy", AddedBy);
        }

        public virtual void UpdatePurchaseOrderStatus(string PurchaseOrderID, TormeVex.Scheduling.PurchasedPartStatusEnum Status)
        {
            Execute("UpdatePurchaseOrderStatus", "@PurchaseOrderID", PurchaseOrderID, "@Status", (int)Status);
        }

        public virtual void MarkPurchaseOrderAsOutstanding(string PurchaseOrderID)
        {
            Execute("MarkPurchaseOrderAsOutstanding", "@PurchaseOrderID", PurchaseOrderID);
        }

        /// <summary>A special order line's work order number, sales order number and client, in that order (fewer when the part sequence is not found).</summary>
        public virtual List<string> GetPOInfoForSpecialOrder(string PurchaseOrderNumber, int PartSequenceID)
        {
            DataTable table = Query("GetPOInfoForSpecialOrder", "@PurchaseOrderNumber", PurchaseOrderNumber, "@PartSequenceID", PartSequenceID);
            return table.Rows.Count == 0 ? new List<string>() : table.Rows[0].ItemArray.Select(value => Convert.ToString(value)).ToList();
        }

        /// <summary>The vendor's part location for the item at the branch, or null.</summary>
        public virtual VendorPart GetVendorPartLocation(int ItemMasterID, int BranchID, int VendorID)
        {
            List<VendorPart> parts = FillList<VendorPart>(Query("GetVendorPartLocation", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@VendorID", VendorID));
            return parts.Count > 0 ? parts[0] : null;
        }

        #region The purchase order editor's calls (PurchaseOrderControlRevised)
        /// <summary>The vendors that supply the item master to the branch (0, 0: every vendor).</summary>
        public virtual List<TormeVex.Purchasing.POVendor> GetVendors(int ItemMasterID, int BranchID)
        {
            return FillList<TormeVex.Purchasing.POVendor>(Query("GetPurchaseOrderVendors", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID));
        }

        /// <summary>The branches the item master is stocked at (0: every branch).</summary>
        public virtual List<TormeVex.Purchasing.POBranch> GetBranches(int ItemMasterID)
        {
            return FillList<TormeVex.Purchasing.POBranch>(Query("GetPurchaseOrderBranches", "@ItemMasterID", ItemMasterID));
        }

        /// <summary>The currencies (soft-deleted ones too, asked for); DefaultCurrencyID is set to the default one.</summary>
        public virtual Dictionary<int, string> GetCurrencies(ref int DefaultCurrencyID, bool IncludeSoftDeleted)
        {
            Dictionary<int, string> currencies = new Dictionary<int, string>();
            foreach (DataRow row in Query("GetCurrencies", "@IncludeSoftDeleted", IncludeSoftDeleted).Rows)
            {
                currencies[Convert.ToInt32(row["CurrencyID"])] = row["Name"].ToString();
                if (row.Table.Columns.Contains("IsDefault") && Convert.ToBoolean(row["IsDefault"]))
                    DefaultCurrencyID = Convert.ToInt32(row["CurrencyID"]);
            }
            return currencies;
        }

        /// <summary>The units the item master can be ordered in, each with its factor to the purchase unit handed in.</summary>
        public virtual Dictionary<string, double> GetUnitOfMeasureConversionFactors(int ItemMasterID, string PurchaseUoM, double ConversionFactor)
        {
            Dictionary<string, double> units = new Dictionary<string, double>();
            if (!string.IsNullOrEmpty(PurchaseUoM))
                units[PurchaseUoM] = ConversionFactor;
            foreach (DataRow row in GetUnitsOfMeasureForItemMaster(ItemMasterID, false, null).Rows)
                units[row["Unit"].ToString()] = Convert.ToDouble(row["ConversionFactor"]);
            return units;
        }

        public virtual void GetOrderPartViewItems(IView View, int ItemMasterID, int PurchasedPartsGroupID)
        {
            FillViewItems(View, Query("GetOrderPartViewItems", "@ItemMasterID", ItemMasterID, "@PurchasedPartsGroupID", PurchasedPartsGroupID));
        }

        /// <summary>Fills the view with the fields of one special order part (its part and part sequence) for the vendor and branch.</summary>
        public virtual void GetSpecialOrderPartViewItems(IView View, List<int> Fields, object Paging, int PartID, int PartSequenceID, int VendorID, int BranchID, bool ForPurchaseOrder)
        {
            GetSpecialOrderPartViewItems(View, Fields, Paging, new List<Tuple<int, int>> { Tuple.Create(PartID, PartSequenceID) }, VendorID, BranchID, ForPurchaseOrder);
        }

        public virtual List<TormeVex.Purchasing.PurchaseOrder> GetPurchaseOrdersForVendorShipmentID(int VendorShipmentID)
        {
            return FillList<TormeVex.Purchasing.PurchaseOrder>(Query("GetPurchaseOrdersForVendorShipmentID", "@VendorShipmentID", VendorShipmentID));
        }

        public virtual int AddVendorShipment(int VendorID, string Name)
        {
            return Convert.ToInt32(Query("AddVendorShipment", "@VendorID", VendorID, "@Name", Name).Rows[0][0]);
        }

        /// <summary>The vendor's shipments not yet received, to choose one for an order.</summary>
        public virtual DataTable GetNonReceivedVendorShipmentsForVendor(int VendorID)
        {
            return Query("GetNonReceivedVendorShipmentsForVendor", "@VendorID", VendorID);
        }

        public virtual List<TormeVex.Purchasing.LandedCost> GetLandedCostsForVendorShipment(int VendorShipmentID)
        {
            return FillList<TormeVex.Purchasing.LandedCost>(Query("GetLandedCostsForVendorShipment", "@VendorShipmentID", VendorShipmentID));
        }

        public virtual List<TormeVex.Purchasing.VendorDiscount> GetVendorDiscountsForVendorShipment(int VendorShipmentID, int ExcludedPurchaseOrderID)
        {
            return FillList<TormeVex.Purchasing.VendorDiscount>(Query("GetVendorDiscountsForVendorShipment", "@VendorShipmentID", VendorShipmentID,
                "@ExcludedPurchaseOrderID", ExcludedPurchaseOrderID));
        }

        public virtual void SaveLandedCosts(TormeVex.Purchasing.LandedCostList LandedCosts, int PurchaseOrderID)
        {
            Execute("DeleteLandedCostsForPurchaseOrder", "@PurchaseOrderID", PurchaseOrderID);
            foreach (TormeVex.Purchasing.LandedCost cost in LandedCosts)
                Execute("SaveLandedCost", "@PurchaseOrderID", PurchaseOrderID, "@Name", cost.Name, "@CalculatedCost", cost.CalculatedCost);
        }

        public virtual void SaveVendorDiscountsForPurchaseOrder(TormeVex.Purchasing.VendorDiscountList Discounts, int PurchaseOrderID)
        {
            Execute("DeleteVendorDiscountsForPurchaseOrder", "@PurchaseOrderID", PurchaseOrderID);
            foreach (TormeVex.Purchasing.VendorDiscount discount in Discounts)
                Execute("SaveVendorDiscount", "@PurchaseOrderID", PurchaseOrderID, "@Name", discount.Name, "@CalculatedAmount", discount.CalculatedAmount);
        }

        public virtual List<POVariance> GetVariance(int PurchaseOrderID)
        {
            return FillList<POVariance>(Query("GetPurchaseOrderVariance", "@PurchaseOrderID", PurchaseOrderID));
        }

        public virtual void SaveVariance(List<POVariance> Variances)
        {
            foreach (POVariance variance in Variances)
                Execute("SavePurchaseOrderVariance", "@PurchasedPartID", variance.PurchasedPartID, "@QtyOrdered", variance.QtyOrdered,
                    "@QtyVariance", variance.QtyVariance, "@VarianceTypeID", variance.Variance == null ? 0 : variance.Variance.VarianceTypeID);
        }

        /// <summary>False with the message when a line's received quantity passes the receiving threshold.</summary>
        public virtual bool ValidatePurchaseOrderReceivingThresholds(TormeVex.Purchasing.PurchaseOrder PurchaseOrder, ref string Message)
        {
            DataTable table = Query("ValidatePurchaseOrderReceivingThresholds", "@PurchaseOrderID", PurchaseOrder.PurchaseOrderID);
            if (table.Rows.Count == 0)
                return true;
            Message = string.Join(Environment.NewLine, table.Rows.Cast<DataRow>().Select(r => r[0].ToString()));
            return false;
        }

        public virtual bool HasObsoletePart(int ItemMasterID)
        {
            return Convert.ToBoolean(Query("HasObsoletePart", "@ItemMasterID", ItemMasterID).Rows[0][0]);
        }

        public virtual string GetGLAccountNumber(int ItemMasterID, string BranchName)
        {
            DataTable table = Query("GetGLAccountNumber", "@ItemMasterID", ItemMasterID, "@BranchName", BranchName);
            return table.Rows.Count == 0 ? string.Empty : table.Rows[0][0].ToString();
        }

        public virtual void GetSalesOrderNumberAndLineNumberForWorkOrderNumber(string WorkOrderNumber, out string SalesOrderNumber, out string SalesOrderLineNumber)
        {
            DataTable table = Query("GetSalesOrderNumberAndLineNumberForWorkOrderNumber", "@WorkOrderNumber", WorkOrderNumber);
            SalesOrderNumber = table.Rows.Count == 0 ? string.Empty : table.Rows[0][0].ToString();
            SalesOrderLineNumber = table.Rows.Count == 0 ? string.Empty : table.Rows[0][1].ToString();
        }

        public virtual string GetWorkOrderNumberGivenPartSequence(int PartSequenceID)
        {
            DataTable table = Query("GetWorkOrderNumberGivenPartSequence", "@PartSequenceID", PartSequenceID);
            return table.Rows.Count == 0 ? string.Empty : table.Rows[0][0].ToString();
        }

        public virtual int GetAssemblyIDGivenPartSequenceNumber(int PartSequenceID)
        {
            DataTable table = Query("GetAssemblyIDGivenPartSequenceNumber", "@PartSequenceID", PartSequenceID);
            return table.Rows.Count == 0 ? 0 : Convert.ToInt32(table.Rows[0][0]);
        }

        public virtual DataTable GetAssemblyInstructions(int AssemblyID)
        {
            return Query("GetAssemblyInstructions", "@AssemblyID", AssemblyID);
        }

        public virtual DataTable GetPartInstructions(int PartID)
        {
            return Query("GetPartInstructions", "@PartID", PartID);
        }

        /// <summary>The vendor all the special order lines' line items were quoted with, or -1 when they differ.</summary>
        public virtual int GetCommonVendorIDForLineItems(List<Guid> LineItemIDs)
        {
            DataTable table = Query("GetCommonVendorIDForLineItems", "@LineItemIDs", string.Join(",", LineItemIDs));
            return table.Rows.Count == 1 ? Convert.ToInt32(table.Rows[0][0]) : -1;
        }

        public virtual List<TormeVex.Purchasing.POApprovalTier> GetPOApprovalTierForUser(Guid? UserID)
        {
            return FillList<TormeVex.Purchasing.POApprovalTier>(Query("GetPOApprovalTierForUser", "@UserID", UserID));
        }

        /// <summary>The e-mail addresses of the users whose approval tier covers the amount, above the user.</summary>
        public virtual List<string> GetAllHigherUsersEmail(Guid? UserID, double Amount)
        {
            return Query("GetAllHigherUsersEmail", "@UserID", UserID, "@Amount", Amount).Rows.Cast<DataRow>().Select(r => r[0].ToString()).ToList();
        }

        public virtual DataTable GetLineItemIDByPartSequenceID(List<int> PartSequenceIDs)
        {
            return Query("GetLineItemIDByPartSequenceID", "@PartSequenceIDs", string.Join(",", PartSequenceIDs));
        }

        /// <summary>The image layer rules saved for exported drawings (empty: none).</summary>
        public virtual string LoadImageLayer()
        {
            DataTable table = Query("LoadImageLayer");
            return table.Rows.Count == 0 ? string.Empty : table.Rows[0][0].ToString();
        }

        /// <summary>The work order the line item was made for.</summary>
        public virtual TormeVex.Scheduling.WorkOrder GetOriginalOrder(Guid LineItemID)
        {
            DataTable table = Query("GetOriginalOrder", "@LineItemID", LineItemID);
            return table.Rows.Count == 0 ? null : FillObject<TormeVex.Scheduling.WorkOrder>(table.Rows[0]);
        }

        /// <summary>The saved drawing (primes) of the line item, from the image source asked for.</summary>
        public virtual System.IO.Stream GetPrimeStreamForWorkOrder(Guid LineItemID, ViewImagePullFrom PullFrom)
        {
            DataTable table = Query("GetPrimeStreamForWorkOrder", "@LineItemID", LineItemID, "@PullFrom", (int)PullFrom);
            return table.Rows.Count == 0 || table.Rows[0][0] == DBNull.Value ? null : new System.IO.MemoryStream((byte[])table.Rows[0][0]);
        }

        /// <summary>A unit's drawing as DXF text (ZALDETIA.SchedulerNET's Decralite export): the unit drawing handed in (UnitDrawing, else
        /// UnitDrawingComp), else the line item's saved primes from PullFrom. With UseImageLayerRules, only the layers the rules
        /// name (comma, semicolon or line separated) are drawn. Empty when the unit has no drawing.</summary>
        public virtual string CreateWorkOrderImageToDFX(object UnitDrawing, object UnitDrawingComp, string LayerImageRules, bool UseImageLayerRules,
            Guid LineItemID, ViewImagePullFrom PullFrom, string ViewName, int DrawingReferenceID)
        {
            object drawing = UnitDrawing is byte[] || (UnitDrawing is string && ((string)UnitDrawing).Length > 0) ? UnitDrawing : UnitDrawingComp;
            System.IO.Stream stream = drawing is byte[] ? new System.IO.MemoryStream((byte[])drawing)
                : drawing is string && ((string)drawing).Length > 0 ? new System.IO.MemoryStream(System.Text.Encoding.ASCII.GetBytes((string)drawing))
                : GetPrimeStreamForWorkOrder(LineItemID, PullFrom);
            ArrayList primes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertStreamToPrimes(stream);
            if (primes == null)
                return string.Empty;
            ArrayList layers = null;
            if (UseImageLayerRules && !string.IsNullOrEmpty(LayerImageRules))
            {
                layers = new ArrayList();
                foreach (string name in LayerImageRules.Split(new[] { ',', ';', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                    layers.Add(new ZALDETIA.Controls.RenderControl.LayerTag(name.Trim(), true));
            }
            return new ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF(primes).DrawPrimesDXF(layers);
        }

        /// <summary>The database server's date and time (lots are dated by it, not by the client's clock).</summary>
        public virtual DateTime GetServerDate()
        {
            return Convert.ToDateTime(Query("GetServerDate").Rows[0][0]);
        }

        /// <summary>One new stock line per inventory item picked (ZALDETIA.SchedulerNET's part search), in its purchase unit; the quantity is the
        /// item's shortfall below its reorder point, at least its minimum reorder quantity, unless AllowZeroQuantity.</summary>
        public virtual List<TormeVex.Purchasing.PurchasedPartsGroup> CreatePurchasedPartsGroupsFromInventoryItem(List<InventoryItem> Items, bool AllowZeroQuantity, string BranchName)
        {
            List<TormeVex.Purchasing.PurchasedPartsGroup> groups = new List<TormeVex.Purchasing.PurchasedPartsGroup>();
            foreach (InventoryItem item in Items)
            {
                double quantity = AllowZeroQuantity ? 0 : Math.Max(item.QtyBelowReorderPoint, item.MinimumReorderQuantity);
                TormeVex.Purchasing.PurchasedPartsGroup group = new TormeVex.Purchasing.PurchasedPartsGroup
                {
                    ItemMasterID = item.ItemID, PartCode = item.Code, Description = item.Description, IsNew = true,
                    Type = TormeVex.Purchasing.PurchaseOrderType.Stock, PurchaseUoM = item.UnitOfPurchase,
                    ConversionFactor = item.PUOMConversionFactor == 0 ? 1 : item.PUOMConversionFactor,
                    Quantity = quantity, BaseCost = item.PurchaseCost, GLAccountNumber = GetGLAccountNumber(item.ItemID, BranchName)
                };
                // A line holds its part records; a stock line, one for the item.
                group.PurchasedParts.Add(new TormeVex.Purchasing.PurchasedPart { ItemMasterID = item.ItemID, PartNumber = item.Code, Description = item.Description, Quantity = quantity });
                groups.Add(group);
            }
            return groups;
        }

        /// <summary>The special order line of a part sequence, priced for the vendor.</summary>
        public virtual TormeVex.Purchasing.PurchasedPartsGroup GetPurchasedPartsGroupFromPartSequenceID(int PartSequenceID, int VendorID)
        {
            DataSet set = QuerySet("GetPurchasedPartsGroupFromPartSequenceID", "@PartSequenceID", PartSequenceID, "@VendorID", VendorID);
            TormeVex.Purchasing.PurchasedPartsGroup group = FillObject<TormeVex.Purchasing.PurchasedPartsGroup>(set.Tables[0].Rows[0]);
            if (set.Tables.Count > 1)
                group.PurchasedParts = FillList<TormeVex.Purchasing.PurchasedPart>(set.Tables[1]);
            return group;
        }

        /// <summary>The part's instructions, by name.</summary>
        public virtual Dictionary<string, string> GetPartInstructionsForPart(int PartID)
        {
            Dictionary<string, string> instructions = new Dictionary<string, string>();
            foreach (DataRow row in Query("GetPartInstructionsForPart", "@PartID", PartID).Rows)
                instructions[row[0].ToString()] = row[1].ToString();
            return instructions;
        }

        /// <summary>The special order parts not yet on a purchase order whose work order or part code holds the text.</summary>
        public virtual DataTable SearchSpecialOrderParts(string SearchText)
        {
            return Query("SearchSpecialOrderParts", "@SearchText", SearchText);
        }
        #endregion
    }
}
