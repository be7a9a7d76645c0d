/*
 * Exercises the administrative editing forms through their controls. These are the client tax code
 * editor, the FOB picker, the translation editor and the grid that ties a ship-to address to
 * shipping branches and calendars. For the tax code editor the tests cover tax-on-tax rates,
 * default taxes, the name check and the vendor choice. For the translation editor they cover
 * edits, a failed save, edits undone and a round trip through an export file. Configuration comes
 * from a throwaway folder written by App, and data from Server or small subclasses that override
 * one call, such as VendorServer and OfflineServer. Tests fill controls by name and click the
 * forms' buttons, then check the objects saved or the XML the server was handed.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using TormeVex;
using TormeVex.Inventory;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.AdministrativeUI.Tests
{
    public class FormsTests
    {
        /// <summary>
        /// Searches nested containers too; an unknown name throws IndexOutOfRangeException.
        /// </summary>
        private static T Find<T>(Control form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        /// <summary>An application object whose configuration is the given settings (attributes of one element).</summary>
        private static clsApplicationObject App(string settings, Server server)
        {
            // A unique folder per call, so parallel tests never share a configuration file.
            string folder = Path.Combine(Path.GetTempPath(), "adminui-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // settings is pasted as raw XML inside the Configuration element, so a caller may
                // pass none, one or several elements, as the translation tests do.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Configuration>" + settings + "</Configuration>");
                // The server given, null included, becomes the application's RemoteDataAccessSQL.
                return new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder), RemoteDataAccessSQL = server };
            }
            finally
            {
                // The folder is gone once App returns, so anything the configuration needs from it
                // must be read while building it.
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// Sets the state and city rates and their tax groups. County and other are set to "0" so
        /// only the two given rates count; a test that wants an empty box clears one afterwards.
        /// </summary>
        private static void SetRates(Form form, string state, ClientTaxCodeGroups stateGroup, string city, ClientTaxCodeGroups cityGroup)
        {
            Find<TextBox>(form, "textBoxStateRate").Text = state;
            Find<ComboBox>(form, "cboStateGroup").SelectedItem = stateGroup;
            Find<TextBox>(form, "textBoxCityRate").Text = city;
            Find<ComboBox>(form, "cboCityGroup").SelectedItem = cityGroup;
            Find<TextBox>(form, "textBoxCountyRate").Text = "0";
            Find<TextBox>(form, "textBoxOtherRate").Text = "0";
        }

        [Fact]
        public void ANewTaxCodeWithTax2MultipliedOnTax1IsSavedAsItsShareOfTheTotalAndShownAsEntered()
        {
            clsApplicationObject app = App("", null);
            ClientTaxCode saved;
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, null, app))
            {
                form.Show();
                Find<TextBox>(form, "textBoxName").Text = "Metro";
                Find<TextBox>(form, "textBoxState").Text = "OH";
                // State 5% in Tax1, city 2% in Tax2.
                SetRates(form, "5", ClientTaxCodeGroups.Tax1, "2", ClientTaxCodeGroups.Tax2);
                // Tax 2 is charged on top of tax 1.
                Find<CheckBox>(form, "chkTax2Mult").Checked = true;
                Find<Button>(form, "butSave").PerformClick();

                Assert.Equal(DialogResult.OK, form.DialogResult);
                // Read while the form is still open, then used after it is disposed.
                saved = form.TaxCode;
            }
            Assert.Equal("Metro", saved.Name);
            // The Tax1 rate is stored unchanged.
            Assert.Equal(5, saved.StateRate, 6);
            // Tax 2 is charged on the price with tax 1: 2% of 105% is 2.1% of the price.
            Assert.Equal(2.1, saved.CityRate, 6);
            Assert.Equal(ClientTaxCodeGroups.Tax2, saved.CityGroup);

            // Reopening with the saved code must undo the conversion for display.
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, saved, app))
            {
                form.Show();
                // The box shows the entered 2 again (2.1 / 1.05), not the stored 2.1, and the
                // checkbox comes back set.
                Assert.Equal(2, double.Parse(Find<TextBox>(form, "textBoxCityRate").Text), 6);
                Assert.True(Find<CheckBox>(form, "chkTax2Mult").Checked);
            }
        }

        [Fact]
        public void AnEmptyRateBoxIsSavedAsZeroWhenTax2IsMultipliedOnTax1()
        {
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, null, App("", null)))
            {
                form.Show();
                Find<TextBox>(form, "textBoxName").Text = "Metro";
                SetRates(form, "5", ClientTaxCodeGroups.Tax1, "2", ClientTaxCodeGroups.Tax2);
                // The county box is emptied after SetRates put "0" in it.
                Find<TextBox>(form, "textBoxCountyRate").Text = "";
                Find<CheckBox>(form, "chkTax2Mult").Checked = true;
                Find<Button>(form, "butSave").PerformClick();

                Assert.Equal(DialogResult.OK, form.DialogResult);
                // An empty box counts as 0 and does not stop the city rate's conversion: 2 × 1.05
                // = 2.1.
                Assert.Equal(0, form.TaxCode.CountyRate);
                Assert.Equal(2.1, form.TaxCode.CityRate, 6);
            }
        }

        [Fact]
        public void AZeroTax2GroupIsSavedAndShownAsZeroWhenTax2IsMultipliedOnTax1()
        {
            clsApplicationObject app = App("", null);
            ClientTaxCode saved;
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, null, app))
            {
                form.Show();
                Find<TextBox>(form, "textBoxName").Text = "Metro";
                // City rate 0 in Tax2: 0 × 1.05 stays 0.
                SetRates(form, "5", ClientTaxCodeGroups.Tax1, "0", ClientTaxCodeGroups.Tax2);
                Find<CheckBox>(form, "chkTax2Mult").Checked = true;
                Find<Button>(form, "butSave").PerformClick();
                saved = form.TaxCode;
            }
            Assert.Equal(0, saved.CityRate);

            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, saved, app))
            {
                form.Show();
                // Compared as text, so the reloaded box must read exactly "0".
                Assert.Equal("0", Find<TextBox>(form, "textBoxCityRate").Text);
            }
        }

        [Fact]
        public void TheShippingAndHandlingTaxDefaultsAreShownAndSavedAsTheTaxesTheyName()
        {
            // Only ShippingTaxableDefault is set; HandlingTaxableDefault keeps its default value.
            ClientTaxCode code = new ClientTaxCode { Name = "Metro", ShippingTaxableDefault = TaxCalculationTypes.Tax1 };
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, code, App("", null)))
            {
                form.Show();
                // The Tax1 value is shown as the entry "Use Tax1 Only".
                Assert.Equal("Use Tax1 Only", Find<ComboBox>(form, "cboShippingTaxDefault").Text);

                // Selected by its text, so an item equal to that string must be in the list.
                Find<ComboBox>(form, "cboHandlingTaxDefault").SelectedItem = "Use Tax2 Only";
                Find<Button>(form, "butSave").PerformClick();
            }
            // Checked after dispose, on the object the form was given: the shipping default is
            // kept and the handling choice is saved as Tax2.
            Assert.Equal(new[] { TaxCalculationTypes.Tax1, TaxCalculationTypes.Tax2 }, new[] { code.ShippingTaxableDefault, code.HandlingTaxableDefault });
        }

        [Fact]
        public void ATaxCodeWithoutANameIsRefused()
        {
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, null, App("", null)))
            {
                form.Show();
                // Rates and groups are filled, so only the empty name box can cause the refusal.
                SetRates(form, "5", ClientTaxCodeGroups.Tax1, "2", ClientTaxCodeGroups.Tax1);
                string message = MessageBoxCloser.Run(() => Find<Button>(form, "butSave").PerformClick());

                Assert.Equal("A name is required.", message);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
                // A refused save leaves TaxCode null.
                Assert.Null(form.TaxCode);
            }
        }

        [Fact]
        public void TheVendorsTheServerHoldsAreOfferedWhenConfiguredAndTheChosenOneIsSaved()
        {
            // VendorID is a string; "12" matches the vendor whose numeric ID is 12.
            ClientTaxCode code = new ClientTaxCode { Name = "Metro", VendorID = "12" };
            // ShowVendorsForClientTaxCodes turns on the vendor list, which VendorServer fills.
            using (FormEditClientTaxCode form = new FormEditClientTaxCode(null, code, App("<Settings ShowVendorsForClientTaxCodes=\"true\" />", new VendorServer())))
            {
                form.Show();
                ComboBox vendors = Find<ComboBox>(form, "cboVendor");
                // A blank entry comes first, then the server's vendors in the server's order.
                Assert.Equal(new[] { "", "Glass Supply", "Hardware Co" }, vendors.Items.Cast<VendorLimitedInfo>().Select(v => v.Name));
                // The code's VendorID preselects "Glass Supply".
                Assert.Equal("Glass Supply", ((VendorLimitedInfo)vendors.SelectedItem).Name);

                // Index 2 is "Hardware Co" (ID 13), because index 0 is the blank entry.
                vendors.SelectedIndex = 2;
                SetRates(form, "5", ClientTaxCodeGroups.Tax1, "0", ClientTaxCodeGroups.Tax1);
                Find<Button>(form, "butSave").PerformClick();
            }
            // The chosen vendor's numeric ID is saved back as the string "13".
            Assert.Equal("13", code.VendorID);
        }

        private class VendorServer : Server
        {
            public override VendorLimitedInfoList GetAllVendorsLimitedInfo()
            {
                // Two vendors; their IDs are what the test compares with VendorID.
                return new VendorLimitedInfoList { new VendorLimitedInfo { ID = 12, Name = "Glass Supply" }, new VendorLimitedInfo { ID = 13, Name = "Hardware Co" } };
            }
        }

        [Fact]
        public void TheChosenFOBIsTheFormsResult()
        {
            using (FormEditFOB form = new FormEditFOB())
            {
                // Opens with FACT preselected.
                form.Initialize(null, FOB.FACT);
                form.Show();
                ComboBox choices = Find<ComboBox>(form, "cbFOB");
                Assert.Equal(FOB.FACT, choices.SelectedItem);

                // No button is clicked: form.FOB follows the combo box's selection at once.
                choices.SelectedItem = FOB.DEST;

                Assert.Equal(FOB.DEST, form.FOB);
            }
        }

        [Fact]
        public void AnEditedTranslationIsSavedForTheChosenLocale()
        {
            Server server = new Server();
            // Two translator cultures, fr-FR and de-DE, with fr-FR set as the default; the edit
            // must be saved for fr-FR.
            clsApplicationObject app = App("<a TranslatorCulture=\"fr-FR\" /><b TranslatorCulture=\"de-DE\" /><c TranslatorDefaultCulture=\"fr-FR\" />", server);
            using (FormEditTranslations form = new FormEditTranslations(null, app))
            {
                form.Show();
                DataGridView grid = Find<DataGridView>(form, "dgvTranslation");
                // Row 0's default text, "Door", comes from Server.
                Assert.Equal("Door", grid["DefaultDisplayName", 0].Value);

                // The edit goes through the grid's editing control, as typing would, and EndEdit
                // commits it to the cell.
                grid.CurrentCell = grid["DisplayName", 0];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "Porte";
                grid.EndEdit();
                Find<Button>(form, "btnSave").PerformClick();
            }
            // Saved for the chosen culture, with only the one edited row sent.
            Assert.Equal("fr-FR", server.SavedCulture.Name);
            Assert.Single(server.SavedTranslations.Rows.Cast<System.Data.DataRow>());
            Assert.Equal("Porte", server.SavedTranslations.Rows[0]["DisplayName"]);
        }

        [Fact]
        public void AFailedSaveKeepsTheEditedTranslations()
        {
            using (FormEditTranslations form = new FormEditTranslations(null, App("<a TranslatorCulture=\"fr-FR\" />", new OfflineServer())))
            {
                form.Show();
                DataGridView grid = Find<DataGridView>(form, "dgvTranslation");
                grid.CurrentCell = grid["DisplayName", 0];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "Porte";
                grid.EndEdit();
                // OfflineServer's save throws, and MessageBoxCloser closes the message that
                // follows so the test can go on.
                MessageBoxCloser.Run(() => Find<Button>(form, "btnSave").PerformClick());

                // The grid still holds the edit after the failed save.
                Assert.Equal("Porte", grid["DisplayName", 0].Value);
            }
        }

        private class OfflineServer : Server
        {
            public override bool SaveTranslationData(string Table, System.Data.DataTable data, System.Collections.Generic.List<string> KeyColumns, System.Collections.Generic.List<string> TranslationColumns, System.Globalization.CultureInfo CultureInfo)
            {
                // Every save throws, standing for a server that can't be reached.
                throw new InvalidOperationException("The server is offline.");
            }
        }

        [Fact]
        public void ATranslationEditedBackToItsLoadedTextIsNotSaved()
        {
            Server server = new Server();
            using (FormEditTranslations form = new FormEditTranslations(null, App("<a TranslatorCulture=\"fr-FR\" />", server)))
            {
                form.Show();
                DataGridView grid = Find<DataGridView>(form, "dgvTranslation");
                // "Porte" and then "": the second edit puts back the empty text the row was loaded
                // with.
                foreach (string text in new[] { "Porte", "" })
                {
                    grid.CurrentCell = grid["DisplayName", 0];
                    grid.BeginEdit(true);
                    grid.EditingControl.Text = text;
                    grid.EndEdit();
                }
                Find<Button>(form, "btnSave").PerformClick();
            }
            // The row ends as it was loaded, so the save sends no rows.
            Assert.Empty(server.SavedTranslations.Rows);
        }

        [Fact]
        public void ExportedTranslationsAreWrittenToAFileAndImportedBackForEachLocale()
        {
            Server server = new Server();
            // Two cultures and no default culture.
            clsApplicationObject app = App("<a TranslatorCulture=\"fr-FR\" /><b TranslatorCulture=\"de-DE\" />", server);
            // A unique file in the temp folder, deleted in the finally block.
            string file = Path.Combine(Path.GetTempPath(), "translations-" + Guid.NewGuid().ToString("N") + ".xml");
            // Answers each dialog raised during export or import.
            Func<Form, DialogResult> fill = dialog =>
            {
                // Any other dialog, such as the count message, is answered OK.
                if (!(dialog is FormTranslationsImportExport))
                    return DialogResult.OK;
                Find<TextBox>(dialog, "txtFile").Text = file;
                // BeginInvoke queues the click on the dialog's message queue, so it runs once the
                // dialog is showing modally, not before.
                dialog.BeginInvoke((Action)(() =>
                {
                    Find<Button>(dialog, "btnOK").PerformClick();
                    // If OK did not close the dialog, it is cancelled so the test cannot hang on
                    // it.
                    if (dialog.Visible)
                        dialog.DialogResult = DialogResult.Cancel;
                }));
                // None leaves the dialog's outcome to the queued click.
                return DialogResult.None;
            };
            try
            {
                using (FormEditTranslations form = new FormEditTranslations(null, app))
                {
                    form.Show();
                    // Two translations are expected for each table listed in cboTable.
                    int rows = 2 * Find<ComboBox>(form, "cboTable").Items.Count;
                    // The export message reports that count, and the file must exist afterwards.
                    Assert.Contains(rows + " translations exported.", MessageBoxCloser.Answer(() => Find<Button>(form, "btnExport").PerformClick(), fill));
                    Assert.True(File.Exists(file));
                    // Importing the same file reports the same count.
                    Assert.Contains(rows + " translations imported.", MessageBoxCloser.Answer(() => Find<Button>(form, "btnImport").PerformClick(), fill));
                }
                // The last save made is for de-DE and holds one row.
                Assert.Equal("de-DE", server.SavedCulture.Name);
                Assert.Equal(1, server.SavedTranslations.Rows.Count);
            }
            finally
            {
                File.Delete(file);
            }
        }

        private static Server CalendarServer(Guid north, Guid south, Guid weekdays, Guid weekends, Guid client, Guid shipTo)
        {
            // Two branches, two calendars and one existing association: North with Weekdays for
            // this client's ship-to address.
            Server server = new Server();
            server.Branches.Add(new ShippingBranch { ShippingBranchID = north, Name = "North" });
            server.Branches.Add(new ShippingBranch { ShippingBranchID = south, Name = "South" });
            server.Calendars.Add(weekdays, "Weekdays");
            server.Calendars.Add(weekends, "Weekends");
            server.Associations.Add(new ClientShippingCalendarAssociation(client, weekdays, north, shipTo));
            return server;
        }

        [Fact]
        public void AShipToAddressesCalendarsAreShownAndSavedWithTheAddedOne()
        {
            Guid north = Guid.NewGuid(), south = Guid.NewGuid(), weekdays = Guid.NewGuid(), weekends = Guid.NewGuid(), client = Guid.NewGuid(), shipTo = Guid.NewGuid();
            Server server = CalendarServer(north, south, weekdays, weekends, client, shipTo);
            using (FormShippingCalendarGridAssociation form = new FormShippingCalendarGridAssociation(null, server, client, shipTo))
            {
                form.Show();
                // The title ends with the client name Server supplies.
                Assert.EndsWith("Harbor Homes", form.Text);
                DataGridView grid = Find<DataGridView>(form, "dgvAssignments");
                // Column 0 shows the branch name and column 1 the calendar name, not their IDs.
                Assert.Equal(new object[] { "North", "Weekdays" }, new[] { grid[0, 0].Value, grid[1, 0].Value });

                // The new row is given as names; the save must turn them back into IDs.
                grid.Rows.Add("South", "Weekends");
                Find<Button>(form, "btnSubmit").PerformClick();
            }
            // SavedAssociations is XML with a Record element for each row, the existing one and
            // the new one.
            XElement[] records = XElement.Parse(server.SavedAssociations).Elements("Record").ToArray();
            Assert.Equal(2, records.Length);
            // The second record carries South's ID, Weekends' ID and the ship-to address.
            Assert.Equal(new[] { south.ToString(), weekends.ToString(), shipTo.ToString() },
                new[] { (string)records[1].Attribute("ShippingBranchID"), (string)records[1].Attribute("ShippingCalendarID"), (string)records[1].Attribute("ClientShipAddressID") });
        }

        [Fact]
        public void ARowThatRepeatsAnotherIsRefusedAndNothingIsSaved()
        {
            Guid north = Guid.NewGuid(), south = Guid.NewGuid(), weekdays = Guid.NewGuid(), weekends = Guid.NewGuid(), client = Guid.NewGuid(), shipTo = Guid.NewGuid();
            Server server = CalendarServer(north, south, weekdays, weekends, client, shipTo);
            using (FormShippingCalendarGridAssociation form = new FormShippingCalendarGridAssociation(null, server, client, shipTo))
            {
                form.Show();
                // Repeats the existing North/Weekdays row.
                Find<DataGridView>(form, "dgvAssignments").Rows.Add("North", "Weekdays");
                string message = MessageBoxCloser.Run(() => Find<Button>(form, "btnSubmit").PerformClick());

                Assert.Equal("The form contains rows with duplicate data. Please correct before saving.", message);
            }
            // A refused submit sends nothing to the server.
            Assert.Null(server.SavedAssociations);
        }

        [Fact]
        public void ABlankRowIsSkippedAndARowWithOneEmptyCellIsRefused()
        {
            Guid north = Guid.NewGuid(), south = Guid.NewGuid(), weekdays = Guid.NewGuid(), weekends = Guid.NewGuid(), client = Guid.NewGuid(), shipTo = Guid.NewGuid();
            Server server = CalendarServer(north, south, weekdays, weekends, client, shipTo);
            using (FormShippingCalendarGridAssociation form = new FormShippingCalendarGridAssociation(null, server, client, shipTo))
            {
                form.Show();
                DataGridView grid = Find<DataGridView>(form, "dgvAssignments");
                // Inserts one fully empty row at the top.
                grid.Rows.Insert(0, 1);
                // A row with a branch and no calendar; half is its index.
                int half = grid.Rows.Add("South", null);
                Button submit = Find<Button>(form, "btnSubmit");

                // The half-filled row is refused even with the blank row present.
                Assert.Equal("The form contains empty values. Please correct before saving.", MessageBoxCloser.Run(() => submit.PerformClick()));
                Assert.Null(server.SavedAssociations);

                // Filling in the missing calendar lets the save go through.
                grid[1, half].Value = "Weekends";
                submit.PerformClick();
            }
            XElement[] records = XElement.Parse(server.SavedAssociations).Elements("Record").ToArray();
            // Two records in grid order; the blank row gives none. Each GUID is joined to the next
            // as text.
            Assert.Equal(new[] { north.ToString() + weekdays, south.ToString() + weekends },
                records.Select(r => (string)r.Attribute("ShippingBranchID") + (string)r.Attribute("ShippingCalendarID")));
        }

        [Fact]
        public void RemovingEveryCalendarOfTheAddressSavesARecordNamingOnlyTheClient()
        {
            Guid client = Guid.NewGuid(), shipTo = Guid.NewGuid();
            Server server = CalendarServer(Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), client, shipTo);
            using (FormShippingCalendarGridAssociation form = new FormShippingCalendarGridAssociation(null, server, client, shipTo))
            {
                form.Show();
                // Selects the only row so that the delete button removes it.
                Find<DataGridView>(form, "dgvAssignments").CurrentCell = Find<DataGridView>(form, "dgvAssignments")[0, 0];
                Find<ToolStrip>(form, "tsAddDeleteRows").Items["tsbDeleteRow"].PerformClick();
                Find<Button>(form, "btnSubmit").PerformClick();
            }
            XElement record = XElement.Parse(server.SavedAssociations).Elements("Record").Single();
            // With no rows left, the one record has only a ClientID attribute; XAttribute.ToString
            // gives the name="value" form compared here.
            Assert.Equal(new[] { "ClientID=\"" + client + "\"" }, record.Attributes().Select(a => a.ToString()));
        }
    }
}
