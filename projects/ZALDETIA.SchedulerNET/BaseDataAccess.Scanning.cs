using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the inventory adjustment and inventory count scan forms.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The locations of a kind (parent branches when ParentBranch).</summary>
        public virtual BranchList GetAllLocation(bool ParentBranch, LocationType Type)
        {
            BranchList locations = new BranchList();
            locations.AddRange(FillList<ZALDETIA.InventoryManager.Branch>(Query("GetAllLocation", "@ParentBranch", ParentBranch, "@LocationType", (byte)Type)));
            return locations;
        }

        /// <summary>The locations of a kind, as rows of BranchID and Name.</summary>
        public virtual DataTable GetBranchesWithLocationType(LocationType Type)
        {
            return Query("GetBranchesWithLocationType", "@LocationType", (byte)Type);
        }

        /// <summary>The sub-location of the code at the location; null when it has none of that code.</summary>
        public virtual int? GetSubLocationIDByCode(string Code, int LocationID)
        {
            object id = Scalar("GetSubLocationIDByCode", "@Code", Code, "@LocationID", LocationID);
            return id == null || id == DBNull.Value ? (int?)null : Convert.ToInt32(id);
        }

        /// <summary>The inventory adjustment reasons, by name.</summary>
        public virtual List<VarianceType> GetAllReason()
        {
            return FillList<VarianceType>(Query("GetAllReason"));
        }

        /// <summary>
        /// Adjusts the on-hand or scrap quantity of the item at its location by AdjustBy (negative
        /// takes away) and records the transaction with its reason; a lot-controlled item's lot (0:
        /// the server picks it) starts at StartDate. The quantity change of the sub-location is
        /// recorded in SubLocationInfo, so that an undo can reverse it.
        /// </summary>
        public virtual void AdjustInventory(double AdjustBy, QuantityAdjustType AdjustType, ItemLocation Location, bool IsLotControlled, int LotID,
            bool AdjustScrap, DateTime StartDate, string ReasonName, int ReasonID, UpdateSubLocationInfo SubLocationInfo)
        {
            int? subLocationID = SubLocationInfo == null ? null : SubLocationInfo.SubLocationID;
            Execute("AdjustInventory", "@ItemMasterID", Location.ItemMasterID, "@BranchID", Location.BranchID, "@AdjustBy", AdjustBy,
                "@AdjustType", (int)AdjustType, "@IsLotControlled", IsLotControlled, "@LotID", LotID, "@AdjustScrap", AdjustScrap,
                "@StartDate", StartDate, "@Reason", ReasonName, "@ReasonID", ReasonID, "@SubLocationID", subLocationID,
                "@UserID", User == null ? Guid.Empty : User.UserID);
            if (subLocationID.HasValue)
                SubLocationInfo.SubLocationQuantityDeltas = new Dictionary<int, double> { { subLocationID.Value, AdjustBy } };
        }

        /// <summary>Changes the quantities of the item's sub-locations at the location by their deltas
        /// (taken back when Reverse) and records each change.</summary>
        public virtual void UpdateMultipleSubLocationQuantities(int ItemMasterID, int BranchID, Dictionary<int, double> SubLocationQuantityDeltas, bool Reverse,
            TransactionSources Source, string Comment, InventoryTransactionDocType DocumentType, string DocumentNumber)
        {
            foreach (KeyValuePair<int, double> delta in SubLocationQuantityDeltas)
                Execute("UpdateSubLocationQuantity", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@SubLocationID", delta.Key,
                    "@QuantityChange", Reverse ? -delta.Value : delta.Value, "@Source", (int)Source, "@Comment", Comment,
                    "@DocumentType", (int)DocumentType, "@DocumentNumber", DocumentNumber);
        }

        /// <summary>The user's saved preferences of a scan form.</summary>
        public virtual ScanPreferencesList LoadPreferencesScanning(ScanPreferencesEnum Form)
        {
            ScanPreferencesList preferences = new ScanPreferencesList { ScanPreferencesEnum = Form };
            preferences.AddRange(FillList<ScanPreferences>(Query("LoadPreferencesScanning", "@ScanForm", (int)Form, "@UserID", User == null ? Guid.Empty : User.UserID)));
            return preferences;
        }

        public virtual void SavePreferencesScanning(ScanPreferencesList Preferences)
        {
            foreach (ScanPreferences preference in Preferences)
                Execute("SavePreferencesScanning", "@ScanForm", (int)Preferences.ScanPreferencesEnum, "@UserID", User == null ? Guid.Empty : User.UserID,
                    "@Name", preference.Name, "@Value", preference.Value);
        }

        /// <summary>
        /// The preferences of a scan form kept in the folder Path (the application's folder), in its file
        /// ScanPreferences&lt;form number&gt;.xml; none while the form has no file there.
        /// </summary>
        public virtual ScanPreferencesList LoadPreferencesScanning(ScanPreferencesEnum Form, string Path)
        {
            ScanPreferencesList preferences = new ScanPreferencesList { ScanPreferencesEnum = Form };
            string file = ScanPreferencesFile(Form, Path);
            if (System.IO.File.Exists(file))
                using (System.IO.Stream stream = System.IO.File.OpenRead(file))
                    preferences.AddRange((ScanPreferences[])new System.Xml.Serialization.XmlSerializer(typeof(ScanPreferences[])).Deserialize(stream));
            return preferences;
        }

        /// <summary>Writes the form's preferences to its file in the folder Path, in place of those kept there.</summary>
        public virtual void SavePreferencesScanning(ScanPreferencesList Preferences, string Path)
        {
            using (System.IO.Stream stream = System.IO.File.Create(ScanPreferencesFile(Preferences.ScanPreferencesEnum, Path)))
                new System.Xml.Serialization.XmlSerializer(typeof(ScanPreferences[])).Serialize(stream, Preferences.ToArray());
        }

        private static string ScanPreferencesFile(ScanPreferencesEnum Form, string Path)
        {
            return System.IO.Path.Combine(Path, "ScanPreferences" + (int)Form + ".xml");
        }

        /// <summary>The part's row of the count at the location; null when the count holds none.</summary>
        public virtual DataTable GetInventoryCountPartsByPartCodeAndLocation(int InventoryCountID, string PartCode, int LocationID)
        {
            DataTable parts = Query("GetInventoryCountPartsByPartCodeAndLocation", "@InventoryCountID", InventoryCountID, "@PartCode", PartCode, "@LocationID", LocationID);
            return parts.Rows.Count == 0 ? null : parts;
        }

        /// <summary>Whether the count's part is counted by master tags (else by instance tags).</summary>
        public virtual bool InventoryCountPartUsesTags(int InventoryCountPartID, bool MasterTag)
        {
            return Convert.ToBoolean(Scalar("InventoryCountPartUsesTags", "@InventoryCountPartID", InventoryCountPartID, "@MasterTag", MasterTag) ?? false);
        }

        /// <summary>Adds the scanned counts (PartCount, in the row's DisplayUnitOfMeasureID) to the count's parts.</summary>
        public virtual void SaveInventoryCountPartsEntriesFromScan(DataTable Parts, int InventoryCountID)
        {
            foreach (DataRow part in Parts.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted))
                Execute("SaveInventoryCountPartEntryFromScan", "@InventoryCountID", InventoryCountID, "@InventoryCountPartID", part["InventoryCountPartID"],
                    "@PartCount", part["PartCount"], "@UnitOfMeasureID", part["DisplayUnitOfMeasureID"], "@SubLocationID", part.Table.Columns.Contains("SubLocationID") ? part["SubLocationID"] : null);
        }

        /// <summary>
        /// Asks for the quantity (in the unit of measure) of the part at the destination location
        /// (and sub-location): the server makes an internal requisition or an inventory transfer
        /// request. Null, with the server's reason in Message, when it made neither.
        /// </summary>
        public virtual BarCoding.InventoryRequestStackInfo ScanInventoryRequest(string PartCode, double Quantity, int UnitOfMeasureID, int DestinationLocationID,
            int? SubLocationID, bool IsUrgent, ref string Message)
        {
            DataTable result = Query("ScanInventoryRequest", "@PartCode", PartCode, "@Quantity", Quantity, "@UnitOfMeasureID", UnitOfMeasureID,
                "@DestinationLocationID", DestinationLocationID, "@SubLocationID", SubLocationID, "@IsUrgent", IsUrgent, "@UserID", User == null ? Guid.Empty : User.UserID);
            BarCoding.InventoryRequestStackInfo request = result.Rows.Count == 0 ? null : FillObject<BarCoding.InventoryRequestStackInfo>(result.Rows[0]);
            if (request == null || (request.InternalRequisitionID <= 0 && request.InventoryTransferRequestID <= 0))
            {
                Message = result.Columns.Contains("Message") && result.Rows.Count > 0 ? Convert.ToString(result.Rows[0]["Message"]) : "No request was made for " + PartCode + ".";
                return null;
            }
            request.PartCode = PartCode;
            request.Quantity = Quantity;
            return request;
        }

        /// <summary>Removes a request made by ScanInventoryRequest; false, with the server's reason in Message, when it can't.</summary>
        public virtual bool UndoScanInventoryRequest(BarCoding.InventoryRequestStackInfo Request, ref string Message)
        {
            object reason = Scalar("UndoScanInventoryRequest", "@InternalRequisitionID", Request.InternalRequisitionID,
                "@InventoryTransferRequestID", Request.InventoryTransferRequestID);
            Message = reason == null || reason == DBNull.Value ? string.Empty : reason.ToString();
            return Message.Length == 0;
        }
    }
}
