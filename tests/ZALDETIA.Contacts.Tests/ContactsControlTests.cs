/*
 * Drives the contacts controls from code the way a host would, against a local test database. App
 * writes a config file from the given attributes, builds the security XML from a comma list of
 * rights, and ties both to the database's data access. Control sets up a ContactsControl at a
 * location and calls Init. The tests fill ContactsData, edit named text boxes found through Box,
 * and check ContactsData, ValidateSave, DataIsOK, the tab pages and the PO status, then do the
 * same for ContactPricingProfileControl's pricing profiles.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess.Tests;
using ZALDETIA.User;

namespace ZALDETIA.Contacts.Tests
{
    public class ContactsControlTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance of the class for each test and disposes it afterwards, so
        /// each test gets its own LocalDatabase, disposed when that test ends.
        /// </summary>
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        /// <summary>The application object as the client makes it: the configuration read from its file, the user, the local data access.</summary>
        private clsApplicationObject App(string configAttributes, string rights)
        {
            string folder = Path.Combine(Path.GetTempPath(), "ContactsTests-" + Guid.NewGuid());
            Directory.CreateDirectory(folder);
            // The attributes go into one Config element; an empty string gives a bare <Config  />.
            File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Config " + configAttributes + " />");
            clsApplicationConfiguration config = new clsApplicationConfiguration(folder);
            // The folder is deleted as soon as the configuration is built, so only what the
            // constructor read survives.
            Directory.Delete(folder, true);
            // Each right becomes an element with Value 1: "A,B" gives <Security><A Value="1" /><B
            // Value="1" /></Security>, and "" gives an empty Security element.
            string security = "<Security>" + string.Concat(rights.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(r => "<" + r + " Value=\"1\" />")) + "</Security>";
            // One data access serves as both the local and the general data access.
            ZALDETIA.LocalDataAccess.clsDataAccess local = db.Open();
            return new clsApplicationObject { AppConfig = config, User = new clsUser { UserID = db.UserID, SecurityXML = security }, LocalDataAccess = local, DataAccess = local };
        }

        /// <summary>The contacts control as a host sets it up: location, application object, data access and user, then Init.</summary>
        private static ContactsControl Control(clsApplicationObject app, ContactsControl.ControlLocation location)
        {
            ContactsControl control = new ContactsControl { FENMEROLocation = location };
            control.AppObject = app;
            control.DataAccess = app.LocalDataAccess;
            control.User = app.User;
            control.Init(true, true);
            return control;
        }

        private static TextBox Box(Control owner, string name)
        {
            // Searches every nested control; Single throws unless exactly one control has that
            // name.
            return (TextBox)owner.Controls.Find(name, true).Single();
        }

        private ClientsStruct Find(string shipName)
        {
            // Opens the database again for the search; Single requires the pattern to match
            // exactly one contact.
            return db.Open().SearchForContacts(new SearchParmList { new SearchParm("ShipName", shipName) }, "", null).Single();
        }

        [Fact]
        public void AContactFoundInTheLocalDatabaseShowsItsAddressesAndKeepsEdits()
        {
            db.Execute("INSERT INTO Contacts (ClientID, ShipName, ShipAddr1, ShipCity, ShipZip, BillName, BillAddr1, BillingAsShip) VALUES (?, 'Acme Glass', '1 Main St', 'Springfield', '12345', 'Acme Billing', 'PO Box 9', 0)", Guid.NewGuid());
            // A second contact that the Acme* pattern must not match, or Find fails.
            db.Execute("INSERT INTO Contacts (ClientID, ShipName) VALUES (?, 'Jones')", Guid.NewGuid());
            ContactsControl control = Control(App("", ""), ContactsControl.ControlLocation.PopupForm);

            control.ContactsData = Find("Acme*");

            Assert.Equal("1 Main St", Box(control.ShippingControl, "txtAddr1").Text);
            Assert.Equal("Springfield", Box(control.ShippingControl, "txtCity").Text);
            Assert.Equal("PO Box 9", Box(control.BillingControl, "txtAddr1").Text);
            // The edit shows up in the ContactsData read back, while the untouched billing name is
            // kept.
            Box(control.ShippingControl, "txtCity").Text = "Shelbyville";
            ClientsStruct saved = control.ContactsData;
            Assert.Equal("Shelbyville", saved.ShipCity);
            Assert.Equal("Acme Billing", saved.BillName);
            Assert.True(control.DataIsOK());
        }

        [Fact]
        public void ShippingEditsReviseThePOStatusAndFollowIntoBillingThatMirrorsShipping()
        {
            // The status row the revised PO status is expected to point to, with ID 7.
            db.Execute("INSERT INTO POHeaderStatusCodes (ID, Name) VALUES (7, 'RV')");
            // 3 is the starting code, which the first edit must leave alone.
            clsQuotation quote = new clsQuotation { Status = QuoteStatus.Unknown, POStatusCode = 3 };
            ContactsControl control = Control(App("", ""), ContactsControl.ControlLocation.PopupForm);
            control.Quote = quote;
            control.ContactsData = new ClientsStruct { ShipName = "Acme", BillName = "Old", BillingSameAsShipping = true };

            // With no one told of edits, the PO status stays; billing still follows.
            Box(control.ShippingControl, "txtName").Text = "Acme Glass";
            Assert.Equal(3, quote.POStatusCode);
            Assert.Equal("Acme Glass", Box(control.BillingControl, "txtName").Text);

            // Once a handler is attached, one shipping edit raises QuoteSetDirty once and moves
            // the status to 7.
            int dirty = 0;
            control.QuoteSetDirty += () => dirty++;
            Box(control.ShippingControl, "txtAddr1").Text = "2 Elm St";
            Assert.Equal(7, quote.POStatusCode);
            Assert.Equal(1, dirty);
            // BillingSameAsShipping makes the billing address follow, as well as the name.
            Assert.Equal("2 Elm St", Box(control.BillingControl, "txtAddr1").Text);
        }

        [Fact]
        public void ClientsComeFromTheUsersClientsInTheLocalDatabase()
        {
            // old is only on the contact and is never a client of the user, so it must be dropped.
            Guid mine = Guid.NewGuid(), other = Guid.NewGuid(), old = Guid.NewGuid();
            db.Execute("INSERT INTO Clients (ClientID, ClientName) VALUES (?, 'Mine')", mine);
            db.Execute("INSERT INTO Clients (ClientID, ClientName) VALUES (?, 'Other')", other);
            // Only mine is linked to the user; Other must not appear anywhere.
            db.Execute("INSERT INTO UsersToClients (UserID, ClientID) VALUES (?, ?)", db.UserID, mine);

            // Without the right to see the Clients tab, the contact is given the user's clients.
            ContactsControl hidden = Control(App("UseServerContacts=\"True\"", "UseServerContacts"), ContactsControl.ControlLocation.PopupForm);
            ClientsStruct contact = new ClientsStruct { ShipName = "Acme" };
            contact.ClientIDs.Add(old);
            hidden.ContactsData = contact;
            Assert.Equal(new[] { mine }, hidden.ContactsData.ClientIDs);

            // With it, the tab lists the user's clients and the contact keeps those checked.
            ContactsControl shown = Control(App("UseServerContacts=\"True\"", "UseServerContacts,ShowClientsForContacts"), ContactsControl.ControlLocation.PopupForm);
            CheckedListBox clients = (CheckedListBox)shown.Controls.Find("lstClients", true).Single();
            Assert.Equal(new[] { "Mine" }, clients.Items.Cast<TormeVex.NameValue.NameGUID>().Select(c => c.Name));
            contact = new ClientsStruct { ShipName = "Acme" };
            contact.ClientIDs.Add(old);
            shown.ContactsData = contact;
            // Clients not in the list are dropped and none is checked yet, so the list stays empty
            // until an item is checked.
            Assert.Empty(shown.ContactsData.ClientIDs);
            // Checking item 0, Mine, puts its ID into ContactsData at once.
            clients.SetItemChecked(0, true);
            Assert.Equal(new[] { mine }, shown.ContactsData.ClientIDs);
        }

        [Fact]
        public void SavingChecksEveryVisibleTabAndCollectsTheirErrors()
        {
            // Postal-code validation is switched on through the configuration, and a plain
            // five-digit zip still passes.
            ContactsControl control = Control(App("EnablePostalCodeValidation=\"True\"", ""), ContactsControl.ControlLocation.PopupForm);
            control.ContactsData = new ClientsStruct { ShipName = "Acme", ShipZip = "12345" };
            Assert.True(control.ValidateSave(new QuoteHeaderErrorList()));

            // These are two edits the test expects to fail, a zip of 12-34 and a margin of 150,
            // giving one error each.
            Box(control.ShippingControl, "txtZip").Text = "12-34";
            Box(control, "txtMargin").Text = "150";
            QuoteHeaderErrorList errors = new QuoteHeaderErrorList();
            Assert.False(control.ValidateSave(errors));
            Assert.Equal(2, errors.Count);
            Assert.False(control.DataIsOK());
        }

        [Fact]
        public void AContactWithoutAShippingNameIsRefusedWhicheverTabIsOnScreen()
        {
            ContactsControl control = Control(App("", ""), ContactsControl.ControlLocation.PopupForm);
            control.ContactsData = new ClientsStruct { ShipCity = "Springfield" };
            // The control is hosted on a shown form so that each tab can be selected in turn.
            using (Form host = new Form())
            {
                host.Controls.Add(control);
                host.Show();
                TabControl tabs = (TabControl)control.Controls.Find("tabControlContacts", true).Single();
                foreach (TabPage page in tabs.TabPages)
                {
                    tabs.SelectedTab = page;
                    // The page text is the failure message, naming the tab on which the save was
                    // let through.
                    Assert.False(control.ValidateSave(new QuoteHeaderErrorList()), page.Text);
                }
            }
        }

        [Fact]
        public void TheSoldToTabOrdersAndNamesItsPagesFromTheConfiguration()
        {
            // The two address pages follow SoldToAddressesTabOrder, shipping is renamed Ship To,
            // and the job info page is left out; General and Comment follow.
            ContactsControl control = Control(App("SoldToAddressesTabOrder=\"Billing, Shipping\" ShowJobInfoTab=\"False\" SystemNameShipping=\"Ship To\"", ""), ContactsControl.ControlLocation.SoldToTab);
            TabControl tabs = (TabControl)control.Controls.Find("tabControlContacts", true).Single();
            Assert.Equal(new[] { "Billing", "Ship To", "General", "Comment" }, tabs.TabPages.Cast<TabPage>().Select(p => p.Text));

            // A user with the right to hide Sold To billing loses that tab.
            control = Control(App("", "HideSoldToBilling"), ContactsControl.ControlLocation.SoldToTab);
            tabs = (TabControl)control.Controls.Find("tabControlContacts", true).Single();
            Assert.DoesNotContain("Billing", tabs.TabPages.Cast<TabPage>().Select(p => p.Text));
        }

        private static void Click(Control owner, string name)
        {
            // Raises Click through Button's protected OnClick, so the handler runs without the
            // control being shown on a form.
            typeof(Button).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(owner.Controls.Find(name, true).Single(), new object[] { EventArgs.Empty });
        }

        [Fact]
        public void JobInfoComesFromTheConfiguredSearchOrElseFromShipping()
        {
            // The search class is named in lower case and lives in this test assembly; the Site of
            // Acme name and the empty city asserted below are what it yields for this contact.
            string search = "CustomInstallAt=\"True\" CustomerSearchAssembly=\"ZALDETIA.Contacts.Tests\" CustomerSearchClass=\"zaldetia.contacts.tests.installatsearch\"";
            ContactsControl control = Control(App(search, ""), ContactsControl.ControlLocation.PopupForm);
            control.ContactsData = new ClientsStruct { ShipName = "Acme", ShipCity = "Springfield" };
            Click(control.JobInfoControl, "butSameAsShipping");
            Assert.Equal("Site of Acme", Box(control.JobInfoControl, "txtName").Text);
            Assert.Equal("", Box(control.JobInfoControl, "txtCity").Text);

            // A two-step user bypasses the search: the shipping address is copied.
            control = Control(App(search, "TwoStepUser"), ContactsControl.ControlLocation.PopupForm);
            control.ContactsData = new ClientsStruct { ShipName = "Acme", ShipCity = "Springfield" };
            Click(control.JobInfoControl, "butSameAsShipping");
            Assert.Equal("Acme", Box(control.JobInfoControl, "txtName").Text);
            Assert.Equal("Springfield", Box(control.JobInfoControl, "txtCity").Text);

            // A search class that cannot be found makes setting up the control throw
            // ApplicationException.
            Assert.Throws<ApplicationException>(() => Control(App("CustomInstallAt=\"True\" CustomerSearchAssembly=\"ZALDETIA.Contacts.Tests\" CustomerSearchClass=\"NoSuchSearch\"", ""), ContactsControl.ControlLocation.PopupForm));
        }

        [Fact]
        public void APricingProfileIsLoadedFromTheLocalDatabaseAndAnEditOverridesIt()
        {
            // Oak has status 1 and Pine 0; only Oak's preference is expected on the grid.
            db.Execute("INSERT INTO Brands (BrandID, DisplayName, BrandStatus) VALUES (5, 'Oak', 1)");
            db.Execute("INSERT INTO Brands (BrandID, DisplayName, BrandStatus) VALUES (6, 'Pine', 0)");
            clsPreferencesList preferences = new clsPreferencesList
            {
                new clsPreferences { BrandID = 0, GroupName = "General", Name = "Margin", AnswerValue = "20" },
                new clsPreferences { BrandID = 5, GroupName = "Oak", Name = "Margin", AnswerValue = "25" },
                new clsPreferences { BrandID = 6, GroupName = "Pine", Name = "Margin", AnswerValue = "30" }
            };
            // The Silver profile, ID 2 with markup type 1, carries all three preferences
            // serialized into its XML.
            db.Execute("INSERT INTO PricingProfiles (ProfileID, Name, MarkupType, PreferencesXML) VALUES (2, 'Silver', 1, ?)", preferences.GetSerialization());
            clsApplicationObject app = App("", "CanAssignPricingProfiles,CanOverridePricingProfileValues");
            ContactPricingProfileControl control = new ContactPricingProfileControl();
            int changes = 0;
            control.PricingPreferenceChanged += (s, e) => changes++;
            // Two profiles are offered and nothing saved is passed, so nothing is chosen yet and
            // GetPricingProfile returns null.
            control.Initialize(app, new PricingProfiles { new PricingProfile { ProfileID = 1, Name = "Gold" }, new PricingProfile { ProfileID = 2, Name = "Silver" } }, null, null);
            Assert.Null(control.GetPricingProfile());

            ((ComboBox)control.Controls.Find("cmbPricingProfile", true).Single()).SelectedIndex = 1;
            // Choosing index 1, Silver, loads that profile from the database, including Margin as
            // its markup type, and raises PricingPreferenceChanged once.
            PricingProfile chosen = control.GetPricingProfile();
            Assert.Equal(2, chosen.ProfileID);
            Assert.Equal("Silver", chosen.Name);
            Assert.Equal(MarkupTypes.Margin, chosen.MarkupType);
            // Only the brand 0 General row counts as a general preference.
            Assert.Equal(new[] { "20" }, chosen.ProfilePreferenceGroups.GeneralPreferences.Select(p => p.AnswerValue));
            Assert.Equal(1, changes);

            // The active brand's value is shown (the inactive one's is not); editing it overrides the profile.
            DataGridView grid = (DataGridView)control.Controls.Find("grdPreferences", true).Single();
            Assert.Equal(new[] { "General", "Oak" }, grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[0].Value));
            // Column 2 holds the value. Oak's 25 becomes 27, so the profile is reported as an
            // override with ProfileID 0, and a second change is raised.
            grid.Rows[1].Cells[2].Value = "27";
            PricingProfile overridden = control.GetPricingProfile();
            Assert.True(overridden.Overridden);
            Assert.Equal(0, overridden.ProfileID);
            Assert.Equal(new[] { "20", "27" }, overridden.ProfilePreferenceGroups.Select(p => p.AnswerValue));
            Assert.Equal(2, changes);
        }

        [Fact]
        public void AContactsSavedProfileShowsOnlyWithinItsDateWindow()
        {
            clsApplicationObject app = App("", "CanAssignPricingProfiles,CanOverridePricingProfileValues");
            foreach (bool active in new[] { true, false })
            {
                // The active profile started yesterday and has no end; the inactive one ran from
                // ten days ago to yesterday.
                PricingProfile saved = new PricingProfile { Overridden = true, StartDate = DateTime.Today.AddDays(active ? -1 : -10), EndDate = active ? DateTime.MaxValue : DateTime.Today.AddDays(-1) };
                saved.ProfilePreferenceGroups.Add(new clsPreferences { BrandID = 0, GroupName = "General", Name = "Margin", AnswerValue = "20" });
                ContactPricingProfileControl control = new ContactPricingProfileControl();
                control.Initialize(app, new PricingProfiles(), null, saved);
                // Inside its window the saved override is checked and its one preference shown;
                // outside it, neither is.
                Assert.Equal(active, ((CheckBox)control.Controls.Find("ckbOverriddenPricingProfile", true).Single()).Checked);
                Assert.Equal(active ? 1 : 0, ((DataGridView)control.Controls.Find("grdPreferences", true).Single()).Rows.Count);
            }
        }
    }
}
