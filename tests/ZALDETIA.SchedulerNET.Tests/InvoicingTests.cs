/*
 * Drives the invoicing dialogs and controls the way a user would, reaching their private controls
 * and handlers through reflection, and checks what they show or leave on the data. Field reads a
 * private control by name. Line builds a sample order line with work orders. Accept takes that
 * line through the change-quantity dialog and returns each work order's invoiced flag. The
 * InvoiceDetails tests build a RecordingDataAccess from a configuration attribute string and
 * attach an Invoice, then call Initialize and RefreshControl before reading text boxes. The fax
 * tests feed InvoiceReportingLogic a data file and capture either the message it shows or the fax
 * queued on a stub server.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Invoicing;
using Xunit;
using ZALDETIA.SchedulerNET.Invoicing;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InvoicingTests
    {
        /// <summary>
        /// Reads a private instance field by its exact name and casts it to T. If no field has that
        /// name, GetField returns null and GetValue throws NullReferenceException, so a renamed
        /// control fails the test here rather than at an assertion; a control of another type fails
        /// the cast.
        /// </summary>
        private static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>
        /// Builds a line with master number 2 and line number 1, twelve units all shipped, with the
        /// given amount already invoiced. Each completed value becomes a Completed work order in
        /// argument order, and one NotCompleted work order of 4 is appended after them. A line
        /// built from 5 and 3 therefore holds work orders 5, 3 and 4, and Accept returns three
        /// flags.
        /// </summary>
        private static LIOrder Line(ConfiguratorTypes type, double invoiced, params double[] completed)
        {
            LIOrder line = new LIOrder { LineItemMasterNumber = 2, LineNumber = 1, ConfiguratorType = type, Quantity = 12, QuantityShipped = 12, CurrentQuantityInvoiced = invoiced };
            foreach (double quantity in completed)
                line.WorkOrders.Add(new WorkOrderInfoForInvoicing { WorkOrderQuantity = quantity, Status = WorkOrderInfoEnum.Completed });
            // The unfinished work order comes last so that every expected flag list can end in
            // false, showing it is never marked invoiced whatever quantity is chosen.
            line.WorkOrders.Add(new WorkOrderInfoForInvoicing { WorkOrderQuantity = 4, Status = WorkOrderInfoEnum.NotCompleted });
            return line;
        }

        /// <summary>
        /// Opens the change-quantity dialog on the line, selects the chosen quantity and invokes
        /// the private accept handler, which must leave DialogResult.OK. The dialog is disposed
        /// before the work orders are read, so the flags returned are what it left on the line, in
        /// work-order order.
        /// </summary>
        private static List<bool> Accept(LIOrder line, double chosen)
        {
            using (formChangeInvoiceQuantity form = new formChangeInvoiceQuantity(line))
            {
                form.Initialize(null, null, false);
                // The combo's items are boxed doubles, so chosen must be passed as a double such
                // as 5.0 for the selection to match one of them.
                Field<ComboBox>(form, "cbCurrentQuantityInvoiced").SelectedItem = chosen;
                // A private handler is found by name and invoked with the form as sender; an
                // exception inside it surfaces wrapped in TargetInvocationException.
                form.GetType().GetMethod("bAccept_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { form, EventArgs.Empty });
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
            // ConvertAll copies each Invoiced flag into a new list, so later changes to the line
            // do not alter the result.
            return line.WorkOrders.ConvertAll(w => w.Invoiced);
        }

        [Fact]
        public void ChoosingAQuantityInvoicesTheCompletedWorkOrdersInOrderUntilItIsUsedUp()
        {
            // With 8 already invoiced and completed work orders of 5 and 3, the choices are the
            // running totals 0, 5 and 5+3=8, and the current 8 is preselected. Choosing 5 uses up
            // the first work order exactly, so only it is flagged and the line's invoiced quantity
            // drops to 5.
            LIOrder line = Line(ConfiguratorTypes.WindowAndDoor, 8, 5, 3);
            using (formChangeInvoiceQuantity form = new formChangeInvoiceQuantity(line))
            {
                ComboBox choices = Field<ComboBox>(form, "cbCurrentQuantityInvoiced");
                // Compared as boxed objects, so the expected values must be doubles (0.0, not 0).
                Assert.Equal(new object[] { 0.0, 5.0, 8.0 }, choices.Items.Cast<object>().ToArray());
                Assert.Equal(8.0, choices.SelectedItem);
            }
            Assert.Equal(new List<bool> { true, false, false }, Accept(line, 5.0));
            Assert.Equal(5, line.CurrentQuantityInvoiced);
            // Two equal work orders of 2.5 with 2.5 chosen: the first uses the amount up, so the
            // second is left unflagged even though it is the same size.
            Assert.Equal(new List<bool> { true, false, false }, Accept(Line(ConfiguratorTypes.WindowAndDoor, 0, 2.5, 2.5), 2.5));
        }

        [Fact]
        public void AConfigurableWorkInProcessLineInvoicesOnlyTheWorkOrderOfTheChosenQuantity()
        {
            // For a Configurable_WIP line the choices also hold each completed work order's own
            // quantity, so 3 and 5 join 0 and 8, in ascending order. Choosing 3 flags only the
            // work order of exactly 3, which is the second one, where running totals would have
            // picked the first.
            LIOrder line = Line(ConfiguratorTypes.Configurable_WIP, 0, 5, 3);
            using (formChangeInvoiceQuantity form = new formChangeInvoiceQuantity(line))
            {
                ComboBox choices = Field<ComboBox>(form, "cbCurrentQuantityInvoiced");
                Assert.Equal(new object[] { 0.0, 3.0, 5.0, 8.0 }, choices.Items.Cast<object>().ToArray());
            }
            Assert.Equal(new List<bool> { false, true, false }, Accept(line, 3.0));
        }

        [Fact]
        public void ANewInvoiceTakesTheOrdersRemainingDiscountOffAndTaxesItsTaxableLinesAfterTheDiscountAlsoOnceItsSetupChargesAreConfirmed()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-7" };
            // The lines' dealer rate (8%) is the invoice's: it taxes the 100.00 taxable less the 15.00 of the order's 20.00 discount still to bill.
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID, TotalDealerDiscount = 20m, TotalInvoicedDiscount = 5m };
            // The first line is two units at 50.00 and taxable; the second is one unit at 30.00
            // and dealer tax exempt, so the subtotal is 100+30=130 while only 100 is taxable.
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 2, DealerPrice = 50, Tax3 = 8 });
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 2, Quantity = 1, QuantityShipped = 1, DealerPrice = 30, Tax3 = 8, DealerTaxExempt = true });

            using (InvoiceDetails details = new InvoiceDetails())
            {
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);

                // The subtotal shows as plain "130". The discount is 20-5=15, tax is 8% of
                // 100-15=85, which is 6.80, and the total due is 130-15+6.8=121.80.
                Assert.Equal("130", Field<TextBox>(details, "txtSubTotal").Text);
                // ToString("N") uses the current culture, as the control does, so the expected
                // text matches whatever the test machine's separators are.
                Assert.Equal(15.ToString("N"), Field<TextBox>(details, "txtDiscount").Text);
                Assert.Equal(6.8.ToString("N"), Field<TextBox>(details, "txtSalesTax1").Text);
                Assert.Equal(121.8.ToString("N"), Field<TextBox>(details, "txtTotalDue").Text);

                // Confirming the setup charges unchanged recalculates the same taxes.
                MessageBoxCloser.Answer(() => details.GetType().GetMethod("btnSetupCharges_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, new object[] { details, EventArgs.Empty }),
                    dialog => DialogResult.OK);
                // The same 6.80 and 121.80 after confirming show that the recalculation reaches
                // the figures of the first load.
                Assert.Equal(6.8.ToString("N"), Field<TextBox>(details, "txtSalesTax1").Text);
                Assert.Equal(121.8.ToString("N"), Field<TextBox>(details, "txtTotalDue").Text);
            }
        }

        [Fact]
        public void LinesWhoseSecondTaxRatesDifferAreTaxedLineByLineWhicheverComesFirst()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-8" };
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID };
            // Both lines share 8% as the first rate but differ on the second, 0% against 5%. That
            // difference makes the second tax line by line.
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 2, DealerPrice = 50, Tax3 = 8, Tax4 = 0 });
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 2, Quantity = 1, QuantityShipped = 1, DealerPrice = 30, Tax3 = 8, Tax4 = 5 });

            using (InvoiceDetails details = new InvoiceDetails())
            {
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);

                // 5% of the second line's 30.00 only; the first line's second tax is 0%.
                Assert.Equal(1.5.ToString("N"), Field<TextBox>(details, "txtSalesTax2").Text);
                // When the second rates differ, the label shows this marker in place of a single
                // percentage.
                Assert.Equal("(VARIES)", Field<Label>(details, "lblSalesTax2").Text);
            }
        }

        [Fact]
        public void EditingALinesQuantityKeepsTheExtraChargesInCents()
        {
            // The configuration names an extra-charges header, and the line carries 2.6 of extra
            // charges per unit over 3 units.
            RecordingDataAccess data = RecordingDataAccess.Configured("InvoiceExtraChargesHeader=\"Fuel\"");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-9" };
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID };
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 3, QuantityShipped = 3, DealerPrice = 50, ExtraCharges = 2.6 });

            using (Form form = new Form())
            using (InvoiceDetails details = new InvoiceDetails())
            {
                // The control sits on a shown form so that its controls have window handles before
                // an item is focused and the edit dialog opens.
                form.Controls.Add(details);
                form.Show();
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);
                TextBox extra = Field<TextBox>(details, "txtExtraCharges");
                // 3 units at 2.60 show as 7.80, the figure that must survive the edit unchanged.
                Assert.Equal(7.8.ToString("N"), extra.Text);

                ListView lines = Field<ListView>(details, "lvLineItems");
                // Focusing the first item picks the line the quantity edit acts on.
                lines.FocusedItem = lines.Items[0];
                // The callback gets the quantity dialog that opens and accepts it without changing
                // the selection, so the quantity stays as it was and the extra charges should too.
                MessageBoxCloser.Answer(() => details.GetType().GetMethod("EditCurrentInvoicedQuantity", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, null), dialog =>
                {
                    dialog.GetType().GetMethod("bAccept_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
                    return DialogResult.OK;
                });
                // The same 7.80 after accepting shows that recalculating the line kept the extra
                // charges to the cent.
                Assert.Equal(7.8.ToString("N"), extra.Text);
            }
        }

        [Fact]
        public void ALineEditedToPartOfItsQuantityShowsTheExtendedPriceOfThatPartAsTheListDoes()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-13" };
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID };
            // Twelve units with work orders 5, 3 and the unfinished 4, priced at 10.00 each.
            LIOrder line = Line(ConfiguratorTypes.WindowAndDoor, 0, 5, 3);
            line.DealerPrice = 10;
            data.Invoice.LineItems.Add(line);

            using (Form form = new Form())
            using (InvoiceDetails details = new InvoiceDetails())
            {
                form.Controls.Add(details);
                form.Show();
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);
                ListView lines = Field<ListView>(details, "lvLineItems");
                // SubItems[8] holds the extended price: 12 units at 10.00 give 120.00 before the
                // edit.
                Assert.Equal(120.ToString("N"), lines.Items[0].SubItems[8].Text);

                lines.FocusedItem = lines.Items[0];
                MessageBoxCloser.Answer(() => details.GetType().GetMethod("EditCurrentInvoicedQuantity", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, null), dialog =>
                {
                    Field<ComboBox>(dialog, "cbCurrentQuantityInvoiced").SelectedItem = 5.0;
                    dialog.GetType().GetMethod("bAccept_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
                    return DialogResult.OK;
                });
                // After 5 of the 12 units are chosen, the column shows 5 × 10.00 = 50.00, the part
                // actually invoiced.
                Assert.Equal(50.ToString("N"), lines.Items[0].SubItems[8].Text);
            }
        }

        [Fact]
        public void ACreditMemoSomeoneElseChangedMeanwhileIsReloadedAndNotSummarized()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid() };
            data.Invoice.CreditMemos.Add(new CreditMemoItem { CreditMemoID = 4, Description = "Damaged sash", Amount = 25.5 });
            // Any save through this data access is answered as a concurrency conflict.
            data.SaveAnswer = BaseDataAccess.SaveInvoiceResult.CONCURRENCY_ERROR;

            using (Form form = new Form())
            using (CreditInvoiceDetails details = new CreditInvoiceDetails())
            {
                form.Controls.Add(details);
                form.Show();
                details.Initialize(null, data, data.SchedulerConfiguration, null);
                details.RefreshControl(new ClientInfo { ClientID = Guid.NewGuid() }, "SO-7", SearchClientFilterType._noSearch);
                // The stored credit memo is selected and added to the invoice, and a number is
                // filled in so that the save gets as far as the data access.
                Field<ListView>(details, "lvAvailableCredits").Items[0].Selected = true;
                details.GetType().GetMethod("btnAddToInvoice_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, new object[] { details, EventArgs.Empty });
                Field<TextBox>(details, "txbInvoiceNumber").Text = "CM-1";

                // Run returns the text of the message box the save shows.
                string said = MessageBoxCloser.Run(() => details.GetType().GetMethod("SaveInvoice", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, null));

                Assert.Equal("Someone else has updated the invoice. Data will be refreshed.", said);
                // An empty Writes list shows that, after the conflict answer, nothing was written
                // for the credit memo.
                Assert.Empty(data.Writes);
            }
        }

        [Fact]
        public void TheLastInvoiceTaxesOnlyTheTaxableSetupChargesItBills()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-10" };
            // The invoice bills the whole order: its line and a 100.00 setup charge that is not taxable.
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID, TotalSetupCharges = 100 };
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 2, DealerPrice = 50, Tax3 = 8 });
            // The charge is applied to the invoice, but DealerTaxable is None, so its 8% rate goes
            // unused. Tax is 8% of the line's 2 × 50 = 100, which is 8.00, not 8% of the 200 that
            // includes the charge.
            data.Invoice.SetupCharges.Add(new TormeVex.SetupCharge { SetupChargeID = Guid.NewGuid(), AppliedToInvoice = true, Quantity = 1, DealerPrice = 100, Tax3 = 8, DealerTaxable = TaxCalculationTypes.None });

            using (InvoiceDetails details = new InvoiceDetails())
            {
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);

                Assert.Equal(100.ToString("N"), Field<TextBox>(details, "txtSetupCharges").Text);
                Assert.Equal(8.ToString("N"), Field<TextBox>(details, "txtSalesTax1").Text);
            }
        }

        [Fact]
        public void APartialInvoiceAtCustomerPricesTakesItsShareOfTheCustomerDiscount()
        {
            // Both settings are on: lines are billed at customer prices, and a new invoice is
            // calculated in proportion to what has shipped.
            RecordingDataAccess data = RecordingDataAccess.Configured("UseCustomerPriceForInvoicing=\"true\" AllowNewInvoiceCalculatedProportionally=\"true\"");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-11" };
            // One of the two units has shipped: the invoice bills half the order and half its 20.00 discount.
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID, TotalCustomerDiscount = 20m };
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 1, CustomerPrice = 50 });

            using (InvoiceDetails details = new InvoiceDetails())
            {
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);

                // One of two units at 50.00 bills 50.00 and takes half the 20.00 customer
                // discount, 10.00. With no tax rates set, the total due is 50-10=40.
                Assert.Equal(10.ToString("N"), Field<TextBox>(details, "txtDiscount").Text);
                Assert.Equal(40.ToString("N"), Field<TextBox>(details, "txtTotalDue").Text);
            }
        }

        [Fact]
        public void ConfirmingTheSetupChargesBillsEachChargeByItsQuantity()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-12" };
            data.Invoice = new Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID, TotalSetupCharges = 100 };
            data.Invoice.LineItems.Add(new LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 1, QuantityShipped = 1, DealerPrice = 50 });
            // A charge of quantity 2 at 50.00 comes to 2 × 50 = 100, matching TotalSetupCharges.
            data.Invoice.SetupCharges.Add(new TormeVex.SetupCharge { SetupChargeID = Guid.NewGuid(), AppliedToInvoice = true, Quantity = 2, DealerPrice = 50 });

            using (InvoiceDetails details = new InvoiceDetails())
            {
                details.Initialize(new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() },
                    data, data.SchedulerConfiguration, null);
                details.RefreshControl(order);
                Assert.Equal(100.ToString("N"), Field<TextBox>(details, "txtSetupCharges").Text);

                MessageBoxCloser.Answer(() => details.GetType().GetMethod("btnSetupCharges_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(details, new object[] { details, EventArgs.Empty }),
                    dialog => DialogResult.OK);
                // Still 100 after confirming, not the 50.00 unit price, shows the charge is
                // multiplied by its quantity.
                Assert.Equal(100.ToString("N"), Field<TextBox>(details, "txtSetupCharges").Text);
                // The sales order's setup charges show the same total.
                Assert.Equal(100.ToString("N"), Field<TextBox>(details, "txtSOSetupCharges").Text);
            }
        }

        [Fact]
        public void TheInvoiceSearchSendsThePrintedChoiceAndRefusesAShipDateRangeThatEndsBeforeItStarts()
        {
            using (InvoiceSearchControl search = new InvoiceSearchControl())
            {
                search.Initialize(null, null);
                List<RetrieveSalesOrderType> searches = new List<RetrieveSalesOrderType>();
                string[] fields = null;
                // Records the retrieve type and the fields of each search raised, so a refused
                // search leaves both the count and the last fields unchanged.
                search.searchEvent += (sender, type, searchFields, retrieve, start, end, billable, e) => { searches.Add(retrieve); fields = searchFields; };
                Field<CheckBox>(search, "chkAdvancedSearch").Checked = true;
                Field<TextBox>(search, "tbSONumber").Text = "SO-7";
                Field<RadioButton>(search, "rbHaveInvoiceYes").Checked = true;
                Field<RadioButton>(search, "rbPrintedInvoiceYes").Checked = true;
                search.DoSearch();
                Assert.Equal(new List<RetrieveSalesOrderType> { RetrieveSalesOrderType.PrintedInvoicesOnly }, searches);
                // Only the sales order number was typed; the other five search fields arrive as
                // empty strings, not null.
                Assert.Equal(new[] { "SO-7", "", "", "", "", "" }, fields);

                Field<CheckBox>(search, "chkShipDateSearch").Checked = true;
                Field<DateTimePicker>(search, "dtpStartRange").Value = new DateTime(2026, 3, 2);
                // The end of the range is set one day before its start.
                Field<DateTimePicker>(search, "dtpEndRange").Value = new DateTime(2026, 3, 1);
                string said = MessageBoxCloser.Run(search.DoSearch);
                Assert.Contains("end date that comes after the start date", said);
                // Still one entry: the refused search raised no event.
                Assert.Single(searches);
            }
        }

        [Fact]
        public void FaxingAnInvoiceReportThatOutrunsTheActiveReportsTimeout_SaysSoAndQueuesNoFax()
        {
            // The data comes through a pipe whose writer is 1.5 s late, past the 300 ms configured;
            // no fax server is given, so a fax queued anyway would throw.
            RecordingDataAccess data = RecordingDataAccess.Configured("ActiveReportsTimeout=\"300\"");
            // A new Guid as the file name keeps parallel or repeated runs from meeting on the same
            // pipe.
            string pipe = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString());
            // mkfifo makes a named pipe; opening it blocks until the other end is opened too,
            // which is what lets the writer's delay hold the report back.
            System.Diagnostics.Process.Start("mkfifo", pipe).WaitForExit();
            // The writer is another process: Mono checks file sharing within a process once both ends' opens
            // of the pipe return, so an in-process writer now and then lost that check to the reader.
            System.Diagnostics.Process writer = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("sh", "-c 'sleep 1.5; cat > \"$0\"' " + pipe) { UseShellExecute = false, RedirectStandardInput = true });
            writer.StandardInput.Write("<Invoice>1001</Invoice>");
            // Closing standard input gives cat the end of its input, so the pipe closes after the
            // XML instead of staying open.
            writer.StandardInput.Close();
            InvoiceReportingLogic logic = new InvoiceReportingLogic(new System.Collections.ArrayList(), false, data.SchedulerConfiguration, null,
                new ZALDETIA.ApplicationObject.clsApplicationObject { User = new ZALDETIA.User.clsUser() }, null, data);
            logic.AddDataSourcePath(pipe);
            // The delivery method is chosen by the Fax value cast to int.
            logic.UpdateInvoiceInfo(Guid.NewGuid(), "1001", (int)FaxEmailMethods.Fax);
            SchedulerActiveReport report = new SchedulerActiveReport { Name = "Invoice" };
            report.SetDefinition("<Report><Section><TextBox DataField=\"/Invoice\" /></Section></Report>", ActiveReportLayoutType.ActiveReportsTwo, null);

            // Answer returns the text of each message box shown, each answered with OK.
            List<string> said = MessageBoxCloser.Answer(() => logic.FaxReportsWithoutCreatingData(new System.Collections.ArrayList { report }), dialog => DialogResult.OK);

            // cat can only finish once a reader has opened the pipe, so the writer exiting within
            // 10 s shows the pipe was opened and not left blocked. The process is also gone before
            // the file is deleted.
            Assert.True(writer.WaitForExit(10000));
            // Exactly one message is shown, and it names the configured 300 ms.
            Assert.Contains("300 ms", Assert.Single(said));
            System.IO.File.Delete(pipe);
        }

        /// <summary>The server: keeps the faxes queued.</summary>
        private class FaxServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public List<FaxQueueData> Queued = new List<FaxQueueData>();

            /// <summary>
            /// Appends instead of sending, so the test can read back the fax that was queued.
            /// </summary>
            public override void SaveFaxQueueData(FaxQueueData data)
            {
                Queued.Add(data);
            }
        }

        private class InvoiceReports : RecordingDataAccess
        {
            public System.Collections.ArrayList Reports = new System.Collections.ArrayList();

            /// <summary>
            /// Returns the same list whatever report type is asked for, so the subreport the test
            /// adds is what the report logic sees.
            /// </summary>
            public override System.Collections.ArrayList GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes Type)
            {
                return Reports;
            }
        }

        [Fact]
        public void AFaxedInvoiceCarriesItsSubreportsLines()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            InvoiceReports data = new InvoiceReports();
            // This subclass takes its scheduler configuration from the separately configured
            // instance, so both share the same settings.
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            // The subreport takes each Line under Lines as a record and prints its Description in
            // the detail section.
            data.Reports.Add(new SchedulerActiveReport { Name = "Invoice Lines", RecordSetPattern = "/Invoice/Lines/Line",
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"Description\" /></Section></Report>" });
            FaxServer server = new FaxServer();
            // The stub server is reached through the application object, together with a user that
            // has an id.
            ZALDETIA.ApplicationObject.clsApplicationObject app = new ZALDETIA.ApplicationObject.clsApplicationObject { User = new ZALDETIA.User.clsUser { UserID = Guid.NewGuid() }, RemoteDataAccessSQL = server };
            string file = System.IO.Path.GetTempFileName();
            System.IO.File.WriteAllText(file, "<Invoice><Number>1001</Number><Lines><Line><Description>Bay window</Description></Line></Lines></Invoice>");
            // The temp file is removed even if the report logic throws.
            try
            {
                InvoiceReportingLogic logic = new InvoiceReportingLogic(new System.Collections.ArrayList(), false, config.SchedulerConfiguration, null, app, null, data);
                logic.UpdateInvoiceInfo(Guid.NewGuid(), "1001", (int)FaxEmailMethods.Fax);
                logic.AddDataSourcePath(file);
                // The main report prints Number from the /Invoice record and places, in its
                // footer, the subreport whose ReportName matches the name of the report in
                // Reports.
                logic.FaxReportsWithoutCreatingData(new System.Collections.ArrayList { new SchedulerActiveReport { Name = "Invoice", RecordSetPattern = "/Invoice",
                    Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"Number\" /></Section><Section Type=\"ReportFooter\"><SubReport Name=\"lines\" ReportName=\"Invoice Lines\" /></Section></Report>" } });
            }
            finally
            {
                System.IO.File.Delete(file);
            }

            // Code page 28591 is ISO-8859-1, one character per byte, so the PDF bytes turn into
            // searchable text. PDF writes literal strings in parentheses, so "(1001)" and "(Bay
            // window)" find the number and the subreport's line.
            string pdf = System.Text.Encoding.GetEncoding(28591).GetString(Assert.Single(server.Queued).FaxData);
            Assert.Contains("(1001)", pdf);
            Assert.Contains("(Bay window)", pdf);
        }

        /// <summary>The pay terms rows carry the table's columns (PayTermsID, PayTermsCode, Abbrev, DiscountPct), as 173 and 284/285 read them.</summary>
        private class PayTermsRows : RecordingDataAccess
        {
            /// <summary>
            /// Created once per test run, so each run's rows carry a fresh id.
            /// </summary>
            public static readonly Guid Net30 = Guid.NewGuid();

            /// <summary>
            /// Returns the same one-row table of pay terms whatever procedure or parameters are
            /// asked for.
            /// </summary>
            protected override System.Data.DataTable Query(string procedure, params object[] parameters)
            {
                System.Data.DataTable terms = new System.Data.DataTable();
                foreach (string column in new[] { "PayTermsID", "PayTermsCode", "Terms", "Abbrev", "DiscountPct", "DiscountDay", "InvoiceDay", "Notes" })
                    terms.Columns.Add(column, column == "PayTermsID" ? typeof(Guid) : typeof(object));
                // The values follow the column order above: id, code, terms text, abbreviation,
                // discount percent, discount day, invoice day and notes.
                terms.Rows.Add(Net30, "NET30", "Net 30 days", "N30", 2.0, 10, 30, "");
                return terms;
            }
        }

        [Fact]
        public void ChangePayTermsKeepsTheInvoicesTermsOnOK()
        {
            using (formChangePayTerms form = new formChangePayTerms())
            {
                form.Initialize(new PayTermsRows(), null, "NET30");
                // The NET30 row's DiscountPct of 2.0 shows as "2", without decimals.
                Assert.Equal("2", Field<Label>(form, "lblDiscountPercent").Text);
                // After OK, the form exposes the chosen row's code and its terms text.
                form.GetType().GetMethod("btnOK_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { form, EventArgs.Empty });
                Assert.Equal("NET30", form.PayTermsCode);
                Assert.Equal("Net 30 days", form.Terms);
            }
        }
    }
}
