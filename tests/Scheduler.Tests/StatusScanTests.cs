/*
 * Overrides of ScreenData answer the calls made by the Scan Work Order as Complete and Scan Print
 * Label screens, and log each status write as a line of text in Writes. Work orders, quotes,
 * assemblies and reports come from lists that each test fills before it opens a screen through
 * m_oWindow. The test then feeds input with Scan and checks the status labels and the exact order
 * of the logged writes. Work order lookups match by prefix after "%of%" is removed, so the input
 * "1001 %of%" reaches every split such as "1001 1 of 2" and "1001 2 of 2".
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The work order status and label scans' calls.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// One entry per preference kind; a later save of the same kind replaces the earlier one.
        /// The sub-location test expects this to stay empty while scans fail.
        /// </summary>
        public Dictionary<ScanPreferencesEnum, ScanPreferencesList> SavedPreferences = new Dictionary<ScanPreferencesEnum, ScanPreferencesList>();
        /// <summary>
        /// Read by ScanWorkOrderAsComplete, GetWOViewItems, GetLineItemIDByWorkOrderNumber and
        /// GetWorkOrder, so one seeded order serves both screens.
        /// </summary>
        public List<WorkOrderInfo> WorkOrders = new List<WorkOrderInfo>();
        /// <summary>
        /// Matched against the scanned text by the text form of each SequenceNumber.
        /// </summary>
        public List<AssemblySequence> Assemblies = new List<AssemblySequence>();
        /// <summary>
        /// Keyed by the report's ID text; GetSchedulerActiveReportsForScanPrintLabel runs each ID
        /// through int.Parse, so a seeded ID must be a whole number.
        /// </summary>
        public Dictionary<string, SchedulerActiveReport> Reports = new Dictionary<string, SchedulerActiveReport>();

        public override void SavePreferencesScanning(ScanPreferencesList Preferences)
        {
            SavedPreferences[Preferences.ScanPreferencesEnum] = Preferences;
        }

        public override List<NameInt> GetAllBranchesForLocationType(LocationType Type)
        {
            // Index 0 is "Dock" with ID 2, the LocationID the sub-location test gives "Bay 7", so
            // selecting index 0 makes code "07" valid.
            return new List<NameInt> { new NameInt { ID = 2, Name = "Dock" }, new NameInt { ID = 3, Name = "East" } };
        }

        public override WorkOrderInfoList ScanWorkOrderAsComplete(Guid UserID, Guid MachineID, string WorkOrderNumber, string Location, string SubLocation,
            bool UpdateChildAssemblies, int Status, int SectionsComplete, Guid? QuoteID, int? UpdateQuantity, bool UpdateStatus, bool FromShipping,
            bool FromQueue, string ShipmentNumber, string AssemblyInstanceNumber, string PartSequenceNumber, bool Report, bool FromWorkOrderManager = false)
        {
            // With WorkOrderNumber "1001 %of%", location "Dock", sub location "Bay 7" and quantity
            // 3 this logs "complete 1001 %of% at Dock/Bay 7 x3". A null work order number logs
            // "quote " plus the QuoteID instead, and empty locations leave " at /".
            Writes.Add("complete " + (WorkOrderNumber ?? "quote " + QuoteID) + " at " + Location + "/" + SubLocation + (UpdateQuantity.HasValue ? " x" + UpdateQuantity : string.Empty));
            WorkOrderInfoList found = new WorkOrderInfoList();
            // Removing "%of%" turns "1001 %of%" into "1001 ", and the trailing space keeps "10010
            // 1 of 1" from matching.
            found.AddRange(WorkOrders.Where(w => w.WorkOrderNumber.StartsWith(WorkOrderNumber.Replace("%of%", string.Empty))));
            return found;
        }

        /// <summary>
        /// Quote number to QuoteID; GetQuoteInfoByQuoteNumber only finds numbers added here.
        /// </summary>
        public Dictionary<string, Guid> Quotes = new Dictionary<string, Guid>();

        public override DataSet GetQuoteInfoByQuoteNumber(string QuoteNumber, bool WithLineItems)
        {
            DataSet quote = new DataSet();
            DataTable rows = quote.Tables.Add("Quote");
            rows.Columns.Add("QuoteID");
            rows.Columns.Add("QuoteNumber");
            rows.Columns.Add("ClientName");
            // An unknown number leaves the "Quote" table with its three columns and no rows, which
            // the sales order test expects to end as "was not found" with nothing written.
            if (Quotes.ContainsKey(QuoteNumber))
                rows.Rows.Add(Quotes[QuoteNumber].ToString(), QuoteNumber, "Harbor Homes");
            return quote;
        }

        public override string GetImageForWorkOrder(Guid LineItemID, int Width, int Height)
        {
            return string.Empty;
        }

        public override int GetNextSequenceNumber(string Name)
        {
            // Fixed at 41, which becomes the assembly scan's session number, so the assembly test
            // expects "session 41" in every assembly and clear line.
            return 41;
        }

        public override AssemblySequenceList ScanAssemblyInSchedule(int LockID, Guid UserID, Guid MachineID, int ScheduleID, int Quantity, string SequenceNumber,
            string Location, string SubLocation, AssemblyStatus Status, ScanAssemblyInScheduleRecursionMode Mode, bool UpdateStatus, bool FromShipping, bool FromQueue,
            bool CompleteWorkOrder, string ShipmentNumber, bool Report)
        {
            // The call is logged before the lookup, so a number that finds nothing, such as "900",
            // still leaves a line.
            Writes.Add("assembly " + SequenceNumber + " in session " + LockID + ": " + Status + ", " + Mode);
            AssemblySequenceList found = new AssemblySequenceList();
            // The int SequenceNumber is compared as text, so 500 matches the scan "500" and not
            // "0500".
            found.AddRange(Assemblies.Where(a => a.SequenceNumber.ToString() == SequenceNumber));
            return found;
        }

        public override void ClearScanSessionForAssemblyInSchedule(int LockID, Guid UserID, Guid MachineID)
        {
            // The assembly test expects this line last, after the form is closed.
            Writes.Add("clear session " + LockID);
        }

        public override MasterScheduleList GetAllMasterSchedules(clsUser User)
        {
            MasterScheduleList schedules = new MasterScheduleList();
            schedules.AddRange(GetMasterSchedules());
            return schedules;
        }

        public override DataTable GetSchedulerActiveReportsForScanPrintLabel()
        {
            DataTable reports = new DataTable();
            reports.Columns.Add("ReportID", typeof(int));
            reports.Columns.Add("Name");
            reports.Columns.Add("ReportType", typeof(int));
            foreach (SchedulerActiveReport report in Reports.Values)
                reports.Rows.Add(int.Parse(report.ID), report.Name, (int)report.ReportType);
            return reports;
        }

        public override SchedulerActiveReport GetSchedulerActiveReport(string ReportID, bool WithDefinition)
        {
            // The Dictionary indexer throws KeyNotFoundException for an ID that was never added to
            // Reports.
            return Reports[ReportID];
        }

        public override void GetWOViewItems(IView View, string WorkOrderNumber)
        {
            DataTable rows = Table("WorkOrderNumber");
            // Same prefix rule as ScanWorkOrderAsComplete, so "5555 %of%" adds no rows and the
            // label screen reports that nothing was found.
            foreach (WorkOrderInfo order in WorkOrders.Where(w => w.WorkOrderNumber.StartsWith(WorkOrderNumber.Replace("%of%", string.Empty))))
                rows.Rows.Add(order.WorkOrderNumber);
            // Each row becomes a WorkOrderViewTag that carries only the work order number.
            FillViewItems(View, rows, row => new WorkOrderViewTag { WorkOrderNumber = row["WorkOrderNumber"].ToString() });
        }

        public override Guid GetLineItemIDByWorkOrderNumber(string WorkOrderNumber)
        {
            // The input is trimmed and then has to match exactly; with no match the result is
            // Guid.Empty.
            WorkOrderInfo order = WorkOrders.FirstOrDefault(w => w.WorkOrderNumber == WorkOrderNumber.Trim());
            return order == null ? Guid.Empty : order.LineItemID;
        }

        public override WorkOrderList GetWorkOrder(Guid LineItemID, bool WithBOM, bool WithRoutings)
        {
            WorkOrderList orders = new WorkOrderList();
            orders.AddRange(WorkOrders.Where(w => w.LineItemID == LineItemID));
            return orders;
        }
    }

    /// <summary>Bar Coding's work order status and label scans (FormUpdateWorkOrderStatusRevised and FormScanLabelReportRevised).</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// Two splits of 1001 share SO-5, and 1002 is canceled. Scanning "1001" completes both
        /// splits through one logged call. "1002" is still logged before the screen refuses it.
        /// "10x1" is refused before any call, which leaves exactly two writes.
        /// </summary>
        [Fact]
        public void AScannedWorkOrderIsCompletedWithItsSplitsAndACanceledOrMalformedOneIsRefused()
        {
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1001 1 of 2", SalesOrderNumber = "SO-5" });
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1001 2 of 2", SalesOrderNumber = "SO-5" });
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1002 1 of 1", CurrentScheduledStatus = ScheduledStatus.Canceled });

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Assert.Equal("Scan Work Order as Complete - ProductionComplete", scan.Text);
                Scan(scan, "1001");
                Assert.Equal("Work Order #1001 1 of 2 - 1001 2 of 2 updated to ProductionComplete", Find<Label>(scan, "lblScanStatus").Text);
                Assert.StartsWith("Work Order #1001 1 of 2\r\nSales Order #SO-5", Find<Label>(scan, "lblWorkOrderDetails").Text);

                Scan(scan, "1002");
                Assert.Equal("Work Order #1002 has been canceled, please see the Scheduling Department", Find<Label>(scan, "lblScanStatus").Text);
                Scan(scan, "10x1");
                Assert.Equal("Invalid input: 10x1", Find<Label>(scan, "lblScanStatus").Text);
                Assert.Equal(new[] { "complete 1001 %of% at /", "complete 1002 %of% at /" }, m_oData.Writes);
            }
        }

        /// <summary>
        /// optSalesOrder switches the lookup to the quote number. 5119 is not in Quotes, so nothing
        /// is written. 5120 completes by its QuoteID with no work order number, which logs
        /// "complete quote &lt;id&gt; at /".
        /// </summary>
        [Fact]
        public void AScannedSalesOrderCompletesItsWorkOrdersByItsQuoteAndAnUnknownOneIsRefused()
        {
            Guid quote = Guid.NewGuid();
            m_oData.Quotes.Add("5120", quote);

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Find<RadioButton>(scan, "optSalesOrder").Checked = true;
                Scan(scan, "5119");
                Assert.Equal("Sales order # 5119 was not found", Find<Label>(scan, "lblScanStatus").Text);
                Assert.Empty(m_oData.Writes);

                Scan(scan, "5120");
                Assert.Equal("Non-manufactured work orders for sales order # 5120 have been updated to ProductionComplete", Find<Label>(scan, "lblScanStatus").Text);
                Assert.Equal("Sales Order #5120\r\nHarbor Homes", Find<Label>(scan, "lblSalesOrderDetails").Text);
                Assert.Equal(new[] { "complete quote " + quote + " at /" }, m_oData.Writes);
            }
        }

        /// <summary>
        /// The "|SL07" suffix carries a sub location code, which is refused while no location is
        /// selected. After "Dock" (ID 2) is picked, "SL09" has no match, and "sl07" in lower case
        /// is accepted. The second opening of the screen shows that the location and its sub
        /// locations are kept only after that success.
        /// </summary>
        [Fact]
        public void ASubLocationScannedWithTheWorkOrderNeedsALocationWithThatCodeAndTheLocationIsKeptForTheNextScanOnlyOnceAScanSucceeds()
        {
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1001 1 of 1" });
            m_oData.SubLocations.Add(new SubLocation { ID = 70, LocationID = 2, Code = "07", Name = "Bay 7" });

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Scan(scan, "1001|SL07");
                Assert.Equal("Specifying a sub location requires a location to be selected.", Find<Label>(scan, "lblScanStatus").Text);
                Find<ComboBox>(scan, "cboLocation").SelectedIndex = 0;
                Scan(scan, "1001|SL09");
                Assert.Equal("Invalid sub location specified for the current location.", Find<Label>(scan, "lblScanStatus").Text);
                Assert.Empty(m_oData.SavedPreferences);

                Scan(scan, "1001|sl07");
                Assert.Equal(new[] { "complete 1001 %of% at Dock/Bay 7" }, m_oData.Writes);
            }
            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Assert.Equal("Dock", Find<ComboBox>(scan, "cboLocation").Text);
                Assert.Equal(new[] { "", "Bay 7" }, Find<ComboBox>(scan, "cboSubLocation").Items.Cast<object>().Select(s => s.ToString()));
            }
        }

        /// <summary>
        /// "two" is refused without a write. "3" passes the quantity through, so the logged line
        /// ends in " x3".
        /// </summary>
        [Fact]
        public void APartialLineItemQuantityCompletesThatManyOfTheBaseWorkOrderAndOneNotANumberIsRefused()
        {
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1001 1 of 4" });

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Find<CheckBox>(scan, "chkPartialLineItemQuantity").Checked = true;
                Find<TextBox>(scan, "txtPartialLineItemQuantity").Text = "two";
                Scan(scan, "1001");
                Assert.Equal("The partial line item quantity must be a valid, non-decimal number.", Find<Label>(scan, "lblScanStatus").Text);

                Find<TextBox>(scan, "txtPartialLineItemQuantity").Text = "3";
                Scan(scan, "1001");
                Assert.Equal(new[] { "complete 1001 %of% at / x3" }, m_oData.Writes);
            }
        }

        /// <summary>
        /// In assembly mode "A500" is refused before any call. "900" and "500" are both looked up
        /// in session 41, and closing the form logs "clear session 41".
        /// </summary>
        [Fact]
        public void AnAssemblyScanOpensOneScanSessionThatClosingTheScanReleasesAndRefusesANumberItDoesNotFind()
        {
            m_oData.Assemblies.Add(new AssemblySequence { SequenceNumber = 500, AssemblyName = "Sash", WorkOrderNumber = "1001 1 of 1" });

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Work Order as Complete"))
            {
                Find<RadioButton>(scan, "optAssembly").Checked = true;
                Scan(scan, "A500");
                Assert.Equal("Invalid input: A500", Find<Label>(scan, "lblScanStatus").Text);
                Scan(scan, "900");
                Assert.Equal("Assembly Sequence #900 is not found or is already completed", Find<Label>(scan, "lblScanStatus").Text);
                Scan(scan, "500");
                Assert.Equal("Assm Seq #500 found.", Find<Label>(scan, "lblScanStatus").Text);
                Assert.StartsWith("Assembly Sequence #500\r\nSash", Find<Label>(scan, "lblAssemblyDetails").Text);
                scan.Close();
            }
            Assert.Equal(new[] { "assembly 900 in session 41: Complete, BottomUpWithSchedulerCheck", "assembly 500 in session 41: Complete, BottomUpWithSchedulerCheck",
                "clear session 41" }, m_oData.Writes);
        }

        /// <summary>
        /// GenerateDataSourceOnly with ReportDataSourcePath set to a folder under the test's folder
        /// makes a found work order produce an XML file there. The unknown "5555" leaves the folder
        /// empty, and its message shows the " %of%" the screen appended.
        /// </summary>
        [Fact]
        public void AWorkOrderScannedForALabelWritesItsLabelDataForADataSourceReportAndShowsItAndAnUnknownOneIsRefused()
        {
            string dataSources = Path.Combine(m_sFolder, "data");
            Directory.CreateDirectory(dataSources);
            m_oData.SchedulerConfiguration.ReportDataSourcePath = dataSources;
            m_oData.WorkOrders.Add(new WorkOrderInfo { WorkOrderNumber = "1001 1 of 1", SalesOrderNumber = "SO-5", LineItemID = Guid.NewGuid() });
            m_oData.Reports.Add("4", new SchedulerActiveReport { ID = "4", Name = "Unit label", ReportType = SchedulerActiveReportTypes.Labels, PrinterName = "Zebra", GenerateDataSourceOnly = true });

            using (Form scan = (Form)m_oWindow.OpenScreen("Bar Coding/Scan Print Label"))
            {
                Assert.Equal("Unit label", Find<ComboBox>(scan, "cbxReport").Text);
                Scan(scan, "5555");
                Assert.Equal("No work orders were found for input '5555 %of%'.", Find<Label>(scan, "lblScanStatus").Text);
                Assert.Empty(Directory.GetFiles(dataSources));

                Scan(scan, "1001");
                // Single() fails the test unless exactly one file matches the report name followed
                // by an underscore.
                string label = File.ReadAllText(Directory.GetFiles(dataSources, "Unit label_*.xml").Single());
                Assert.Contains("1001 1 of 1", label);
                Assert.StartsWith("Work Order #1001 1 of 1\r\nSales Order #SO-5", Find<Label>(scan, "lblWorkOrderDetails").Text);
            }
        }
    }
}
