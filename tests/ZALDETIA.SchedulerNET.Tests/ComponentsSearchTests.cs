/*
 * Tests that the components search control raises ComponentSearch with the ShippedXP configurator
 * type and one filter for each ticked field. Each test hosts the control on a shown form, sets
 * check boxes and inputs, and clicks Search. It then reads back the filters that the handler
 * captured.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ComponentsSearchTests
    {
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        private static Form Host(ComponentsSearchControl search)
        {
            Form form = new Form();
            form.Controls.Add(search);
            search.Initialize(null);
            form.Show();
            return form;
        }

        [Fact]
        public void ASearchRaisesTheTickedFieldsAsFiltersForShippedComponents()
        {
            ComponentsSearchControl search = new ComponentsSearchControl();
            using (Form form = Host(search))
            {
                // ErrorCode is only a starting value, so the type assertion proves that the
                // handler replaced it.
                ConfiguratorTypes type = ConfiguratorTypes.ErrorCode;
                FilterList raised = null;
                search.ComponentSearch += (sender, t, filters, e) => { type = t; raised = filters; };
                Find<CheckBox>(search, "chkCustomerSearch").Checked = true;
                Find<TextBox>(search, "txbCustomer").Text = "O'Neil";
                Find<CheckBox>(search, "chkSONumberSearch").Checked = true;
                Find<TextBox>(search, "txbSONumber").Text = "SO'12";
                // This box has text, but its check box stays unticked, so no part number filter is
                // expected.
                Find<TextBox>(search, "txbPartNumber").Text = "not ticked";
                Find<CheckBox>(search, "chkInvoiced").Checked = true;
                Find<RadioButton>(search, "rbInvoicedNo").Checked = true;

                Find<Button>(search, "btnSearch").PerformClick();

                Assert.Equal(ConfiguratorTypes.ShippedXP, type);
                // The expectations treat an apostrophe in two ways: it is doubled in the customer
                // value and dropped from the sales order number; the invoiced filter takes "No"
                // from the chosen radio button.
                Assert.Equal(new[] { "Customer O''Neil", "WOSalesOrderNumber SO12", "Invoiced No" },
                    raised.Select(f => f.Type + " " + f.Value).ToArray());
            }
        }

        [Fact]
        public void AShipmentNumberBeyondAWholeNumberIsSearchedAsTyped()
        {
            ComponentsSearchControl search = new ComponentsSearchControl();
            using (Form form = Host(search))
            {
                FilterList raised = null;
                search.ComponentSearch += (sender, t, filters, e) => raised = filters;
                Find<CheckBox>(search, "chkShipmentSearch").Checked = true;
                // 3000000000 is above Int32.MaxValue (2,147,483,647), so the expected filter value
                // shows that the number is not narrowed to an int on its way to the filter.
                Find<NumericUpDown>(search, "numShipment").Value = 3000000000m;

                Find<Button>(search, "btnSearch").PerformClick();

                Assert.Equal(new[] { "ShipmentNumber 3000000000" }, raised.Select(f => f.Type + " " + f.Value).ToArray());
            }
        }
    }
}
