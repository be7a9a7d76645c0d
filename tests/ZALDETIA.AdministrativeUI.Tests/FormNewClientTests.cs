/*
 * Runs the new-client form end to end against an in-memory server. A typed client is saved after a
 * duplicate check, a blank name is refused, and a client the check matches is not saved when the
 * user backs out. The ClientServer stub answers the form's lookups with empty lists or false. It
 * records what the form hands to CheckForDuplicateClients and SaveClient, so the tests see exactly
 * what left the form. Each test builds the form with NewClientForm, fills it with TypeClient and
 * clicks btn_Submit.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Brands;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.AdministrativeUI.Tests
{
    public class FormNewClientTests
    {
        /// <summary>The server as the client form reads and saves a client: its lists empty, the saves and the duplicate check recorded.</summary>
        private class ClientServer : Server
        {
            /// <summary>
            /// Every client passed to SaveClient, in order; empty means the form never saved.
            /// </summary>
            public readonly List<ClientData> Saved = new List<ClientData>();
            /// <summary>
            /// Returned by CheckForDuplicateClients; a test adds entries here to make the form see
            /// a duplicate.
            /// </summary>
            public readonly DuplicateClientList Duplicates = new DuplicateClientList();
            /// <summary>
            /// The last client handed to the duplicate check; null means the check never ran.
            /// </summary>
            public ClientData Checked;

            /// <summary>
            /// The overrides from here on return empty lists or false, so the form loads with no
            /// real data behind it.
            /// </summary>
            public override bool IsCalnovioEnvironment() { return false; }
            public override CPBrandList GetCPBrands(bool activeOnly) { return new CPBrandList(); }
            public override WarrantyList GetAllWarranties() { return new WarrantyList(); }
            public override UserClientDataList GetClientListForUser(Guid userID, bool isManufacturer) { return new UserClientDataList(); }
            public override List<string> GetIntegrationGroups() { return new List<string>(); }
            public override bool HasActiveClientGroupings() { return false; }
            public override ClientTaxCodeList GetClientTaxCodes(string County) { return new ClientTaxCodeList(); }
            public override SalesTerritoryList GetSalesTerritories() { return new SalesTerritoryList(); }
            public override SalesRepList GetSalesPeople(Guid? ClientID) { return new SalesRepList(); }

            public override DuplicateClientList CheckForDuplicateClients(ClientData client)
            {
                Checked = client;
                return Duplicates;
            }

            public override void SaveClient(ClientData client) { Saved.Add(client); }

            public override bool ReleaseClientLock(Guid clientID, Guid userID) { return true; }
        }

        /// <summary>
        /// Searches nested containers too; an unknown name throws IndexOutOfRangeException.
        /// </summary>
        private static T Find<T>(Control form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        /// <summary>The form as the client opens it for a new client, over the server given.</summary>
        private static formNewClient NewClientForm(ClientServer server)
        {
            // A unique folder per call, so tests never share a configuration file.
            string folder = Path.Combine(Path.GetTempPath(), "newclient-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The configuration is built over this folder, which must hold the file named
                // IPConfigFileName. An empty Configuration element supplies no settings.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Configuration></Configuration>");
                clsApplicationObject app = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder), RemoteDataAccessSQL = server };
                // The same stub is both the application's RemoteDataAccessSQL and the form's own
                // server, so calls through either land in it.
                formNewClient form = new formNewClient(true, app.AppConfig, app.User, server, null, app, new ProgrammingPoints());
                // Shown so that PerformClick on its buttons takes effect.
                form.Show();
                return form;
            }
            finally
            {
                // Deleted as soon as the form is built and shown; anything read from the folder
                // later would not be found.
                Directory.Delete(folder, true);
            }
        }

        private static void TypeClient(formNewClient form)
        {
            // Fills the fields the save test checks, plus a numeric credit limit.
            Find<TextBox>(form, "textClientName").Text = "Harbor Homes";
            Find<TextBox>(form, "textIntegrationID").Text = "HH-01";
            Find<TextBox>(form, "textBillingName").Text = "Harbor Homes Ltd";
            Find<TextBox>(form, "textBillingCity").Text = "Toledo";
            Find<TextBox>(form, "textCreditLimit").Text = "2500";
        }

        [Fact]
        public void ANewClientTypedIntoTheFormIsCheckedForDuplicatesAndSavedThroughTheDataAccessItIsHanded()
        {
            ClientServer server = new ClientServer();
            using (formNewClient form = NewClientForm(server))
            {
                TypeClient(form);
                Find<Button>(form, "btn_Submit").PerformClick();

                // OK means the form accepted and closed the submission.
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
            // Exactly one save happened.
            ClientData saved = Assert.Single(server.Saved);
            // The object checked for duplicates is the very one saved, not a copy.
            Assert.Same(saved, server.Checked);
            Assert.Equal(new[] { "Harbor Homes", "HH-01", "Harbor Homes Ltd", "Toledo" }, new[] { saved.ClientName, saved.IntegrationID, saved.BillName, saved.BillCity });
            // The form gives the new client a non-empty ID before saving.
            Assert.NotEqual(Guid.Empty, saved.ClientID);
        }

        [Fact]
        public void AClientWithoutANameIsRefusedWithTheFormsMessageAndNothingIsSaved()
        {
            ClientServer server = new ClientServer();
            using (formNewClient form = NewClientForm(server))
            {
                TypeClient(form);
                // Only the name is cleared after a full fill, so a missing name is the one reason
                // for refusal.
                Find<TextBox>(form, "textClientName").Text = "";
                string message = MessageBoxCloser.Run(() => Find<Button>(form, "btn_Submit").PerformClick());

                Assert.Equal("Client name is a required field.", message);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
            }
            // Checked after dispose: closing the form saved nothing either.
            Assert.Empty(server.Saved);
        }

        [Fact]
        public void AClientThatRepeatsOneOnFileIsNotSavedWhenTheUserGoesBackToTheForm()
        {
            ClientServer server = new ClientServer();
            // Any entry in Duplicates makes the form's duplicate check find a match.
            server.Duplicates.Add(new DuplicateClient { ClientID = Guid.NewGuid(), ClientName = "Harbor Homes" });
            using (formNewClient form = NewClientForm(server))
            {
                TypeClient(form);
                // Every dialog raised is answered Cancel, standing for the user going back to the
                // form; seen collects the texts shown.
                List<string> seen = MessageBoxCloser.Answer(() => Find<Button>(form, "btn_Submit").PerformClick(), dialog => DialogResult.Cancel);

                // At least one dialog was shown about the duplicate.
                Assert.NotEmpty(seen);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
            }
            // The duplicate check ran, yet nothing was saved.
            Assert.NotNull(server.Checked);
            Assert.Empty(server.Saved);
        }
    }
}
