/*
 * Wraps the invoicing stored procedures. Each method passes its arguments as named parameter pairs
 * to Query, QuerySet, Scalar or Execute, and turns the answer into model objects through
 * FillObject and FillList. Single invoices go through FillInvoice, which reads up to three result
 * tables from one call. Invoice lists go through FillInvoices, and report rows go through
 * FillReports, which reapplies each stored definition. Saving one invoice sends its XML and its
 * applied charge ID lists, then maps the scalar reply onto SaveInvoiceResult. Saving many first
 * stages each invoice in a working table under a queue ID, which SaveMultipleInvoices and
 * DeleteFromSaveInvoiceWorkingTable then act on.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Invoicing;
using TormeVex.Scheduling;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The invoicing screens' calls: sales order and client searches, invoices (new, full, saved,
    /// printed), the invoice summary and the multiple-invoice working table, invoice numbers, and
    /// the reports invoices and shipments print with.
    /// </summary>
    public partial class BaseDataAccess
    {
        /// <summary>
        /// The members take their default numbers (Success 0, CONCURRENCY_ERROR 1,
        /// NEWER_INVOICE_EXISTS 2), and SaveInvoice casts the server's integer reply straight onto
        /// them, so reordering or inserting members changes the meaning of the server's codes.
        /// </summary>
        public enum SaveInvoiceResult
        {
            Success,
            CONCURRENCY_ERROR,
            NEWER_INVOICE_EXISTS,
            // The credit memo screen names the conflict so (its branch shows the same message as the invoice screen's).
            SaveCancelled = CONCURRENCY_ERROR,
        }

        public virtual List<SalesOrder> SearchForSalesOrders(SearchSalesOrderFilterType SearchType, string SONumber, string PONumber, string ClientID,
            string ClientName, string BillName, string ShipmentNumber, RetrieveSalesOrderType RetrieveType, DateTime StartShipDate, DateTime EndShipDate,
            SalesOrderBillableType BillableType, bool Tracked)
        {
            // The two ship dates use different sentinels: a start of DateTime.MinValue and an end
            // of DateTime.MaxValue each go to the server as DBNull, which leaves that side of the
            // range open.
            return FillList<SalesOrder>(Query("SearchForSalesOrders", "@SearchType", (int)SearchType, "@SONumber", SONumber, "@PONumber", PONumber,
                "@ClientID", ClientID, "@ClientName", ClientName, "@BillName", BillName, "@ShipmentNumber", ShipmentNumber, "@RetrieveType", (int)RetrieveType,
                "@StartShipDate", StartShipDate == DateTime.MinValue ? (object)DBNull.Value : StartShipDate,
                "@EndShipDate", EndShipDate == DateTime.MaxValue ? (object)DBNull.Value : EndShipDate, "@BillableType", (int)BillableType, "@Tracked", Tracked));
        }

        public virtual List<ClientInfo> SearchForClients(string ClientNumber, string ClientName, string SalesOrder, Guid ClientID, SearchClientFilterType SearchType)
        {
            return FillList<ClientInfo>(Query("SearchForClients", "@ClientNumber", ClientNumber, "@ClientName", ClientName, "@SalesOrder", SalesOrder,
                "@ClientID", ClientID, "@SearchType", (int)SearchType));
        }

        public virtual DataSet GetClients()
        {
            return QuerySet("GetClients");
        }

        /// <summary>An invoice from a result set: the invoice row, then its line orders, then its credit memos.</summary>
        private static Invoice FillInvoice(DataSet Set)
        {
            // A set with no tables, or an empty first table, yields null, so GetFullInvoice and
            // the CreateNew and Get methods below return null when the server finds no invoice.
            if (Set.Tables.Count == 0 || Set.Tables[0].Rows.Count == 0)
                return null;
            Invoice invoice = FillObject<Invoice>(Set.Tables[0].Rows[0]);
            // The line table and the credit memo table are optional; a set with only the invoice
            // row gives an invoice whose LineItems and CreditMemos are left as the constructed
            // object has them.
            if (Set.Tables.Count > 1)
                invoice.LineItems.AddRange(FillList<LIOrder>(Set.Tables[1]));
            if (Set.Tables.Count > 2)
                invoice.CreditMemos.AddRange(FillList<CreditMemoItem>(Set.Tables[2]));
            return invoice;
        }

        /// <summary>
        /// Each row becomes an Invoice through FillList only, so invoices in these lists carry no
        /// line items or credit memos, unlike those built by FillInvoice.
        /// </summary>
        private static TormeVex.Invoicing.InvoiceList FillInvoices(DataTable Table)
        {
            TormeVex.Invoicing.InvoiceList invoices = new TormeVex.Invoicing.InvoiceList();
            invoices.AddRange(FillList<Invoice>(Table));
            return invoices;
        }

        public virtual Invoice GetFullInvoice(Guid InvoiceID)
        {
            return FillInvoice(QuerySet("GetFullInvoice", "@InvoiceID", InvoiceID));
        }

        public virtual Invoice CreateNewInvoiceForQuote(Guid QuoteID)
        {
            return FillInvoice(QuerySet("CreateNewInvoiceForQuote", "@QuoteID", QuoteID));
        }

        public virtual Invoice CreateNewCreditInvoiceForClient(Guid ClientID, string SalesOrder)
        {
            return FillInvoice(QuerySet("CreateNewCreditInvoiceForClient", "@ClientID", ClientID, "@SalesOrder", SalesOrder));
        }

        public virtual Invoice GetQuoteDealerShippingAndHandlingForNewInvoice(Guid QuoteID)
        {
            return FillInvoice(QuerySet("GetQuoteDealerShippingAndHandlingForNewInvoice", "@QuoteID", QuoteID));
        }

        public virtual TormeVex.Invoicing.InvoiceList GetInvoicesForSalesOrder(Guid QuoteID)
        {
            return FillInvoices(Query("GetInvoicesForSalesOrder", "@QuoteID", QuoteID));
        }

        public virtual TormeVex.Invoicing.InvoiceList GetCreditMemoForClient(Guid ClientID)
        {
            return FillInvoices(Query("GetCreditMemoForClient", "@ClientID", ClientID));
        }

        public virtual TormeVex.Invoicing.InvoiceList GetInvoiceSummaries()
        {
            return FillInvoices(Query("GetInvoiceSummaries"));
        }

        /// <summary>
        /// Only the invoice's ID is sent; GetInvoiceSummaries reads back what was added, and
        /// ClearInvoiceSummary empties it again.
        /// </summary>
        public virtual void AddInvoiceToSummary(Invoice Invoice)
        {
            Execute("AddInvoiceToSummary", "@InvoiceID", Invoice.InvoiceID);
        }

        public virtual void ClearInvoiceSummary()
        {
            Execute("ClearInvoiceSummary");
        }

        /// <summary>
        /// Saves the invoice with its lines and credit memos (as XML) and the charges it bills. The server answers whether someone else
        /// changed it first or a newer invoice of the sales order exists; otherwise it is saved.
        /// </summary>
        public virtual void SaveInvoice(Invoice Invoice, out SaveInvoiceResult Result, bool CheckNewerInvoice)
        {
            // The whole invoice, lines and credit memos included, travels as one XML value from
            // ModelData.ToXml. The charge lists travel separately as comma lists, and
            // CheckNewerInvoice decides whether the server tests for a newer invoice of the sales
            // order at all.
            object answer = Scalar("SaveInvoice", "@InvoiceID", Invoice.InvoiceID, "@QuoteID", Invoice.QuoteID, "@InvoiceNumber", Invoice.InvoiceNumber,
                "@InvoiceDate", Invoice.InvoiceDate, "@Invoice", ModelData.ToXml(Invoice), "@AppliedSetupChargeIDs", AppliedSetupChargeIDs(Invoice),
                "@AppliedInsuranceChargeIDs", AppliedInsuranceChargeIDs(Invoice), "@CheckNewerInvoice", CheckNewerInvoice);
            // A null or DBNull reply counts as Success; any other reply is converted to an integer
            // and cast, so a reply of 2 gives NEWER_INVOICE_EXISTS and a reply of 1 gives
            // CONCURRENCY_ERROR (also named SaveCancelled).
            Result = answer == null || answer == DBNull.Value ? SaveInvoiceResult.Success : (SaveInvoiceResult)Convert.ToInt32(answer);
            // HasBeenSaved is set only on success; after a conflict the flag keeps whatever value
            // it had before the call.
            if (Result == SaveInvoiceResult.Success)
                Invoice.HasBeenSaved = true;
        }

        public virtual void PopulateSaveInvoiceWorkingTable(Guid QueueID, List<Invoice> Invoices)
        {
            // One server call per invoice, all under the same QueueID; SaveMultipleInvoices and
            // DeleteFromSaveInvoiceWorkingTable find the staged rows by that ID, so the caller
            // must reuse it for all three steps.
            foreach (Invoice invoice in Invoices)
                Execute("PopulateSaveInvoiceWorkingTable", "@QueueID", QueueID, "@QuoteID", invoice.QuoteID, "@Invoice", ModelData.ToXml(invoice),
                    "@AppliedSetupChargeIDs", AppliedSetupChargeIDs(invoice), "@AppliedInsuranceChargeIDs", AppliedInsuranceChargeIDs(invoice));
        }

        /// <summary>The IDs (a comma list) of the setup charges the invoice bills.</summary>
        private static string AppliedSetupChargeIDs(Invoice Invoice)
        {
            // Only charges whose AppliedToInvoice is true are listed, joined with commas and no
            // spaces: applied setup charges 5 and 9 give "5,9", and none gives an empty string.
            return string.Join(",", Invoice.SetupCharges.FindAll(c => c.AppliedToInvoice).ConvertAll(c => c.SetupChargeID.ToString()));
        }

        private static string AppliedInsuranceChargeIDs(Invoice Invoice)
        {
            // Same rule as AppliedSetupChargeIDs, but over the insurance charges and their
            // ChargeID.
            return string.Join(",", Invoice.InsuranceCharges.FindAll(c => c.AppliedToInvoice).ConvertAll(c => c.ChargeID.ToString()));
        }

        /// <summary>Saves the invoices queued under QueueID in one go; Result holds the server's row per invoice.</summary>
        public virtual void SaveMultipleInvoices(Guid QueueID, bool Printed, DateTime InvoiceDate, bool UseInvoiceStartCounter, bool HasExtraChargesHeader,
            bool CalculateProportionally, SqlTransaction Transaction, out DataTable Result)
        {
            // The server's rows come back as they are, without mapping, so the caller reads the
            // per-invoice outcome from the table's columns.
            Result = Query("SaveMultipleInvoices", "@QueueID", QueueID, "@Printed", Printed, "@InvoiceDate", InvoiceDate,
                "@UseInvoiceStartCounter", UseInvoiceStartCounter, "@HasExtraChargesHeader", HasExtraChargesHeader, "@CalculateProportionally", CalculateProportionally);
        }

        public virtual void DeleteFromSaveInvoiceWorkingTable(Guid QueueID, SqlTransaction Transaction)
        {
            Execute("DeleteFromSaveInvoiceWorkingTable", "@QueueID", QueueID);
        }

        /// <summary>Marks an invoice (the screen's invoice or a listed InvoiceInfo) as printed.</summary>
        public virtual void SetInvoiceAsPrinted(IPrintableInvoice Invoice, SqlConnection Connection = null)
        {
            InvoiceInfo info = Invoice as InvoiceInfo;
            // An InvoiceInfo is tried first; any argument that is not an InvoiceInfo is cast to
            // Invoice, so an IPrintableInvoice of a third type fails this cast before the server
            // is called.
            Execute("SetInvoiceAsPrinted", "@InvoiceID", info != null ? (object)info.InvoiceID : ((Invoice)Invoice).InvoiceID);
            // The in-memory Printed flag is set only after Execute returns, so a failed server
            // call leaves the object unmarked.
            if (info != null)
                info.Printed = true;
            else
                ((Invoice)Invoice).Printed = true;
        }

        /// <summary>The accounting integration's status of the invoice: empty when it may still be changed.</summary>
        public virtual string CheckInvoiceIntegrationStatus(Invoice Invoice)
        {
            object status = Scalar("CheckInvoiceIntegrationStatus", "@InvoiceID", Invoice.InvoiceID);
            // A null or DBNull reply becomes an empty string, the value that means the invoice may
            // still be changed; any other reply is returned as its string form.
            return status == null || status == DBNull.Value ? string.Empty : status.ToString();
        }

        public virtual bool CheckDuplicateInvoiceNumber(string InvoiceNumber)
        {
            // The server's count is compared with zero, so any existing invoice with the number,
            // one or more, gives true.
            return Convert.ToInt32(Scalar("CheckDuplicateInvoiceNumber", "@InvoiceNumber", InvoiceNumber)) > 0;
        }

        public virtual string GetAutoNumber()
        {
            // Convert.ToString turns a null or DBNull reply into an empty string rather than null.
            return Convert.ToString(Scalar("GetAutoNumber"));
        }

        /// <summary>Takes the next number of the tab's counter (Number receives it); false when it could not.</summary>
        public virtual bool UpdateAutoNumber(CurrentTab Tab, bool Increment, ref string Number)
        {
            // The current Number goes to the server as well; Increment decides whether the counter
            // moves.
            object number = Scalar("UpdateAutoNumber", "@Tab", (int)Tab, "@Increment", Increment, "@Number", Number);
            // With no reply, the method returns false and Number keeps the value the caller passed
            // in.
            if (number == null || number == DBNull.Value)
                return false;
            Number = number.ToString();
            return true;
        }

        public virtual int GetNumberOfUninvoicedWorkOrders(string QuoteID)
        {
            return Convert.ToInt32(Scalar("GetNumberOfUninvoicedWorkOrders", "@QuoteID", QuoteID));
        }

        public virtual bool ServiceOrderLineInvoiceable(LIOrder Line, Invoice Invoice)
        {
            return Convert.ToBoolean(Scalar("ServiceOrderLineInvoiceable", "@QuoteID", Invoice.QuoteID, "@LineItemMasterNumber", Line.LineItemMasterNumber, "@LineNumber", Line.LineNumber));
        }

        public virtual List<InvoiceInfo> GetInvoiceInfos(PrintInfoStatus Status, string InvoiceNumber, string SONumber, string QuoteType, string ClientName,
            string ClientNumber, bool IsFax, DateTime From, DateTime To)
        {
            return FillList<InvoiceInfo>(Query("GetInvoiceInfos", "@Status", (int)Status, "@InvoiceNumber", InvoiceNumber, "@SONumber", SONumber,
                "@QuoteType", QuoteType, "@ClientName", ClientName, "@ClientNumber", ClientNumber, "@IsFax", IsFax,
                "@From", From == DateTime.MinValue ? (object)DBNull.Value : From, "@To", To == DateTime.MinValue ? (object)DBNull.Value : To));
        }

        /// <summary>Queues the invoices of one client for its EDI transfer.</summary>
        public virtual void SendClientEDI(List<InvoiceInfo> Invoices)
        {
            foreach (InvoiceInfo info in Invoices)
                Execute("SendClientEDI", "@InvoiceID", info.InvoiceID, "@ClientID", info.ClientID);
        }

        public virtual List<int> GetClientToMPInvoiceReports(Guid ClientID)
        {
            List<int> reports = new List<int>();
            // Only the first column of each row is read and converted to an integer; other columns
            // are ignored.
            foreach (DataRow row in Query("GetClientToMPInvoiceReports", "@ClientID", ClientID).Rows)
                reports.Add(Convert.ToInt32(row[0]));
            return reports;
        }

        #region Reports
        /// <summary>The reports of the rows; one read with its layout takes its page settings from it, as LoadSerialization does.</summary>
        private static ArrayList FillReports(DataTable Table)
        {
            // Rows become SchedulerActiveReport objects first; only those read with a non-empty
            // Definition then have SetDefinition applied with their own layout type and script
            // references, and rows without a definition pass through untouched.
            List<SchedulerActiveReport> reports = FillList<SchedulerActiveReport>(Table);
            foreach (SchedulerActiveReport report in reports)
                if (!string.IsNullOrEmpty(report.Definition))
                    report.SetDefinition(report.Definition, report.LayoutType, report.ScriptReferences);
            return new ArrayList(reports);
        }

        public virtual ActiveReport GetActiveReport(int ReportID)
        {
            DataTable table = Query("GetActiveReport", "@ReportID", ReportID);
            // No row gives null rather than an empty report; GetSchedulerActiveReport follows the
            // same rule.
            return table.Rows.Count == 0 ? null : FillObject<ActiveReport>(table.Rows[0]);
        }

        public virtual SchedulerActiveReport GetSchedulerActiveReport(string ReportID, bool WithDefinition)
        {
            DataTable table = Query("GetSchedulerActiveReport", "@ReportID", ReportID, "@WithDefinition", WithDefinition);
            return table.Rows.Count == 0 ? null : FillObject<SchedulerActiveReport>(table.Rows[0]);
        }

        public virtual ArrayList GetAllScheduleActiveReports(bool WithDefinition, clsUser User, SchedulerActiveReportTypes Type)
        {
            // A null user is sent as Guid.Empty rather than DBNull.
            return FillReports(Query("GetAllScheduleActiveReports", "@WithDefinition", WithDefinition, "@UserID", User == null ? Guid.Empty : User.UserID, "@Type", (int)Type));
        }

        public virtual ArrayList GetAllScheduleDefaultActiveReports(clsUser User, SchedulerActiveReportTypes Type)
        {
            return FillReports(Query("GetAllScheduleDefaultActiveReports", "@UserID", User == null ? Guid.Empty : User.UserID, "@Type", (int)Type));
        }

        public virtual ArrayList GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes Type)
        {
            return FillReports(Query("GetAllActiveReportsForReportTypeAndAllSubreports", "@Type", (int)Type));
        }

        /// <summary>The sub-reports the filter (the caller's condition on their names) selects.</summary>
        public virtual ArrayList GetAllScheduleActiveSubReports(string Names)
        {
            return FillReports(Query("GetAllScheduleActiveSubReports", "@Filter", Names));
        }

        public virtual ArrayList GetInvoiceSummaryActiveReports(bool WithDefinition)
        {
            return FillReports(Query("GetInvoiceSummaryActiveReports", "@WithDefinition", WithDefinition));
        }
        #endregion

        #region Shipping paperwork
        public virtual string GetScheduleName(int ScheduleID)
        {
            return Convert.ToString(Scalar("GetScheduleName", "@ScheduleID", ScheduleID));
        }

        /// <summary>Fills the view with the work orders of the groups, each tagged with its work order (the paperwork reads the tags'); Filter is the caller's SQL condition.</summary>
        public virtual void GetOrdersForWorkOrderGroup(IView View, List<Guid> WorkOrderGroupIDs, string Filter, int Type)
        {
            // The group IDs go as one comma-separated string. Each result row is read twice, once
            // for its WorkOrderNumber column and once by FillObject into the WorkOrder, and both
            // go into the row's WorkOrderViewTag.
            FillViewItems(View, Query("GetOrdersForWorkOrderGroup", "@WorkOrderGroupIDs", string.Join(",", WorkOrderGroupIDs), "@Filter", Filter, "@Type", Type),
                row => new WorkOrderViewTag { WorkOrderNumber = Convert.ToString(row["WorkOrderNumber"]), WorkOrder = FillObject<WorkOrder>(row) });
        }

        public virtual double GetNumberOfBackOrdersForLineItemOnShipment(int ShipmentID, Guid LineItemID)
        {
            return Convert.ToDouble(Scalar("GetNumberOfBackOrdersForLineItemOnShipment", "@ShipmentID", ShipmentID, "@LineItemID", LineItemID));
        }

        public virtual List<AssemblySequence> GetAssemblySequencesByWorkOrderGroupID(Guid WorkOrderGroupID)
        {
            return FillList<AssemblySequence>(Query("GetAssemblySequencesByWorkOrderGroupID", "@WorkOrderGroupID", WorkOrderGroupID));
        }

        /// <summary>A work order's extra data XML as the reports write it in: its root element without the declaration; empty when there is none.</summary>
        public virtual string ReformatExtraData(string ExtraDataXml)
        {
            if (string.IsNullOrEmpty(ExtraDataXml))
                return string.Empty;
            // With XmlResolver set to null, the document loads without fetching any external
            // resource that the XML refers to.
            System.Xml.XmlDocument document = new System.Xml.XmlDocument { XmlResolver = null };
            // Text that is not well-formed XML makes LoadXml throw an XmlException, which is not
            // caught here.
            document.LoadXml(ExtraDataXml);
            // OuterXml of the root element drops the declaration and anything outside the root:
            // "<?xml version=\"1.0\"?><Data a=\"1\"/>" becomes "<Data a=\"1\"/>".
            return document.DocumentElement.OuterXml;
        }

        public virtual IView GetViewByID(int ViewID)
        {
            // GetView takes the ID as a string, so the integer is passed in its decimal text form.
            return GetView(ViewID.ToString());
        }

        public virtual bool GetClientCreditHold(Guid ClientID)
        {
            return Convert.ToBoolean(Scalar("GetClientCreditHold", "@ClientID", ClientID));
        }

        public virtual string GetBackOrderReasonByID(int BackOrderReasonID)
        {
            return Convert.ToString(Scalar("GetBackOrderReasonByID", "@BackOrderReasonID", BackOrderReasonID));
        }

        public virtual Guid GetQuoteIDForLineItems(List<Guid> LineItemIDs)
        {
            // Calls the overload that takes string IDs, converting each Guid with ToString.
            string quoteID = GetQuoteIDForLineItems(LineItemIDs.ConvertAll(id => id.ToString()));
            // A null or empty reply gives Guid.Empty; any other text is parsed by the Guid
            // constructor, which throws a FormatException if the text is not a GUID.
            return string.IsNullOrEmpty(quoteID) ? Guid.Empty : new Guid(quoteID);
        }
        #endregion
    }
}
