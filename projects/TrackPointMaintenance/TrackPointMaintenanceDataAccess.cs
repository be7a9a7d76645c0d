using System;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace TrackPointMaintenance
{
    /// <summary>
    /// The mass maintenance screen's data access (no given file holds it), over the scheduler's data
    /// access: loads the TrackPoint tables the tabs edit into one data set, with the schema the
    /// database gives them and the relations the tabs bind through, and saves the changed rows back.
    /// The part tree tables come from the ParadigmPlus parts database, only for a user with access
    /// to it and when it is configured.
    /// </summary>
    public class TrackPointMaintenanceDataAccess : BaseDataAccess, IDisposable
    {
        /// <summary>The scheduler database's tables the tabs read, parents before children.</summary>
        public static readonly string[] TrackPointTables = { "Companies", "MultiSites", "Currencies", "VendorTerms", "IntegrationGroups",
            "ParentBranches", "Branches", "BranchSubLocations", "ItemTypes", "ItemGroups", "ItemMasters", "Vendors",
            "ItemLocations", "VendorPartLocations", "UnitsOfMeasure", "ItemMasterStandardCosting" };

        /// <summary>The parts database's tables, loaded under the name ParadigmPlusParts_(table).</summary>
        public static readonly string[] PartTables = { "Brands", "PKBrandsToBrands", "Catalogs", "Products", "StylesShapes", "Parts" };

        /// <summary>The parts database's discount tables, which the parts tab reads under their own name.</summary>
        public static readonly string[] PartDiscountTables = { "DiscountCodes", "Discounts" };

        private readonly bool m_bHasParadigmPlusPartsAccess;

        public TrackPointMaintenanceDataAccess(SchedulerConfiguration Config, clsUser User, bool UserHasParadigmPlusPartsAccess)
        {
            Initialize(Config, User);
            m_bHasParadigmPlusPartsAccess = UserHasParadigmPlusPartsAccess;
        }

        /// <summary>True when the user may see the part tree and a parts database is configured.</summary>
        public bool HasParadigmPlusPartsConnection
        {
            get { return m_bHasParadigmPlusPartsAccess && !string.IsNullOrEmpty(SchedulerConfiguration.ParadigmPlusPartsConnectionString); }
        }

        /// <summary>Every table with its database schema and rows, and the relations between them.</summary>
        public DataSet GetTrackPointSchemaAndDataSources()
        {
            DataSet ds = new DataSet("TrackPoint");
            using (SqlConnection connection = GetFENMEROConn())
                foreach (string table in TrackPointTables)
                    Fill(ds, connection, table, table);
            if (HasParadigmPlusPartsConnection)
            {
                using (SqlConnection connection = new SqlConnection(SchedulerConfiguration.ParadigmPlusPartsConnectionString))
                {
                    connection.Open();
                    foreach (string table in PartTables)
                        Fill(ds, connection, table, "ParadigmPlusParts_" + table);
                    foreach (string table in PartDiscountTables)
                        Fill(ds, connection, table, table);
                }
            }
            AddRelations(ds);
            return ds;
        }

        private void Fill(DataSet ds, SqlConnection connection, string table, string name)
        {
            SqlCommand command = new SqlCommand("SELECT * FROM " + table, connection);
            SetCommandTimeOut(ref command);
            SqlDataAdapter adapter = new SqlDataAdapter(command) { MissingSchemaAction = MissingSchemaAction.AddWithKey };
            adapter.Fill(ds, name);
        }

        /// <summary>The relations the tabs bind and look up through (no constraints: the tabs check their rows themselves).</summary>
        public static void AddRelations(DataSet ds)
        {
            Relate(ds, "ParentBranchesToBranches", "ParentBranches", "BranchID", "Branches", "ParentBranchID");
            Relate(ds, "BranchesToBranchSubLocations", "Branches", "BranchID", "BranchSubLocations", "BranchID");
            Relate(ds, "BranchesToItemLocations", "Branches", "BranchID", "ItemLocations", "BranchID");
            Relate(ds, "BranchesToVendorPartLocations", "Branches", "BranchID", "VendorPartLocations", "BranchID");
            Relate(ds, "VendorsToVendorPartLocations", "Vendors", "VendorID", "VendorPartLocations", "VendorID");
            Relate(ds, "ItemGroupsToItemMasters", "ItemGroups", "GroupID", "ItemMasters", "GroupID");
            Relate(ds, "ItemTypesToItemMasters", "ItemTypes", "ItemTypeID", "ItemMasters", "ItemTypeID");
            Relate(ds, "ItemMastersToItemLocations", "ItemMasters", "ID", "ItemLocations", "ItemMasterID");
            Relate(ds, "ItemMastersToVendorPartLocations", "ItemMasters", "ID", "VendorPartLocations", "ItemMasterID");
            Relate(ds, "ItemMastersToUnitsOfMeasure", "ItemMasters", "ID", "UnitsOfMeasure", "ItemMasterID");
            Relate(ds, "ItemMastersToItemMasterStandardCosting", "ItemMasters", "ID", "ItemMasterStandardCosting", "ItemMasterID");
            if (ds.Tables.Contains("ParadigmPlusParts_Parts"))
                Relate(ds, "ItemMastersToParadigmPlusParts", "ItemMasters", "Code", "ParadigmPlusParts_Parts", "PartNumber");
        }

        private static void Relate(DataSet ds, string name, string parent, string parentColumn, string child, string childColumn)
        {
            ds.Relations.Add(name, ds.Tables[parent].Columns[parentColumn], ds.Tables[child].Columns[childColumn], false);
        }

        /// <summary>
        /// Writes the added, changed and deleted rows of every table back (parents' inserts and
        /// updates first, children's deletes first), all in one transaction per database.
        /// RebuildPartTree is set when part rows changed, as the part tree is built from them.
        /// </summary>
        public void SaveTrackPoint(DataSet TrackPointData, ref bool RebuildPartTree)
        {
            using (SqlConnection connection = GetFENMEROConn())
                Save(TrackPointData, connection, TrackPointTables, string.Empty);
            if (HasParadigmPlusPartsConnection && TrackPointData.Tables["ParadigmPlusParts_Parts"].GetChanges() != null)
            {
                RebuildPartTree = true;
                using (SqlConnection connection = new SqlConnection(SchedulerConfiguration.ParadigmPlusPartsConnectionString))
                {
                    connection.Open();
                    Save(TrackPointData, connection, new[] { "Parts" }, "ParadigmPlusParts_");
                }
            }
        }

        private void Save(DataSet ds, SqlConnection connection, string[] tables, string prefix)
        {
            SqlTransaction transaction = connection.BeginTransaction();
            try
            {
                for (int i = tables.Length - 1; i >= 0; i--)
                    Update(ds.Tables[prefix + tables[i]], tables[i], connection, transaction, DataViewRowState.Deleted);
                foreach (string table in tables)
                    Update(ds.Tables[prefix + table], table, connection, transaction, DataViewRowState.Added | DataViewRowState.ModifiedCurrent);
                transaction.Commit();
                // Rows count as saved once committed: a rolled-back save leaves them all pending for the next export.
                foreach (string table in tables)
                    ds.Tables[prefix + table].AcceptChanges();
            }
            catch
            {
                transaction.Rollback();
                throw;
            }
        }

        private void Update(DataTable table, string name, SqlConnection connection, SqlTransaction transaction, DataViewRowState states)
        {
            DataRow[] rows = table.Select(null, null, states);
            if (rows.Length == 0)
                return;
            SqlCommand select = new SqlCommand("SELECT * FROM " + name, connection, transaction);
            SetCommandTimeOut(ref select);
            SqlDataAdapter adapter = new SqlDataAdapter(select) { AcceptChangesDuringUpdate = false };
            SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
            adapter.InsertCommand = builder.GetInsertCommand();
            adapter.UpdateCommand = builder.GetUpdateCommand();
            adapter.DeleteCommand = builder.GetDeleteCommand();
            adapter.InsertCommand.Transaction = adapter.UpdateCommand.Transaction = adapter.DeleteCommand.Transaction = transaction;
            adapter.Update(rows);
        }

        /// <summary>
        /// Fills a part's units from its item master (the row of its Code): UnitOfMeasure from the
        /// resell unit, CutLengthUnitOfMeasure from the cut length unit, and with CopyDescription
        /// the description too.
        /// </summary>
        public void UpdateParadigmPlusPartFromItemMaster(ref DataRow Part, DataSet TrackPointData, bool CopyDescription)
        {
            string code = Convert.ToString(Part["PartNumber"]);
            DataRow itemMaster = null;
            foreach (DataRow row in TrackPointData.Tables["ItemMasters"].Rows)
                if (row.RowState != DataRowState.Deleted && string.Equals(Convert.ToString(row["Code"]), code, StringComparison.OrdinalIgnoreCase))
                    itemMaster = row;
            if (itemMaster == null)
                return;
            if (CopyDescription)
                Part["PartDescription"] = itemMaster["Description"];
            foreach (DataRow unit in itemMaster.GetChildRows("ItemMastersToUnitsOfMeasure"))
            {
                if (IsSet(unit, "IsResellUoM"))
                    Part["UnitOfMeasure"] = unit["UnitName"];
                if (IsSet(unit, "IsCutLengthUoM"))
                    Part["CutLengthUnitOfMeasure"] = unit["UnitName"];
            }
        }

        private static bool IsSet(DataRow row, string column)
        {
            return row[column] != DBNull.Value && Convert.ToBoolean(row[column]);
        }

        /// <summary>Each call opens and closes its own connection, so there is nothing left to release.</summary>
        public void Dispose()
        {
        }
    }
}
