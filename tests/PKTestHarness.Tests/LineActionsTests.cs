/*
 * Exercises the harness's menu actions on one configured line, built in the constructor by reusing
 * the brand setup of NewLineThroughTheConfiguratorTests through reflection. Each test reaches a
 * private menu item by field name, clicks it, and answers whatever window opens through
 * MessageBoxCloser. Click gathers what was shown. Lines and the totals container are read back
 * from private fields to check quote state, prices, drawings and exported files. Each test gets a
 * fresh harness and brand, because xUnit builds the class once per test and disposes it
 * afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    /// <summary>
    /// The harness's actions on the selected line: the configured part DH1 of the brand of
    /// NewLineThroughTheConfiguratorTests, made through the configurator of version 101.
    /// </summary>
    public class LineActionsTests : IDisposable
    {
        /// <summary>
        /// Static is included because LoadConfiguredPart, invoked in the constructor, is a static
        /// method.
        /// </summary>
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        /// <summary>
        /// Owns the client folder, brand databases and sign-in service the harness runs over; its
        /// Dispose removes them.
        /// </summary>
        private readonly NewLineThroughTheConfiguratorTests m_oBrand = new NewLineThroughTheConfiguratorTests();
        /// <summary>
        /// Internal so other test classes can drive the same harness.
        /// </summary>
        internal readonly FormNewTestHarness m_oForm;

        public LineActionsTests()
        {
            // HarnessOverVersion101 must run first: it builds the client folder and opens the form
            // with version 101 selected, and only then can LoadConfiguredPart add the DH1 line to
            // it.
            m_oForm = (FormNewTestHarness)typeof(NewLineThroughTheConfiguratorTests).GetMethod("HarnessOverVersion101", Private).Invoke(m_oBrand, new object[] { "Part#DH1" });
            typeof(NewLineThroughTheConfiguratorTests).GetMethod("LoadConfiguredPart", Private).Invoke(null, new object[] { m_oForm, "DH1" });
        }

        public void Dispose()
        {
            // The form is disposed before the brand, so it is closed before the brand's Dispose
            // deletes the database files and folders and stops the service.
            m_oForm.Dispose();
            m_oBrand.Dispose();
        }

        internal List<clsLineItemMaster> Lines()
        {
            // Reads the private oQuote field on each call, so the list reflects copies and deletes
            // made since the last call.
            return ((clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", Private).GetValue(m_oForm)).LineItemMasters.Cast<clsLineItemMaster>().ToList();
        }

        /// <summary>Clicks the item and returns what it showed: a message box's text, or the text of the view's first text box.</summary>
        internal List<string> Click(string item, DialogResult answer = DialogResult.OK)
        {
            // Menu items are private fields of the form, looked up by the name passed in.
            var menuItem = (ToolStripItem)typeof(FormNewTestHarness).GetField(item, Private).GetValue(m_oForm);
            var shown = new List<string>();
            List<string> said = MessageBoxCloser.Answer(() => menuItem.PerformClick(), f =>
            {
                // Find searches all child controls; FirstOrDefault adds null for a window without
                // richTextBox1, such as a plain message box.
                shown.Add(f.Controls.Find("richTextBox1", true).Select(c => c.Text).FirstOrDefault());
                return answer;
            });
            // Zip pairs the two lists by position, keeps the text box's content where there was
            // one and the returned text otherwise, and stops at the shorter list.
            return said.Zip(shown, (s, t) => t ?? s).ToList();
        }

        [Fact]
        public void CopyAddsTheConfiguratorsCopyOfTheLine()
        {
            // Copying opens no window, so nothing is returned.
            Assert.Empty(Click("CopyItemButton"));
            Assert.Equal(new[] { "Double Hung, White", "Double Hung, White" }, Lines().Select(l => l.LineItems[0].Description));
            // The copy is numbered after the original: 1, then 2.
            Assert.Equal(new[] { 1, 2 }, Lines().Select(l => l.Number));
        }

        [Fact]
        public void TheDealerTotalTakesTheQuotesDealerChargesOnce()
        {
            // A dealer charge of 5 on the line before it is copied, so both lines carry it.
            Lines()[0].LineItems[0].DealerMisc = 5;
            Click("CopyItemButton");
            var totals = (ZALDETIA.Controls.LineItemControl.LineItemMasterContainer)typeof(FormNewTestHarness).GetField("lineItemMasterContainer", Private).GetValue(m_oForm);
            // At least the 5 set above reaches the miscellaneous total.
            Assert.True(totals.TotalDealerMiscl >= 5);
            // The total must equal the subtotal plus each charge and tax once, compared to six
            // decimal places, so no charge is added twice.
            Assert.Equal(totals.SubTotalDealerPrice + totals.TotalDealerTax1 + totals.TotalDealerTax2 + totals.TotalDealerSH + totals.TotalDealerH + totals.TotalDealerMiscl, totals.TotalDealerPrice, 6);
        }

        [Fact]
        public void TheDealerSubtotalIsTheNewLinesDealerPriceTimesItsQuantity()
        {
            clsLineItem item = Lines()[0].LineItems[0];
            var totals = (ZALDETIA.Controls.LineItemControl.LineItemMasterContainer)typeof(FormNewTestHarness).GetField("lineItemMasterContainer", Private).GetValue(m_oForm);
            // A zero dealer price would let the next assertion pass as 0 = 0.
            Assert.NotEqual(0, item.DealerPrice);
            Assert.Equal(item.DealerPrice * item.Quantity, totals.SubTotalDealerPrice, 6);
        }

        [Fact]
        public void TheQuarterInchDrawingIsSavedAtAQuarterInchToTheFoot()
        {
            clsLineItemMaster line = Lines()[0];
            line.LineItems[0].SpecialOrderUnit = false;
            var drawing = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
            // One line from the origin to 900 by 1500, the drawing's units, which the saved
            // image's size is checked against.
            drawing.AddPrime(new ZALDETIA.Controls.RenderControl.Primes.DrawLine(0, 0, 900, 1500));
            line.SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new System.Collections.ArrayList { drawing });
            // A unique temporary name, so runs do not collide over the file.
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".bmp");
            var menuItem = (ToolStripItem)typeof(FormNewTestHarness).GetField("menuItem14Save", Private).GetValue(m_oForm);

            // The save dialog: its file name box, then Save.
            MessageBoxCloser.Answer(() => menuItem.PerformClick(), dialog =>
            {
                // Declared as null first so the lambda can call itself to walk every nested
                // control.
                Func<Control, IEnumerable<Control>> all = null;
                all = c => c.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(all(child)));
                // The file name box is the dialog's first drop-down combo box.
                all(dialog).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                ((Button)dialog.AcceptButton).PerformClick();
                return DialogResult.OK;
            });

            // The harness's back end measures in millimetres here: a unit 900 by 1500 mm (304.8 a foot) is 0.74 by 1.23 inches, 70.9 by 118.1 dots at 96 an inch.
            using (var image = System.Drawing.Image.FromFile(file))
                Assert.Equal(new[] { 71, 119 }, new[] { image.Width, image.Height });
            // Deleted only after the using block, because Image.FromFile keeps the file locked
            // until the image is disposed.
            System.IO.File.Delete(file);
        }

        [Fact]
        public void DXFExportWritesTheNewLinesDrawing()
        {
            // A unique temporary .dxf path, typed into the save dialog below.
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".dxf");
            var menuItem = (ToolStripItem)typeof(FormNewTestHarness).GetField("menuItemDXFExport", Private).GetValue(m_oForm);
            MessageBoxCloser.Answer(() => menuItem.PerformClick(), dialog =>
            {
                Func<Control, IEnumerable<Control>> all = null;
                all = c => c.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(all(child)));
                all(dialog).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                ((Button)dialog.AcceptButton).PerformClick();
                return DialogResult.OK;
            });
            // A DXF file ends with an EOF marker; Trim drops the line break written after it.
            Assert.EndsWith("EOF", System.IO.File.ReadAllText(file).Trim());
            System.IO.File.Delete(file);
        }

        [Fact]
        public void TheCustomerTotalTakesEachLineItemsFreightLaborAndTaxOnItsExtendedPrice()
        {
            // The expected totals follow from these values.
            clsLineItem item = Lines()[0].LineItems[0];
            item.CustomerPrice = 100;
            item.Quantity = 2;
            item.FreightPct = 0.25f;
            item.FreightCharge = 5;
            item.FreightTaxable = true;
            item.LaborBucketAmt = 3;
            item.Tax1 = 0.125;
            var totals = (ZALDETIA.Controls.LineItemControl.LineItemMasterContainer)typeof(FormNewTestHarness).GetField("lineItemMasterContainer", Private).GetValue(m_oForm);
            // The container's first context menu item is clicked before reading, so the asserted
            // totals come from the values set above.
            totals.ContextMenu.MenuItems[0].PerformClick();
            // Extended price 100 × 2 = 200; freight 0.25 × 200 + 5 × 2 = 60; labor 3 × 2 = 6; the
            // freight being taxable, tax is 0.125 × (200 + 60) = 32.5.
            Assert.Equal(new[] { 60.0, 6.0, 32.5 }, new[] { totals.TotalFreight, totals.TotalLabor, totals.TotalSalesTax });
            // 60 + 6 + 32.5 = 98.5 on top of the customer subtotal.
            Assert.Equal(totals.SubTotalCustomerPrice + 98.5, totals.TotalCustomerPrice, 6);
        }

        [Fact]
        public void DiscountShowsEachVisibleDiscountWithItsShareOfTheListPrice()
        {
            clsLineItem item = Lines()[0].LineItems[0];
            item.ListPrice = 200;
            // Visible, so it is listed; the next discount is not visible and must not appear.
            item.Discounts.Add(new clsNameValueVisible("Promo", "5", true));
            item.Discounts.Add(new clsNameValueVisible("Hidden", "7", false));
            var shown = new List<string>();
            var menuItem = (ToolStripItem)typeof(FormNewTestHarness).GetField("DiscountButton", Private).GetValue(m_oForm);
            MessageBoxCloser.Answer(() => menuItem.PerformClick(), f =>
            {
                var props = (ZALDETIA.Controls.PropControl.PropControl)f.Controls.Find("propControl1", true).Single();
                // Each property of the first category becomes a "name=value" string.
                shown.AddRange(props.Categories[0].AttributePropItems.Select(a => a.Name + "=" + a.Value));
                return DialogResult.OK;
            });
            // 5 of the list price 200 is 2.5%, shown in the property name; the hidden discount
            // adds no entry.
            Assert.Equal(new[] { "Promo ( 2.5% ) =5" }, shown);
        }

        [Fact]
        public void DeleteRemovesTheLineOnceAgreedTo()
        {
            // Cancelling the confirmation leaves the line in place; the default OK in the next
            // Click deletes it.
            Assert.Equal(new[] { "Delete the selected line?" }, Click("DeleteItemButton", DialogResult.Cancel));
            Assert.Single(Lines());
            Click("DeleteItemButton");
            Assert.Empty(Lines());
        }

        [Fact]
        public void ViewDescriptionShowsEachLineItemsDescriptions()
        {
            // A single window is shown, holding the line item's labelled description.
            Assert.Contains("Description: Double Hung, White", Click("menuItemViewDesc").Single());
        }

        [Fact]
        public void ViewLineItemMasterXmlShowsTheLinesSerialization()
        {
            // The window's text must be exactly the line's serialization.
            Assert.Equal(Lines()[0].GetSerialization(), Click("menuItemViewLIMXML").Single());
        }

        [Fact]
        public void SavePartConfigurationIsRefusedInLocalMode()
        {
            // The refusal is the only thing shown; no dialog for the configuration opens.
            Assert.Equal(new[] { "This is not allowed in local mode." }, Click("menuItemSavePartConfig"));
        }

        [Fact]
        public void ViewPricingShowsEachLineItemsModifiersAndDiscounts()
        {
            clsLineItem item = Lines()[0].LineItems[0];
            item.Discounts.Add(new clsNameValueVisible("Promo", "5", true));
            string shown = Click("menuItemViewPricing").Single();
            // The text begins with the line item's number and lists the discount added above as
            // name, value and visibility.
            Assert.StartsWith("Line " + item.Number, shown);
            Assert.Contains("Discounts" + Environment.NewLine + "Promo - 5 - True", shown);
        }

        [Fact]
        public void ViewExtraDataShowsEachLineItemsExtraData()
        {
            Lines()[0].LineItems[0].ExtraData = "<SpecialOrder />";
            // The extra data is followed by one line break.
            Assert.Equal("<SpecialOrder />" + Environment.NewLine, Click("menuItemViewExtraData").Single());
        }

        [Fact]
        public void ViewLeadTimeShowsTheConfiguratorsLeadTimeOfTheLine()
        {
            // The lead time XML opens on an LI element carrying the line item's ID.
            Assert.StartsWith("<leadtime version=\"1.0\"><LI ID=\"" + Lines()[0].LineItems[0].ID + "\"", Click("menuItemViewLeadTime").Single());
        }

        /// <summary>The line's e-mail messages, one list per mulled group (WeltaRia.Client reads them off its first window's grille engine, which the data access hands each window it loads).</summary>
        [Fact]
        public void ViewEmailXmlShowsTheLinesEmailMessages()
        {
            Assert.Equal(new[] { "<EmailMessageGroup><EmailMessageList /></EmailMessageGroup>" }, Click("menuItemViewEmailXML"));
        }

        [Fact]
        public void AboutShowsTheProgramsName()
        {
            // Closed through its own button: under Xvfb, with no window manager, a window has no close box.
            Assert.Equal(new[] { "PK Test Harness" }, MessageBoxCloser.Answer(() => ((ToolStripItem)typeof(FormNewTestHarness).GetField("miAbout", Private).GetValue(m_oForm)).PerformClick(), f =>
            {
                ((Button)f.CancelButton).PerformClick();
                // Returned as Cancel to match the button pressed.
                return DialogResult.Cancel;
            }));
        }

        [Fact]
        public void GenerateBOMShowsTheConfiguratorsMultiLevelBOMOfTheLine()
        {
            // The first shown text is a message starting "Generate BOM: "; the second is the BOM
            // XML.
            List<string> said = Click("actionsBomGenerateToolStripMenuItem");
            Assert.StartsWith("Generate BOM: ", said[0]);
            // PK testing (ZALDETIA.PKTesting) reads a BOM of several lines, as the harness shows a test case's, under the root's LineItemBOMs.
            Assert.True(ZALDETIA.PKTesting.BomHelpers.IsMultiLevelBom(TormeVex.Zip.ZipData(said[1])));
            Assert.StartsWith("<MultiLevelBillOfMaterials><LineItemBOMs><LineItemBOM Value=\"" + Lines()[0].LineItems[0].ID + "\"", said[1]);
        }

        [Fact]
        public void CalculateRoutingsShowsTheRoutingsOfTheLinesUnit()
        {
            // The routings of the line's one mulled group, as the scheduler reads them (see below).
            Assert.Contains("<Assemblies", Click("menuItemCalculateRoutings").Single());
        }

        [Fact]
        public void CalculatedRoutingsAreReadByTheSchedulerAsAWorkOrdersRoutings()
        {
            var assembly = new ZALDETIA.SchedulerNET.SubAssembly { Name = "Frame" };
            assembly.WorkCenterSteps.Add(new TormeVex.Scheduling.Workstation { ID = 4, Name = "Saw", MaxCapacity = 80.5, CapacityUsed = 2.5 });
            // CalculateRoutingsXML is private, so it is invoked through reflection with one
            // sub-assembly holding one work center step.
            var order = new TormeVex.Scheduling.WorkOrder { RoutingsXml = (string)typeof(FormNewTestHarness).GetMethod("CalculateRoutingsXML", Private).Invoke(m_oForm, new object[] { new System.Collections.ArrayList { assembly } }) };
            // A CallParadigm built with null arguments is enough to parse the XML into the order's
            // assemblies.
            Assert.True(new ZALDETIA.SchedulerNET.CallParadigm(null, null, null, null, null, null).LoadRoutings(ref order, false));
            var read = (ZALDETIA.SchedulerNET.SubAssembly)order.Assemblies.Cast<object>().Single();
            Assert.Equal("Frame", read.Name);
            // Each field of the workstation set above survives the round trip.
            Assert.Equal(new[] { "4 Saw 80.5 2.5" }, read.WorkCenterSteps.Select(w => w.ID + " " + w.Name + " " + w.MaxCapacity + " " + w.CapacityUsed));
        }

        [Fact]
        public void UpdatePKRunsTheLineThroughTheConfiguratorAgain()
        {
            // A single window shows, and the line keeps its description after being configured
            // again.
            Assert.StartsWith("The line was updated to the latest PK.", Click("menuItemUpdatePK").Single());
            Assert.Equal("Double Hung, White", Lines().Single().LineItems[0].Description);
        }

        [Fact]
        public void ManagedAccessoriesOnOkAreTheQuotesAndEachLineIsConfiguredAgain()
        {
            Assert.Equal(new[] { "Managed Accessories" }, Click("ManagedAccessoriesButton"));
            // The OK marks the quote's managed accessories as changed.
            Assert.True(((clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", Private).GetValue(m_oForm)).ManagedAccessoriesDirty);
            Assert.Equal("Double Hung, White", Lines().Single().LineItems[0].Description);
        }
    }
}
