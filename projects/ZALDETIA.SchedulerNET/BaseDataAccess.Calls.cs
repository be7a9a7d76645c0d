/*
 * Wraps the scheduler's server calls for machines, views, users and branches, scan queues,
 * invoicing and quotes. Most methods pass a call name, then alternating parameter names and
 * values, to the shared Query, QuerySet, Scalar or Execute helpers. The rows come back mapped by
 * FillList or FillObject, or as the raw table. Lists of IDs travel as one comma-joined string, and
 * enums go as their integer values. A few methods work on their own: GetViewFieldCustomizer loads
 * a type by reflection, GetQuoteHeaderFieldValueByXML parses XML locally,
 * GetCountOfRecordsInDbTable builds its own command, and UpdateLineItemProductionStatus runs
 * inside the caller's transaction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;
using System.Xml;
using TormeVex;
using TormeVex.Invoicing;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The scheduler data access's calls to the server: each one runs the stored procedure of its
    /// name with its arguments and maps the rows it returns.
    /// </summary>
    public partial class BaseDataAccess
    {
        #region Machines, workstations and machine output
        public virtual Machine GetMachine(int MachineID)
        {
            DataTable table = Query("GetMachine", "@MachineID", MachineID);
            // An unknown machine gives null, so callers must check before using the result.
            if (table.Rows.Count == 0)
                return null;
            Machine machine = FillObject<Machine>(table.Rows[0]);
            // Group IDs come from the first column of each row. They are added with no null check,
            // so the object FillObject returns must already hold a created GroupIDs list.
            foreach (DataRow row in Query("GetMachineGroupIDs", "@MachineID", MachineID).Rows)
                machine.GroupIDs.Add(Convert.ToInt32(row[0]));
            return machine;
        }

        public virtual List<MachineGroup> GetMachineGroups()
        {
            return FillList<MachineGroup>(Query("GetMachineGroups"));
        }

        public virtual bool WorkStationInUse(int WorkStationID, int ScheduleID)
        {
            // When no value comes back, the null is treated as 0, meaning not in use. Any positive
            // count means the workstation is in use on that schedule.
            return Convert.ToInt32(Scalar("WorkStationInUse", "@WorkStationID", WorkStationID, "@MasterScheduleID", ScheduleID) ?? 0) > 0;
        }

        public virtual bool WorkStationInUseForPMS(int WorkStationID, int ScheduleID)
        {
            // The same check as WorkStationInUse, but the ID is sent as the parent master
            // schedule, for PMS schedules.
            return Convert.ToInt32(Scalar("WorkStationInUseForPMS", "@WorkStationID", WorkStationID, "@ParentMasterScheduleID", ScheduleID) ?? 0) > 0;
        }

        public virtual MasterSchedule GetMasterSchedule(int MasterScheduleID)
        {
            DataTable table = Query("GetMasterSchedule", "@MasterScheduleID", MasterScheduleID);
            // Unlike GetMachine, a missing schedule gives an empty MasterSchedule rather than
            // null.
            return table.Rows.Count == 0 ? new MasterSchedule() : FillObject<MasterSchedule>(table.Rows[0]);
        }

        public virtual string GetBatchName(int BatchID)
        {
            // Convert.ToString turns a null result into "", so an unknown batch has an empty name.
            return Convert.ToString(Scalar("GetBatchName", "@BatchID", BatchID));
        }

        public virtual List<AssemblyBatch> GetAssemblyIDsForMachineAndBatch(int BatchID, int MachineID, List<string> ViewData, ViewTypes ViewType)
        {
            // A null ViewData is sent as an empty string instead of failing in string.Join. For
            // example, ["12", "15"] is sent as "12,15".
            return FillList<AssemblyBatch>(Query("GetAssemblyIDsForMachineAndBatch", "@BatchID", BatchID, "@MachineID", MachineID,
                "@AssemblyIDs", string.Join(",", ViewData ?? new List<string>()), "@ViewType", (int)ViewType));
        }

        public virtual List<int> GetAssemblySeqIDsForMachineAndBatch(int BatchID, int MachineID, List<string> ViewData, ViewTypes ViewType)
        {
            // Each row's first column is read as an integer ID.
            return Query("GetAssemblySeqIDsForMachineAndBatch", "@BatchID", BatchID, "@MachineID", MachineID,
                "@AssemblySeqIDs", string.Join(",", ViewData ?? new List<string>()), "@ViewType", (int)ViewType)
                .Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToList();
        }

        /// <summary>The bill of materials XML stored for the line item; "" when none is stored.</summary>
        public virtual string GetBOMForLineItem(string LineItemID)
        {
            return Convert.ToString(Scalar("GetBOMForLineItem", "@LineItemID", LineItemID));
        }

        public string GetBOMForLineItem(Guid LineItemID)
        {
            // The Guid is sent in its default hyphenated text form. This overload is not virtual,
            // but it calls the virtual string version, so overrides of that version apply here
            // too.
            return GetBOMForLineItem(LineItemID.ToString());
        }

        /// <summary>Stores the bill of materials XML the configurator gave for the line item.</summary>
        public virtual void SaveBOMXml(string LineItemID, string BOMXml)
        {
            Execute("SaveBOMXml", "@LineItemID", LineItemID, "@BOMXml", BOMXml);
        }

        /// <summary>The line item's picture at the given size, as the text the report files carry.</summary>
        public virtual string GetImageForWorkOrder(Guid LineItemID, int Width, int Height)
        {
            // A line item with no stored picture gives "", because Convert.ToString maps null to
            // an empty string.
            return Convert.ToString(Scalar("GetImageForWorkOrder", "@LineItemID", LineItemID, "@Width", Width, "@Height", Height));
        }

        public virtual List<Part> GetAllPartsForMachineAndBatch(int BatchID, int MachineID)
        {
            return FillList<Part>(Query("GetAllPartsForMachineAndBatch", "@BatchID", BatchID, "@MachineID", MachineID));
        }

        public virtual DataTable GetPartsForAssemblySequenceAndMachineForSturtzSawIntegration(string AssemblySequenceIDs, int MachineID)
        {
            return Query("GetPartsForAssemblySequenceAndMachineForSturtzSawIntegration", "@AssemblySequenceIDs", AssemblySequenceIDs, "@MachineID", MachineID);
        }

        public virtual DataTable GetPartsForAssemblySequenceAndMachineForSturtzWelderIntegration(int AssemblySequenceID, int MachineID)
        {
            return Query("GetPartsForAssemblySequenceAndMachineForSturtzWelderIntegration", "@AssemblySequenceID", AssemblySequenceID, "@MachineID", MachineID);
        }

        public virtual string GetContactXML(string Contact, string Field)
        {
            return Convert.ToString(Scalar("GetContactXML", "@Contact", Contact, "@Field", Field));
        }

        public virtual List<PartOptimization> GetAllPartOptimization()
        {
            return PartOptimizationsOf(Query("GetAllPartOptimization"));
        }

        public virtual List<Instruction> GetAllPartInstructions(int PartID)
        {
            return FillList<Instruction>(Query("GetAllPartInstructions", "@PartID", PartID));
        }

        /// <summary>Writes the cart and bin numbers the bin logic gave the assemblies.</summary>
        public virtual void UpdateAssemblyViewItemPMS(List<AssemblySequence> Sequences, string Bin, string Cart)
        {
            // Makes one call per sequence, each with the same bin and cart. An empty list makes no
            // call.
            foreach (AssemblySequence sequence in Sequences)
                Execute("UpdateAssemblyViewItemPMS", "@AssemblySequenceID", sequence.AssemblySequenceID, "@Bin", Bin, "@Cart", Cart);
        }

        /// <summary>Writes a cart and bin number to the view items' assemblies.</summary>
        public virtual void UpdateAssemblyViewItem(List<IViewTag> ViewTags, string Bin, string Cart)
        {
            // Rows are keyed by the tag's SequenceID. CreateBins hands in one tag at a time.
            foreach (IViewTag tag in ViewTags)
                Execute("UpdateAssemblyViewItem", "@SequenceID", tag.SequenceID, "@Bin", Bin, "@Cart", Cart);
        }
        #endregion

        #region Views and links
        /// <summary>The customer's view field customizer the configuration names (loaded from the application folder), else the plain one.</summary>
        public virtual ViewFieldCustomizer GetViewFieldCustomizer()
        {
            SchedulerConfiguration config = SchedulerConfiguration;
            // Both the assembly name and the class name must be set; if either is empty, the plain
            // customizer is used.
            if (string.IsNullOrEmpty(config.ViewFieldCustomizerAssembly) || string.IsNullOrEmpty(config.ViewFieldCustomizerClass))
                return new ViewFieldCustomizer();
            // The path is built by plain concatenation with ".dll" appended, so ApplicationPath
            // must already end with a directory separator.
            System.Reflection.Assembly assembly = System.Reflection.Assembly.LoadFrom(config.ApplicationPath + config.ViewFieldCustomizerAssembly + ".dll");
            // The class name is matched ignoring case. CreateInstance returns null when no such
            // type exists, so the method returns null in that case.
            return (ViewFieldCustomizer)assembly.CreateInstance(config.ViewFieldCustomizerClass, true);
        }

        public virtual IView GetView(string ViewID)
        {
            DataTable table = Query("GetView", "@ViewID", ViewID);
            // An unknown view ID gives null.
            if (table.Rows.Count == 0)
                return null;
            return ViewOf(table.Rows[0]);
        }

        public virtual ArrayList GetAllViews(ViewTypes ViewType)
        {
            return new ArrayList(ViewsOf(Query("GetAllViews", "@ViewType", (int)ViewType)));
        }

        /// <summary>A view read from its stored definition.</summary>
        private static BaseView ViewOf(DataRow Row)
        {
            BaseView view = new BaseView();
            // A view is built from its stored Definition column alone; no other column of the row
            // is read.
            view.SetDefinition(Convert.ToString(Row["Definition"]));
            return view;
        }

        private static List<IView> ViewsOf(DataTable Table)
        {
            List<IView> views = new List<IView>();
            foreach (DataRow row in Table.Rows)
                views.Add(ViewOf(row));
            return views;
        }

        /// <summary>Fills the view's items with the special-order parts of the part sequence.</summary>
        public virtual void GetSpecialOrderPartViewItems(IView View, ArrayList Filters, object Paging, string PartID, string PartSequenceID, string VendorID)
        {
            FillViewItems(View, Query("GetSpecialOrderPartViewItems", "@PartID", PartID, "@PartSequenceID", PartSequenceID, "@VendorID", VendorID));
        }

        /// <summary>Fills the view's items with the parts to order from the vendor.</summary>
        public virtual void GetOrderPartViewItems(IView View, string PartID, string VendorID)
        {
            FillViewItems(View, Query("GetOrderPartViewItems", "@PartID", PartID, "@VendorID", VendorID));
        }

        /// <summary>One item per row, one value per view field from the column of its backend name; Tag makes an item's tag from its row.</summary>
        public static void FillViewItems(IView View, DataTable Table, Func<DataRow, IViewTag> Tag = null)
        {
            // The items are cleared first, so each fill replaces the earlier rows instead of
            // adding to them.
            View.ViewItems.Clear();
            foreach (DataRow row in Table.Rows)
            {
                // Without a Tag function, every item gets an empty ViewTag.
                ViewItem item = new ViewItem { Tag = Tag == null ? new ViewTag() : Tag(row) };
                foreach (ViewField field in View.Fields)
                {
                    // The column named BackendName is used when the table has it, else the one
                    // named DBColumnName.
                    string column = Table.Columns.Contains(field.BackendName) ? field.BackendName : field.DBColumnName;
                    // A field with neither column gets "", so every item holds exactly one value
                    // per field, in field order. For fields [Part, Qty] over a table with only a
                    // Qty column, a row gives "" and "12".
                    item.Fields.Add(new ViewValue(Table.Columns.Contains(column) ? Convert.ToString(row[column]) : string.Empty));
                }
                View.ViewItems.Add(item);
            }
        }

        public virtual List<LinkToReport> LoadAllLinkToReport(int MasterScheduleID, ScheduleLinkType LinkType)
        {
            return FillList<LinkToReport>(Query("LoadAllLinkToReport", "@MasterScheduleID", MasterScheduleID, "@LinkType", (int)LinkType));
        }
        #endregion

        #region Users and branches
        public virtual DataTable GetManufacturerUsers()
        {
            return Query("GetManufacturerUsers");
        }

        public virtual DataTable GetAllGroupsLimitedInfo()
        {
            return Query("GetAllGroupsLimitedInfo");
        }

        public virtual DataTable GetBranches()
        {
            return Query("GetBranches");
        }

        public virtual DataTable GetBranch(string BranchID)
        {
            return Query("GetBranch", "@BranchID", BranchID);
        }

        public virtual DataSet GetParentBranches()
        {
            return QuerySet("GetParentBranches");
        }

        public virtual DataSet GetUserParentBranches(Guid UserID)
        {
            return QuerySet("GetUserParentBranches", "@UserID", UserID);
        }

        public virtual int GetUserParentBranchDefault(Guid UserID)
        {
            // A user with no default parent branch gives 0.
            return Convert.ToInt32(Scalar("GetUserParentBranchDefault", "@UserID", UserID) ?? 0);
        }

        /// <summary>Saves the branches given or taken away: rows of UserID, BranchID and Assigned.</summary>
        public virtual void UpdateUserToParentBranches(DataTable Changes)
        {
            // Makes one call per row of the table handed in, passing the row's Assigned value.
            foreach (DataRow row in Changes.Rows)
                Execute("UpdateUserToParentBranch", "@UserID", row["UserID"], "@BranchID", row["BranchID"], "@Assigned", row["Assigned"]);
        }

        public virtual DataTable GetReceivingThresholds(bool IncludeInactive)
        {
            return Query("GetReceivingThresholds", "@IncludeInactive", IncludeInactive);
        }

        /// <summary>The links of thresholds to users and to groups, in tables named Users and Groups.</summary>
        public virtual DataSet GetReceivingThresholdAssociations()
        {
            DataSet result = QuerySet("GetReceivingThresholdAssociations");
            // Tables are renamed by position: the first becomes Users and the second Groups.
            // SaveReceivingThresholdAssociations reads them back by these names.
            for (int i = 0; i < result.Tables.Count; i++)
                result.Tables[i].TableName = i == 0 ? "Users" : "Groups";
            return result;
        }

        /// <summary>Replaces all links with those the data set holds (the dialog removes an unticked link's row).</summary>
        public virtual void SaveReceivingThresholdAssociations(DataSet Associations)
        {
            // Every stored link is deleted before the rows are written again. A link whose row is
            // missing from the set is therefore gone after saving.
            Execute("DeleteReceivingThresholdAssociations");
            foreach (DataRow row in Associations.Tables["Users"].Rows)
                Execute("SaveReceivingThresholdUserAssociation", "@UserID", row["UserID"], "@ReceivingThresholdID", row["ReceivingThresholdID"]);
            foreach (DataRow row in Associations.Tables["Groups"].Rows)
                Execute("SaveReceivingThresholdAssociation", "@GroupID", row["GroupID"], "@ReceivingThresholdID", row["ReceivingThresholdID"]);
            // Once the rows are written, the set's rows are marked unchanged.
            Associations.AcceptChanges();
        }
        #endregion

        #region Scan queues
        public virtual DataTable GetScanWorkOrderCompleteQueueInfo()
        {
            return Query("GetScanWorkOrderCompleteQueueInfo");
        }

        public virtual DataTable GetScanAssemblyQueueInfo()
        {
            return Query("GetScanAssemblyQueueInfo");
        }

        /// <summary>
        /// IndexKey names one row of the scan-complete queue; the reprocess and remove calls below
        /// take the same key.
        /// </summary>
        public virtual DataTable LoadScanCompleteErrors(long IndexKey)
        {
            return Query("LoadScanCompleteErrors", "@IndexKey", IndexKey);
        }

        public virtual void ReprocessScanCompleteRow(long IndexKey)
        {
            Execute("ReprocessScanCompleteRow", "@IndexKey", IndexKey);
        }

        public virtual void RemoveScanCompleteRow(long IndexKey)
        {
            Execute("RemoveScanCompleteRow", "@IndexKey", IndexKey);
        }

        public virtual DataTable GetScanAssemblyErrors(long IndexKey)
        {
            return Query("GetScanAssemblyErrors", "@IndexKey", IndexKey);
        }

        public virtual void ReprocessScanAssemblyRecord(long IndexKey)
        {
            Execute("ReprocessScanAssemblyRecord", "@IndexKey", IndexKey);
        }

        public virtual void DeleteScanAssemblyRecord(long IndexKey)
        {
            Execute("DeleteScanAssemblyRecord", "@IndexKey", IndexKey);
        }
        #endregion

        #region Data archive
        /// <summary>The number of rows of a table of the database the connection opens.</summary>
        public virtual async Task<int> GetCountOfRecordsInDbTable(string TableName, SqlConnection Connection)
        {
            // The name is bracket-quoted with each closing bracket doubled, so "Order]x" becomes
            // [Order]]x].
            using (SqlCommand command = new SqlCommand("SELECT COUNT(*) FROM [" + TableName.Replace("]", "]]") + "]", Connection))
            {
                // The timeout comes from the configuration, not from the connection.
                command.CommandTimeout = SchedulerConfiguration.CommandTimeOut;
                // The connection is opened only when it is not already open. It belongs to the
                // caller and is not closed here; the using block disposes only the command.
                if (Connection.State != ConnectionState.Open)
                    await Connection.OpenAsync().ConfigureAwait(false);
                // ConfigureAwait(false) lets the method resume off the caller's synchronization
                // context. The COUNT(*) result is converted to an int.
                return Convert.ToInt32(await command.ExecuteScalarAsync().ConfigureAwait(false));
            }
        }
        #endregion

        #region Invoicing
        public virtual DataTable GetAllCreditMemoType()
        {
            return Query("GetAllCreditMemoType");
        }

        public virtual List<Invoicing.PayTerms> GetAllPayTerms()
        {
            return FillList<Invoicing.PayTerms>(Query("GetAllPayTerms"));
        }

        public virtual CreditMemoItemCollection GetCreditMemosForInvoice(Guid InvoiceID, string SalesOrderNumber)
        {
            CreditMemoItemCollection memos = new CreditMemoItemCollection();
            // The mapped memos are copied into the collection type that callers expect.
            memos.AddRange(FillList<CreditMemoItem>(Query("GetCreditMemosForInvoice", "@InvoiceID", InvoiceID, "@SalesOrderNumber", SalesOrderNumber)));
            return memos;
        }

        public virtual CreditMemoItemCollection GetUnusedCreditMemosForClient(Guid ClientID, string SalesOrderNumber)
        {
            CreditMemoItemCollection memos = new CreditMemoItemCollection();
            memos.AddRange(FillList<CreditMemoItem>(Query("GetUnusedCreditMemosForClient", "@ClientID", ClientID, "@SalesOrderNumber", SalesOrderNumber)));
            return memos;
        }
        #endregion

        #region Quotes and line items
        public virtual string GetQuoteIDForLineItems(List<string> LineItemIDs)
        {
            // The IDs are sent as one comma-joined string, and a null result becomes "".
            return Convert.ToString(Scalar("GetQuoteIDForLineItems", "@LineItemIDs", string.Join(",", LineItemIDs)));
        }

        public virtual DataTable GetQuoteInfoForDealerPurchaseOrder(string QuoteID)
        {
            return Query("GetQuoteInfoForDealerPurchaseOrder", "@QuoteID", QuoteID);
        }

        /// <summary>The value of a quote header field, from the header XML (its element's first
        /// attribute, found by name at any depth); "" when the header lacks it.</summary>
        public virtual string GetQuoteHeaderFieldValueByXML(string QuoteHeaderXml, string FieldName)
        {
            // A null or empty header returns "" without parsing.
            if (string.IsNullOrEmpty(QuoteHeaderXml))
                return string.Empty;
            // With XmlResolver set to null, no external DTDs or entities are fetched while
            // loading.
            XmlDocument doc = new XmlDocument { XmlResolver = null };
            doc.LoadXml(QuoteHeaderXml);
            // The "//" path finds the first element of that name at any depth. FieldName must be a
            // valid XPath name, or SelectSingleNode throws.
            XmlNode node = doc.SelectSingleNode("//" + FieldName);
            if (node == null)
                return string.Empty;
            // The first attribute's value is taken whatever its name; an element with no
            // attributes gives its inner text. For example, <PO value="123"/> gives "123", and
            // <PO>77</PO> gives "77".
            return node.Attributes != null && node.Attributes.Count > 0 ? node.Attributes[0].Value : node.InnerText;
        }

        public virtual Guid GetLineItemIDForPart(string PartID)
        {
            object value = Scalar("GetLineItemIDForPart", "@PartID", PartID);
            // Both null and DBNull give Guid.Empty; any other value is parsed from its text.
            return value == null || value is DBNull ? Guid.Empty : new Guid(value.ToString());
        }

        /// <summary>Sets the line item's production status inside the caller's transaction.</summary>
        public virtual void UpdateLineItemProductionStatus(SqlConnection Connection, SqlTransaction Transaction, Guid LineItemID, ProductionStatus Status)
        {
            SqlCommand command = Procedure(Connection, "UpdateLineItemProductionStatus", "@LineItemID", LineItemID, "@ProductionStatus", (int)Status);
            // ADO.NET requires a command on a connection with an open local transaction to carry
            // that transaction, or executing it throws. The update then commits or rolls back with
            // the caller's other work.
            command.Transaction = Transaction;
            // Nothing is committed here; the caller commits or rolls back.
            command.ExecuteNonQuery();
        }
        #endregion
    }
}
