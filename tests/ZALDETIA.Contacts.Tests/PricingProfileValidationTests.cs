/*
 * Checks that a pricing-profile control, placed in a form titled as a quote header and given one
 * profile with none chosen, refuses to save. Validation returns false, shows a message box, and
 * puts the same text into the header error list. A local database is opened for each test and
 * disposed with the test class.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Preferences;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess.Tests;
using ZALDETIA.User;

namespace ZALDETIA.Contacts.Tests
{
    public class PricingProfileValidationTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void SavingWithoutAPricingProfileTellsTheUserAndPutsTheErrorInTheHeadersList()
        {
            ZALDETIA.LocalDataAccess.clsDataAccess local = db.Open();
            clsApplicationObject app = new clsApplicationObject { User = new clsUser { UserID = db.UserID, SecurityXML = "<Security><CanAssignPricingProfiles Value=\"1\" /></Security>" }, LocalDataAccess = local, DataAccess = local };
            ContactPricingProfileControl control = new ContactPricingProfileControl();
            using (Form header = new Form { Text = "Quote Header" })
            {
                header.Controls.Add(control);
                control.Initialize(app, new PricingProfiles { new PricingProfile { ProfileID = 1, Name = "Gold" } }, null, null);
                QuoteHeaderErrorList errors = new QuoteHeaderErrorList();
                bool valid = true;
                // MessageBoxCloser.Run runs the validation and returns the text of the message box
                // it raised. valid starts true, so the first assertion shows that ValidateSave
                // itself set it false.
                string shown = MessageBoxCloser.Run(() => valid = control.ValidateSave(errors));

                Assert.False(valid);
                Assert.Equal(ContactsResources.Strings.YouDidNotSelectAnyPricingProfile, shown);
                // The error list holds exactly one entry, and its message is the text the user
                // saw.
                Assert.Equal(new[] { shown }, errors.Select(e => e.Message));
            }
        }
    }
}
