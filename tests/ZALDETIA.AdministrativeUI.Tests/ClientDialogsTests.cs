/*
 * Drives three client dialogs through their own controls: choosing one of several duplicate
 * clients, checking a card number and expiry date, and refusing a company name another company of
 * the same client already uses. Each test builds a dialog and shows it, fills its boxes by control
 * name, and clicks its buttons. It then checks the DialogResult, the value handed back and the
 * text of any message box raised.
 */
using System;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.GeneralUI;

namespace ZALDETIA.AdministrativeUI.Tests
{
    /// <summary>The rules of the client form's dialogs (ClientDialogs/), through the dialogs' own buttons.</summary>
    public class ClientDialogsTests
    {
        /// <summary>
        /// Searches the whole control tree, nested containers included. An unknown name throws
        /// IndexOutOfRangeException and a control of another type throws InvalidCastException.
        /// </summary>
        private static T Find<T>(Control form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        [Fact]
        public void OnlyAChosenDuplicateIsOpenedAndItsClientHandedBack()
        {
            DuplicateClient first = new DuplicateClient { ClientID = Guid.NewGuid(), ClientName = "Acme" };
            DuplicateClient second = new DuplicateClient { ClientID = Guid.NewGuid(), ClientName = "Acme Windows" };
            using (FormDuplicateClient form = new FormDuplicateClient())
            {
                form.Initialize(new DuplicateClientList { first, second });
                // Shown first because Button.PerformClick does nothing unless the button can be
                // selected, which needs a visible form.
                form.Show();
                Button open = Find<Button>(form, "butOpen");
                // Open stays disabled until a duplicate is selected.
                Assert.False(open.Enabled);

                // Selects the second entry, "Acme Windows", so JumpToClientID must be its ID and
                // not the first's.
                Find<ListView>(form, "listDuplicates").Items[1].Selected = true;
                open.PerformClick();

                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.Equal(second.ClientID, form.JumpToClientID);
            }
        }

        [Fact]
        public void ACardNumberFailingItsCheckDigitOrAPastDateIsRefusedAndAValidCardAccepted()
        {
            using (formCreditCardEntry form = new formCreditCardEntry(true, false, false, true, true, false, false, false))
            {
                form.Show();
                Button ok = Find<Button>(form, "butOK");
                // Differs from the accepted number below only in its last digit. The date is two
                // years ahead so that only the number can fail.
                Find<TextBox>(form, "textCardNumber").Text = "4111 1111 1111 1112";
                Find<TextBox>(form, "textExpirationDate").Text = DateTime.Today.AddYears(2).ToString("MM/yy");
                Assert.Equal("The card number is not valid.", MessageBoxCloser.Run(() => ok.PerformClick()));

                Find<TextBox>(form, "textCardNumber").Text = "4111 1111 1111 1111";
                // A number that passes, with a past MM/yy date, so only the date can fail.
                Find<TextBox>(form, "textExpirationDate").Text = "01/20";
                Assert.Equal("The expiration date is not valid (MM/YY).", MessageBoxCloser.Run(() => ok.PerformClick()));
                Assert.NotEqual(DialogResult.OK, form.DialogResult);

                Find<TextBox>(form, "textExpirationDate").Text = DateTime.Today.AddYears(2).ToString("MM/yy");
                ok.PerformClick();
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void ACompanyIsRefusedTheNameAnotherOfTheClientsCompaniesHas()
        {
            TwoStepCompanyData other = new TwoStepCompanyData { CompanyID = Guid.NewGuid(), CompanyName = "North Branch" };
            TwoStepCompanyData company = new TwoStepCompanyData { CompanyID = Guid.NewGuid() };
            using (CompanyInfo form = new CompanyInfo(null, ref company, null, null, new TwoStepCompanyDataList { other, company }, null))
            {
                form.Show();
                // Lower case, so the clash with "North Branch" is found regardless of case.
                Find<TextBox>(form, "textName").Text = "north branch";
                Assert.Equal("Another company of this client has that name.", MessageBoxCloser.Run(() => Find<Button>(form, "butOK").PerformClick()));
                // A refused name is not written to the company passed by ref.
                Assert.Null(company.CompanyName);

                Find<TextBox>(form, "textName").Text = "South Branch";
                Find<Button>(form, "butOK").PerformClick();
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
            // Checked after the form is disposed: the accepted name stays on the caller's object.
            Assert.Equal("South Branch", company.CompanyName);
        }
    }
}
