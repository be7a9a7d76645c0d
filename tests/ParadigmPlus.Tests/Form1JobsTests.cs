/*
 * Drives Form1's quote commands from their UI entry points. These are the toolbar's copy button,
 * custom-region events published through the framework's event aggregator, label edits and the
 * context menu of the project tree, and the Tools menu's local-database password dialog. Protected
 * handlers such as ToolBar.OnButtonClick and TreeView.OnAfterLabelEdit are invoked through
 * reflection to stand in for the user. Results are read back from the quote control's current
 * quote, from the local store, and from a mocked remote data access.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Moq;
using TormeVex.Quotation;
using WeltaRia.ClientApplication;
using WeltaRia.ClientApplication.CustomUI;
using Xunit;
using ZALDETIA.IDataAccess;

namespace ParadigmPlus.Tests
{
    /// <summary>The toolbar's copy, the custom regions' copy and refresh, the tree's rename and reset of the last update, and the local database's password.</summary>
    public partial class Form1Tests
    {
        /// <summary>
        /// Looks the quote control up by its control name on each access.
        /// </summary>
        QuoteControl Tabs
        {
            get { return (QuoteControl)m_oForm.Controls["m_oQuoteControl"]; }
        }

        [Fact]
        public void TheToolbarsCopyQuoteCopiesTheQuoteOnScreen()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            ToolBar oToolBar = (ToolBar)m_oForm.Controls["toolBar1"];

            // OnButtonClick is protected, so reflection raises a click on the first toolbar
            // button. The FormNewQuote it opens is given the copy's name and OK.
            InDialog<FormNewQuote>(() => typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oToolBar, new object[] { new ToolBarButtonClickEventArgs(oToolBar.Buttons[0]) }), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Windows, copy";
                oDialog.DialogResult = DialogResult.OK;
            });
            // The copy becomes the current quote on screen, so its ID comes from the quote
            // control.
            clsQuotation oCopy = LoadLocal(Tabs.CurrentQuote.QuotationID);
            Assert.NotEqual(oQuote.QuotationID, oCopy.QuotationID);
            Assert.Equal("Windows, copy", oCopy.QuotationName);
        }

        [Fact]
        public void ACustomRegionsCopyTakesTheLinesOfItsOptionsAndReturnsTheCopy()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            // Only the second line's ID is listed, so the copy should hold just the Casement line.
            var oArgs = new CopyQuoteFromCustomRegionEventArgs
            {
                OriginalQuoteID = oQuote.QuotationID,
                Options = new ZALDETIA.QuoteManagement.QuoteCopyOptions { LineItemMastersToCopy = new System.Collections.Generic.List<Guid> { oQuote.LineItemMasters[1].LineItemMasterID } }
            };
            // Publishing the event makes the form run the copy, answered with OK on FormNewQuote.
            // The new quote's ID comes back in oArgs.Result.
            InDialog<FormNewQuote>(() => m_oProgrammingPoints.GetCustomUIFrameworkInstance().GlobalEventAggregator.GetEvent<CopyQuoteFromCustomRegionEvent>().Publish(oArgs),
                oDialog => oDialog.DialogResult = DialogResult.OK);
            Assert.Equal("Casement", LoadLocal(oArgs.Result).LineItemMasters.Single().Description);
        }

        [Fact]
        public void ACustomRegionsRefreshRedisplaysTheQuoteOnScreenAndMarksItChanged()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            bool bDirty = false;
            // bDirty starts false, so the final check proves the quote raised a dirty
            // notification.
            Tabs.CurrentQuote.SetQuoteDirty += (dirty, quote) => bDirty = dirty;
            Tabs.CurrentQuote.QuotationName = "Windows, renamed";
            Tabs.CurrentQuote.LineItemMasters[1].Description = "Casement, tempered";

            // The refresh carries empty args. The tab title and the line list must then be rebuilt
            // from the unsaved edits made just above.
            m_oProgrammingPoints.GetCustomUIFrameworkInstance().GlobalEventAggregator.GetEvent<RefreshQuoteDisplayFromCustomRegionEvent>().Publish(new RefreshQuoteDisplayFromCustomRegionEventArgs());
            // The tab title joins the project name and the quote name with " - ".
            Assert.Equal("Lake house - Windows, renamed", Tabs.SelectedTab.Text);
            Assert.Equal(new[] { "Picture window", "Casement, tempered" }, ((ListView)Tabs.SelectedTab.Controls["Lines"]).Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text));
            Assert.True(bDirty);
        }

        [Fact]
        public void ACustomRegionsRefreshTurnsTheCADButtonOffWithTheLinesSelectionCleared()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            // Every line gets serialized drawing primes before a line is selected, and in that
            // state the CAD item is found enabled.
            foreach (clsLineItemMaster oLine in Tabs.CurrentQuote.LineItemMasters)
                oLine.SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new ZALDETIA.Controls.RenderControl.Primes.PrimeContainerList { new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer() });
            ((ListView)Tabs.SelectedTab.Controls["Lines"]).Items[1].Selected = true;
            // The CAD item sits on the selected tab's only ToolStrip.
            ToolStripItem oCAD = Tabs.SelectedTab.Controls.OfType<ToolStrip>().Single().Items["CAD"];
            Assert.True(oCAD.Enabled);

            // The region deletes the selected line and asks for the quote to be shown again: no line is selected then.
            Tabs.CurrentQuote.DeleteLineItemMaster(Tabs.CurrentQuote.LineItemMasters[1]);
            m_oProgrammingPoints.GetCustomUIFrameworkInstance().GlobalEventAggregator.GetEvent<RefreshQuoteDisplayFromCustomRegionEvent>().Publish(new RefreshQuoteDisplayFromCustomRegionEventArgs());
            Assert.Empty(((ListView)Tabs.SelectedTab.Controls["Lines"]).SelectedItems);
            Assert.False(oCAD.Enabled);
        }

        [Fact]
        public void AProjectRenamedInTheTreeRenamesItsOpenQuote()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            // The quote must be among the tree's recent quotes, so its "Lake house" project node
            // exists to be renamed.
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));

            // OnAfterLabelEdit is protected on TreeView. Invoking it with a new label stands in
            // for the user finishing an edit of the project node.
            typeof(TreeView).GetMethod("OnAfterLabelEdit", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oTree, new object[] { new NodeLabelEditEventArgs(oTree.Nodes["Lake house"], "Barn") });
            Assert.Equal("Barn", Tabs.CurrentQuote.ProjectName);
            Assert.Equal("Barn - Windows (opened)", Tabs.SelectedTab.Text);

            // A read-only quote keeps its project for a user who may not modify read-only quotes.
            Tabs.CurrentQuote.ReadOnly = true;
            typeof(TreeView).GetMethod("OnAfterLabelEdit", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oTree, new object[] { new NodeLabelEditEventArgs(oTree.Nodes["Barn"], "Cabin") });
            // The node is looked up under its new name, Barn, and the rename to Cabin is refused.
            Assert.Equal("Barn", Tabs.CurrentQuote.ProjectName);
        }

        [Fact]
        public void ResetLastUpdateFromTheTreeResetsTheServersTimeOnceTheUserAgrees()
        {
            // The mocked remote data access records calls to SetLastUpdateTime, so no server is
            // needed.
            Mock<ARemoteDataAccessSQL> oServer = new Mock<ARemoteDataAccessSQL>();
            m_oAppObject.RemoteDataAccessSQL = oServer.Object;
            clsQuotation oQuote = SaveQuote(QuoteStatus.Open);
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });
            // Selecting the quote's node under its project makes the context menu act on that
            // quote.
            oTree.SelectedNode = oTree.Nodes["Lake house"].Nodes[0];
            // The reset command is picked by position, as the fifth context-menu item.
            ToolStripItem oReset = oTree.ContextMenuStrip.Items[4];

            // Answering No to the confirmation must leave the server untouched.
            Answer(oReset.PerformClick, DialogResult.No);
            oServer.Verify(s => s.SetLastUpdateTime(It.IsAny<Guid>(), It.IsAny<DateTime>(), It.IsAny<bool>(), It.IsAny<string>()), Times.Never());
            // After Yes a second box follows, which the outer Answer closes with OK. The server's
            // time must then be set once to DateTime.MinValue with the note "Reset
            // ServerLastUpdate".
            Answer(() => Answer(oReset.PerformClick, DialogResult.Yes), DialogResult.OK);
            oServer.Verify(s => s.SetLastUpdateTime(oQuote.QuotationID, DateTime.MinValue, true, "Reset ServerLastUpdate"), Times.Once());
        }

        [Fact]
        public void TheLocalDatabasesPasswordIsRefusedWhenItsConfirmationDiffers()
        {
            MenuItem oTools = m_oForm.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Tools");
            InDialog<FormSetLocalDBPwd>(() => oTools.MenuItems[0].PerformClick(), oDialog =>
            {
                // The first two text boxes, in control order, are taken as the password and its
                // confirmation.
                TextBox[] oBoxes = oDialog.Controls.OfType<TextBox>().ToArray();
                oBoxes[0].Text = "one";
                oBoxes[1].Text = "two";
                // OK with differing entries shows the mismatch message and leaves DialogResult at
                // None. The dialog therefore stays open until Cancel closes it.
                Assert.Equal("The passwords do not match.", Answer(oDialog.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick, DialogResult.OK));
                Assert.Equal(DialogResult.None, oDialog.DialogResult);
                oDialog.CancelButton.PerformClick();
            });
        }
    }
}
