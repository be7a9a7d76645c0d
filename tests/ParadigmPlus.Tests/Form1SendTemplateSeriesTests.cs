/*
 * Tests three Form1 paths as part of the Form1Tests class: a send published on the custom UI's
 * event aggregator, a copy of a quote that has a template child, and an alternate made by a series
 * change. Each test stores its quote in the local database with SaveQuoteWithLines. Each then
 * reloads it with LoadLocal, so the assertions check what the local store kept rather than the
 * objects held in memory. The template test rewrites the config file and signs in a second
 * application object, whose remote data access is a Moq mock that accepts only one template name.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Moq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ClientApplication;
using WeltaRia.ClientApplication.CustomUI;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.GlobalChanges;
using ZALDETIA.IDataAccess;

namespace ParadigmPlus.Tests
{
    /// <summary>A custom region's send, the copy of a quote with its template and an alternate's series change.</summary>
    public partial class Form1Tests
    {
        /// <summary>
        /// The send is reached only through the aggregator's event, and its handler reports on the
        /// args object. WasSendSuccessful is read straight after Publish, so the handler must have
        /// run by the time Publish returns.
        /// </summary>
        [Fact]
        public void ACustomRegionsSendSavesTheQuoteAndUploadsIt()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            // The rename is made in memory only. The reloaded name asserted below shows that the
            // send saved the quote locally before it was uploaded.
            oQuote.QuotationName = "Windows, sent";
            // A line deleted before the send stays deleted, as GarvaFen's delete and save of a line keep it.
            oQuote.DeleteLineItemMaster(oQuote.LineItemMasters[0]);
            var oArgs = new SendQuoteFromCustomRegionEventArgs { Options = new BaseQuoteProgrammingPointParams(m_oAppObject, oQuote) };
            m_oProgrammingPoints.GetCustomUIFrameworkInstance().GlobalEventAggregator.GetEvent<SendQuoteFromCustomRegionEvent>().Publish(oArgs);
            Assert.True(oArgs.WasSendSuccessful);
            Assert.Equal("Windows, sent", LoadLocal(oQuote.QuotationID).QuotationName);
            // SaveQuoteWithLines stores "Picture window" then "Casement". The first was deleted
            // before the send, so after reloading only "Casement" is left.
            Assert.Equal(new[] { "Casement" }, LoadLocal(oQuote.QuotationID).LineItemMasters.Select(l => l.Description));
            // The quote was first stored with ZALDETIASync. Finding that bit again after the send
            // shows the quote ends marked as synced, not as changed.
            Assert.Equal(LocalQuoteDirtyBit.ZALDETIASync, m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(oQuote.QuotationID));
        }

        [Fact]
        public void ACopyOfAQuoteWithATemplateCopiesTheTemplateUnderTheCopyOnceTheTemplateIsSaved()
        {
            // Inserts the attributes right after the text "<settings ", so the config file must
            // contain that text. UseQuoteTemplates turns templates on, and the singular name
            // "contract" is why the prompt asserted below speaks of "contract options". The file
            // stays rewritten on disk after the test.
            string sConfig = Path.Combine(Path.GetDirectoryName(typeof(Form1Tests).Assembly.Location), "BraberenIP.config");
            File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace("<settings ", "<settings UseQuoteTemplates=\"true\" SystemNameTemplateSingular=\"contract\" "));
            LoginState eState;
            // The application object built in the constructor read the config before this rewrite,
            // so a second sign-in is needed for template support.
            clsApplicationObject oAppObject = Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState);
            // The template right is granted only to this second user, whose form makes the copy.
            oAppObject.User.SecurityXML = "<ZALDETIASecurity><CanCreateTemplates value=\"1\" /></ZALDETIASecurity>";
            Mock<ARemoteDataAccessSQL> oServer = new Mock<ARemoteDataAccessSQL>();
            // Only a template named "Spring contract" gets true. Any other call falls to the loose
            // mock's default, false for a bool.
            oServer.Setup(s => s.SaveTemplate(It.Is<clsTemplate>(t => t.Name == "Spring contract"))).Returns(true);
            oAppObject.RemoteDataAccessSQL = oServer.Object;
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            clsQuotation oTemplate = oQuote.CreateChildQuote(ChildQuoteTypes.Template, true);
            oTemplate.QuotationName = "Windows contract";
            Assert.True(ZALDETIA.HelperClasses.QuoteHelper.SaveChildQuote(oQuote, oTemplate, m_oAppObject, new WeltaRia.SimpleQuoteOperations(m_oAppObject), m_oProgrammingPoints));

            // A fresh form on the second application object, disposed when the block ends.
            using (Form1 oForm = new Form1(oAppObject, m_oProgrammingPoints))
            {
                oForm.Show();
                Guid gCopy = Guid.Empty;
                int iNewQuotes = 0;
                // Answer runs the copy and answers each dialog with the callback, returning the
                // texts it saw. iNewQuotes tells the two FormNewQuote dialogs apart: the first (0)
                // names the copy, the second names the copied template.
                var seen = MessageBoxCloser.Answer(() => gCopy = oForm.OnCopyQuote(oQuote.QuotationID), oDialog =>
                {
                    if (oDialog is FormNewQuote)
                        oDialog.Controls["QuoteName"].Text = iNewQuotes++ == 0 ? "Windows copy" : "Contract copy";
                    if (oDialog is FormCreateTemplate)
                    {
                        // Gets the name the mock accepts. Clicking the accept button lets the
                        // dialog set its own DialogResult, which is then handed back as the
                        // answer.
                        oDialog.Controls["TemplateName"].Text = "Spring contract";
                        ((Button)oDialog.AcceptButton).PerformClick();
                        return oDialog.DialogResult;
                    }
                    // The box asks whether to make a template; the load boxes close on their own.
                    return oDialog is FormNewQuote ? DialogResult.OK : oDialog.GetType().Name == "MessageBoxForm" ? DialogResult.Yes : DialogResult.None;
                });
                // Expected order: the copy's name, the prompt answered Yes, the template dialog,
                // then the copied template's name. Texts equal to "Quotes" are filtered out first.
                Assert.Equal(new[] { "New Quote", "Would you like to copy all contract options and create a new contract?", "Create Template", "New Quote" }, seen.Where(s => s != "Quotes"));
                // The saved template carries the copy's ID, so the server copy of the template
                // belongs to the copy and not to the original.
                oServer.Verify(s => s.SaveTemplate(It.Is<clsTemplate>(t => t.QuoteID == gCopy)), Times.Once());
                // The copy has exactly one child, and it is a template named as the second
                // FormNewQuote was filled.
                QuoteRelationShip oCopiedTemplate = LoadLocal(gCopy).ChildQuotes.Single();
                Assert.Equal(ChildQuoteTypes.Template, oCopiedTemplate.ChildType);
                Assert.Equal("Contract copy", LoadLocal(oCopiedTemplate.ChildID).QuotationName);
                // The original still has exactly one child, its own template, untouched by the
                // copy.
                Assert.Equal(oTemplate.QuotationID, LoadLocal(oQuote.QuotationID).ChildQuotes.Single().ChildID);
                // The tree shows the copied template under the copy only.
                TreeNode oProject = ((ProjectControl)oForm.Controls["projectControl1"]).Nodes["Lake house"];
                // The copied template is not a direct child of the project node. It is the single
                // child of the node whose Guid tag is the copy's ID.
                Assert.DoesNotContain(oProject.Nodes.Cast<TreeNode>(), n => n.Text == "Contract copy");
                Assert.Equal("Contract copy", oProject.Nodes.Cast<TreeNode>().Single(n => (Guid)n.Tag == gCopy).Nodes.Cast<TreeNode>().Single().Text);

                // No: the copy is made without its template.
                seen = MessageBoxCloser.Answer(() => gCopy = oForm.OnCopyQuote(oQuote.QuotationID), oDialog => oDialog is FormNewQuote ? DialogResult.OK
                    : oDialog.GetType().Name == "MessageBoxForm" ? DialogResult.No : DialogResult.None);
                Assert.Contains(seen, text => text.StartsWith("Would you like to copy all contract options"));
                // Answering No still makes the copy, so gCopy is a real ID whose stored quote has
                // no child quotes.
                Assert.NotEqual(Guid.Empty, gCopy);
                Assert.Empty(LoadLocal(gCopy).ChildQuotes);
            }
        }

        [Fact]
        public void AnAlternatesSeriesChangeIsSavedAsTheBrandsSeriesPreference()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            var oOptions = new CreateAlternateOptions
            {
                QuotationName = "Windows, 5000 series",
                ChangeType = CreateAlternateOptions.AlternateChangeTypes.GlobalChangesSeries,
                SeriesChangeOptions = new GlobalSeriesChangeOptions { BrandID = 7, NewSeries = "5000" }
            };
            // No dialog is answered here, so the options passed in alone decide the alternate's
            // name and its series change.
            Assert.True(m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, oOptions));
            // The alternate is found as the original's single child in the local store, then
            // reloaded itself.
            clsQuotation oMade = LoadLocal(LoadLocal(oQuote.QuotationID).ChildQuotes.Single().ChildID);
            // Reopened from the local store, the alternate holds the preference the configurator reads.
            Assert.Equal("5000", oMade.ConfiguratorPreferences.Single(p => p.BrandID == 7 && p.Name == "Series").AnswerName);
        }
    }
}
