/*
 * Tests Form1's quote commands: delete, copy, alternate, reset lock, view XML, open, close, new
 * quote, service orders and the Tools and Customer menus. They drive these through the project
 * tree's menu, the main menu, custom UI events or the form's callbacks directly. The constructor
 * signs in, loads the programming points and shows a Form1, and Dispose closes it and disposes the
 * ProgramTests instance. Quotes are stored straight into the local SQLite database by helpers.
 * Message boxes and dialogs are handled by Answer and InDialog, which poll Application.OpenForms
 * on a Windows Forms timer while the modal call blocks. Results are read back from the local
 * database, the tree's nodes, the tab pages and LaunchRecorder's recorded hook calls.
 */
using System;
using System.Data.Common;
using System.Data.SQLite;
using System.Linq;
using System.Reflection;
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
using ZALDETIA.IDataAccess;

namespace ParadigmPlus.Tests
{
    /// <summary>Form1's quote callbacks, as the project tree calls them, on quotes in the signed-in user's local database.</summary>
    public partial class Form1Tests : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so this instance exists before the
        /// config file is read and signed into. Dispose disposes it after closing the form.
        /// </summary>
        readonly ProgramTests m_oClientFolder = new ProgramTests();
        readonly clsApplicationObject m_oAppObject;
        readonly Form1 m_oForm;
        readonly AProgrammingPoints m_oProgrammingPoints;

        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own sign-in and its
        /// own shown form.
        /// </summary>
        public Form1Tests()
        {
            // One vendor host a process: the vendor's test starts it.
            string sConfig = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(Form1Tests).Assembly.Location), "BraberenIP.config");
            // The attribute text is removed from the config file on disk before the sign-in, so
            // this sign-in reads the config without it.
            System.IO.File.WriteAllText(sConfig, System.IO.File.ReadAllText(sConfig).Replace("AllowUsageAsVendorSystem=\"true\"", ""));
            LoginState eState;
            m_oAppObject = Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState);
            // Loaded from the signed-in application's config and shared with every Form1 the tests
            // create.
            m_oProgrammingPoints = Program.LoadProgrammingPoints(m_oAppObject.AppConfig);
            m_oForm = new Form1(m_oAppObject, m_oProgrammingPoints);
            // Showing the form creates its controls, which the tests then find by name.
            m_oForm.Show();
        }

        public void Dispose()
        {
            m_oForm.Close();
            m_oClientFolder.Dispose();
        }

        /// <summary>
        /// Stores a bare open-or-given-status quote in project "Lake house" with the ZALDETIASync
        /// dirty bit. It then links each ID in Children as its child by inserting QuotesToQuotes
        /// rows directly, bypassing the data access layer. The tests store a child before passing
        /// its ID here.
        /// </summary>
        clsQuotation SaveQuote(QuoteStatus eStatus, params Guid[] Children)
        {
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", Status = eStatus };
            // The quote starts marked as synced, so a later Changed bit can only come from the
            // code under test.
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            foreach (Guid gChild in Children)
            {
                // A new connection and command for each child, both disposed after the single
                // insert.
                using (DbConnection oConnection = m_oAppObject.LocalDataAccess.GetDBConnection())
                using (DbCommand oCommand = oConnection.CreateCommand())
                {
                    oCommand.CommandText = "INSERT INTO QuotesToQuotes (ParentQuoteID, ChildQuoteID) VALUES (@Parent, @Child)";
                    oCommand.Parameters.Add(new SQLiteParameter("@Parent", oQuote.QuotationID));
                    oCommand.Parameters.Add(new SQLiteParameter("@Child", gChild));
                    oCommand.ExecuteNonQuery();
                }
            }
            return oQuote;
        }

        /// <summary>Runs the action, answers the message box it shows and returns the box's text.</summary>
        static string Answer(Action action, DialogResult eAnswer)
        {
            // Stays null if no box with the wanted button appears before action returns.
            string sText = null;
            // The forms open before the action, so the box is taken to be the first open form not
            // in this snapshot.
            Form[] before = Application.OpenForms.Cast<Form>().ToArray();
            // A Windows Forms timer ticks on the UI thread, and a modal box's own message loop
            // keeps that thread pumping. The tick therefore runs while action is blocked inside
            // the box.
            Timer oTimer = new Timer { Interval = 50 };
            oTimer.Tick += (sender, e) =>
            {
                Form oBox = Application.OpenForms.Cast<Form>().FirstOrDefault(f => !before.Contains(f));
                BindingFlags eFlags = BindingFlags.NonPublic | BindingFlags.Instance;
                // Reads the box's private "buttons" field by reflection and matches each button's
                // text, with "&" removed, against the enum's name. For example, DialogResult.Yes
                // matches "&Yes". A form without such a button is left alone, and the next tick
                // looks again.
                Button oButton = oBox == null ? null : ((Button[])oBox.GetType().GetField("buttons", eFlags).GetValue(oBox) ?? new Button[0]).FirstOrDefault(b => b != null && b.Text.Replace("&", "") == eAnswer.ToString());
                if (oButton != null)
                {
                    // Stopped before the click so a later tick cannot act on another form.
                    oTimer.Stop();
                    // The text is read before the click closes the box.
                    sText = (string)oBox.GetType().GetField("msgbox_text", eFlags).GetValue(oBox);
                    oButton.PerformClick();
                }
            };
            oTimer.Start();
            action();
            oTimer.Dispose();
            return sText;
        }

        [Fact]
        public void DeleteQuoteMarksTheQuoteAndItsAlternatesDeletedOnceTheUserAgrees()
        {
            // The alternate is stored first so that its ID can be linked as the quote's child.
            clsQuotation oAlternate = SaveQuote(QuoteStatus.Open);
            clsQuotation oQuote = SaveQuote(QuoteStatus.Open, oAlternate.QuotationID);

            // Through the project tree's menu on the quote's node.
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            // Lists the quote under its project node, which becomes the node selected next.
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });
            oTree.SelectedNode = oTree.Nodes["Lake house"].Nodes[0];
            // Menu item 1 is the delete command.
            ToolStripItem oDelete = oTree.ContextMenuStrip.Items[1];
            // Answering No leaves the quote's status Open.
            Assert.Contains("delete this quote", Answer(oDelete.PerformClick, DialogResult.No));
            Assert.Equal(QuoteStatus.Open, m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(oQuote.QuotationID, false).Status);

            Answer(oDelete.PerformClick, DialogResult.Yes);
            // The project's only quote is gone, so the tree is left with no nodes at all.
            Assert.Empty(oTree.Nodes);
            foreach (Guid gID in new[] { oQuote.QuotationID, oAlternate.QuotationID })
            {
                // The linked alternate is deleted with its parent, though only the parent's node
                // was selected.
                Assert.Equal(QuoteStatus.eDeleted, m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(gID, false).Status);
                // Both now carry Changed instead of the ZALDETIASync bit they were stored with.
                Assert.Equal(LocalQuoteDirtyBit.Changed, m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(gID));
            }
        }

        [Fact]
        public void TheProjectTreesMenuActsOnTheQuoteRightClicked()
        {
            clsQuotation oFirst = SaveQuote(QuoteStatus.Open);
            clsQuotation oSecond = SaveQuote(QuoteStatus.Open);
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oFirst.QuotationID, oSecond.QuotationID });
            // The project node is selected, not a quote, so the delete must act on the node under
            // the click rather than on the selection.
            oTree.SelectedNode = oTree.Nodes["Lake house"];

            // A right click on the second quote's node (the mouse as the window hands it to the tree; Mono opens the menu
            // between the press and the release), then Delete Quote.
            System.Drawing.Rectangle oBounds = oTree.Nodes["Lake house"].Nodes[1].Bounds;
            // A point 2 pixels inside the second quote node's left edge, at half its height.
            MouseEventArgs oClick = new MouseEventArgs(MouseButtons.Right, 1, oBounds.X + 2, oBounds.Y + oBounds.Height / 2, 0);
            // OnMouseDown and OnMouseUp are protected, so they are invoked by reflection on the
            // tree.
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(oTree, new object[] { oClick });
            oTree.ContextMenuStrip.Show(oTree, oClick.Location);
            typeof(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(oTree, new object[] { oClick });
            // With a project node selected the quote items are disabled, as the next test checks.
            // Being enabled here shows the right click moved the menu's target to the quote.
            Assert.True(oTree.ContextMenuStrip.Items[1].Enabled);
            Answer(oTree.ContextMenuStrip.Items[1].PerformClick, DialogResult.Yes);
            Assert.Equal(QuoteStatus.eDeleted, m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(oSecond.QuotationID, false).Status);
            // The first quote, never clicked, is still open.
            Assert.Equal(QuoteStatus.Open, m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(oFirst.QuotationID, false).Status);
        }

        [Fact]
        public void TheProjectTreesMenuOnAProjectOffersRenameProjectAlone()
        {
            clsQuotation oQuote = SaveQuote(QuoteStatus.Open);
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });

            // The quote commands (Delete, View XML, Reset Lock...) act on a quote: on a project's node they have none.
            foreach (TreeNode oNode in new[] { oTree.Nodes["Lake house"], oTree.Nodes["Lake house"].Nodes[0] })
            {
                oTree.SelectedNode = oNode;
                // The menu is shown for each selection so that its item states reflect that node.
                oTree.ContextMenuStrip.Show(oTree, System.Drawing.Point.Empty);
                ToolStripItem[] oItems = oTree.ContextMenuStrip.Items.Cast<ToolStripItem>().ToArray();
                Assert.True(oItems[0].Enabled);
                // Item 0 is enabled on both nodes. Every other item is enabled exactly when the
                // node's Tag is a Guid, which quote nodes carry and project nodes do not.
                Assert.All(oItems.Skip(1), i => Assert.Equal(oNode.Tag is Guid, i.Enabled));
                // Closed before the next node is selected and the menu shown again.
                oTree.ContextMenuStrip.Close();
            }
        }

        [Fact]
        public void ASuggestionFromACustomRegionRunsTheProgrammingPointOnTheQuote()
        {
            clsQuotation oQuote = SaveQuote(QuoteStatus.Open);
            var oEvent = m_oProgrammingPoints.GetCustomUIFrameworkInstance().GlobalEventAggregator.GetEvent<SuggestionTriggeredActionFromCustomRegionEvent>();
            var oArgs = new SuggestionTriggeredActionFromCustomRegionEventArgs { OriginalQuoteID = oQuote.QuotationID, SuggestionInformation = new SuggestionInformation() };
            oEvent.Publish(oArgs);
            Assert.True(oArgs.Result);
            // LaunchRecorder holds the quote ID the programming point was run with.
            Assert.Equal(oQuote.QuotationID, LaunchRecorder.SuggestionQuote);

            // The programming point's refusal is the region's result.
            oArgs = new SuggestionTriggeredActionFromCustomRegionEventArgs { OriginalQuoteID = oQuote.QuotationID };
            oEvent.Publish(oArgs);
            Assert.False(oArgs.Result);
        }

        [Fact]
        public void ACustomerMenuEntryRunsBetweenTheProgrammingPointsHooksAndShowsTheQuotesItCreated()
        {
            // The first entry under the "&Customer" menu.
            MenuItem oEntry = m_oForm.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Customer").MenuItems[0];
            Assert.Equal("Delayed Release", oEntry.Text);
            oEntry.PerformClick();

            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            // The entry created a quote that the recorder saw, and the tree lists it first under a
            // "Delayed release" project node.
            Assert.Equal(LaunchRecorder.CreatedQuote, oTree.Nodes["Delayed release"].Nodes[0].Tag);
            // The hooks were handed a SimpleQuoteOperations.
            Assert.IsType<WeltaRia.SimpleQuoteOperations>(LaunchRecorder.QuoteOperations);
        }

        [Fact]
        public void ResetLockUnlocksAQuoteOnTheServerUnlessItIsPending()
        {
            // A loose mock that records calls and returns defaults, so ForceUnlockQuote can be
            // verified.
            Mock<ARemoteDataAccessSQL> oServer = new Mock<ARemoteDataAccessSQL>();
            m_oAppObject.RemoteDataAccessSQL = oServer.Object;
            clsQuotation oPending = SaveQuote(QuoteStatus.PendingVerification);
            clsQuotation oQuote = SaveQuote(QuoteStatus.Open);

            // A pending quote gets this exact message with only an OK button, and no unlock is
            // tried.
            Assert.Equal("This quote is currently PendingVerification and cannot be unlocked.", Answer(() => m_oForm.OnResetQuoteLock(oPending.QuotationID), DialogResult.OK));
            Assert.Contains("Do you want to unlock this quote?", Answer(() => m_oForm.OnResetQuoteLock(oQuote.QuotationID), DialogResult.No));
            // Neither the pending quote nor the declined one reached the server.
            oServer.Verify(s => s.ForceUnlockQuote(It.IsAny<Guid>(), It.IsAny<bool>()), Times.Never());

            // Both timers poll at once. The outer Answer waits for an OK button, so it skips the
            // Yes/No box that the inner Answer clicks Yes on. The outer one then clicks OK on the
            // box that follows.
            Answer(() => Answer(() => m_oForm.OnResetQuoteLock(oQuote.QuotationID), DialogResult.Yes), DialogResult.OK);
            // Only the agreed unlock reached the server, with this quote's ID and true.
            oServer.Verify(s => s.ForceUnlockQuote(oQuote.QuotationID, true), Times.Once());

            // The XML is shown only for a quote open in the window.
            Assert.Equal("XML can only be viewed for a quote that is open.", Answer(() => m_oForm.OnViewQuoteXML(oQuote.QuotationID), DialogResult.OK));
        }

        /// <summary>Runs the action, which shows a dialog of type T, inspects the dialog and closes it.</summary>
        static void InDialog<T>(Action action, Action<T> inspect) where T : Form
        {
            // Failures in inspect are caught inside the tick and rethrown after action returns, so
            // an assertion inside inspect fails the test itself.
            Exception oFailure = null;
            bool bShown = false;
            Timer oTimer = new Timer { Interval = 50 };
            oTimer.Tick += (sender, e) =>
            {
                // Only a visible dialog counts, so a form of type T that exists but is not yet
                // shown is waited for.
                T oDialog = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (oDialog != null)
                {
                    oTimer.Stop();
                    bShown = true;
                    try { inspect(oDialog); }
                    catch (Exception ex) { oFailure = ex; }
                    // Closing a modal dialog ends its ShowDialog. If inspect set no DialogResult,
                    // Windows Forms makes it Cancel, which is how an empty inspect cancels.
                    oDialog.Close();
                }
            };
            oTimer.Start();
            action();
            oTimer.Dispose();
            if (oFailure != null)
                throw oFailure;
            // Fails a test whose action returned without ever showing a T.
            Assert.True(bShown);
        }

        [Fact]
        public void TheToolsMenuShowsTheServersFaxQueueAndSetsTheDefaultView()
        {
            Mock<ARemoteDataAccessSQL> oServer = new Mock<ARemoteDataAccessSQL>();
            m_oAppObject.RemoteDataAccessSQL = oServer.Object;
            // The pending fax queue is asked for with an empty Guid and returns one fax.
            oServer.Setup(s => s.GetFaxQueueForDisplay(Guid.Empty, FaxStatuses.Pending)).Returns(new FaxQueueDataList { new FaxQueueData { FaxNumber = "555-0100", TryCount = 2 } });
            oServer.Setup(s => s.GetAllBraberenViews(false)).Returns(new BraberenViewDBList { new BraberenViewDB { ViewID = 7, Name = "By client", BraberenViewType = BraberenViewTypes.ProjectGrid } });
            MenuItem oTools = m_oForm.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Tools");

            // Tools item 2 opens the fax status. Sub-item 2 shows the number and sub-item 4 the
            // try count.
            InDialog<FormFaxStatus>(() => oTools.MenuItems[2].PerformClick(), oDialog =>
            {
                ListViewItem oFax = oDialog.Controls.OfType<ListView>().Single().Items.Cast<ListViewItem>().Single();
                Assert.Equal("555-0100", oFax.SubItems[2].Text);
                Assert.Equal("2", oFax.SubItems[4].Text);
            });
            // Tools item 1 opens the view manager. The only view (ID 7) is selected, then made the
            // default.
            InDialog<ManageBraberenViews>(() => oTools.MenuItems[1].PerformClick(), oDialog =>
            {
                oDialog.Controls.OfType<ListView>().Single().Items[0].Selected = true;
                oDialog.Controls.OfType<FlowLayoutPanel>().Single().Controls.OfType<Button>().Single(b => b.Text == "Set Default").PerformClick();
            });
            // The default is set with the selected view's ID, its type and true.
            oServer.Verify(s => s.SetBraberenviewDefaultFlag(7, BraberenViewTypes.ProjectGrid, true), Times.Once());
            // The fax queue was fetched exactly once, by the fax status dialog.
            oServer.Verify(s => s.GetFaxQueueForDisplay(Guid.Empty, FaxStatuses.Pending), Times.Once());
        }
    
        [Fact]
        public void AQuoteOpensFromTheProjectTreeWithItsLines()
        {
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuotationName = "Windows", Status = QuoteStatus.Open };
            // The line's drawing, as the configurator saves it, kept by the local store.
            oQuote.AddLineItemMaster(new clsLineItemMaster(1) { Description = "Picture window", Quantity = 2, SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new ZALDETIA.Controls.RenderControl.Primes.PrimeContainerList { new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer() }) });
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });

            // A double-click on the quote's node.
            typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oTree, new object[] { new TreeNodeMouseClickEventArgs(oTree.Nodes["Lake house"].Nodes[0], MouseButtons.Left, 2, 0, 0) });
            // The opened quote's page is the selected tab.
            TabPage oPage = ((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab;
            // Redisplayed after the programming points' AfterQuoteOpen renamed it.
            Assert.Equal("Lake house - Windows (opened)", oPage.Text);
            ListViewItem oLine = ((ListView)oPage.Controls["Lines"]).Items.Cast<ListViewItem>().Single();
            // The first three sub-items are the line number, the description and the quantity.
            Assert.Equal(new[] { "1", "Picture window", "2" }, oLine.SubItems.Cast<ListViewItem.ListViewSubItem>().Take(3).Select(i => i.Text));
            // The custom UI's toolstrip (TorraTo's CAD button) acts on the selected lines.
            ToolStripItem oCAD = oPage.Controls.OfType<ToolStrip>().Single().Items["CAD"];
            // The CAD button is disabled until a line is selected.
            Assert.False(oCAD.Enabled);
            oLine.Selected = true;
            Assert.True(oCAD.Enabled);
            // Now open, so its XML shows.
            InDialog<FormViewMessage>(() => m_oForm.OnViewQuoteXML(oQuote.QuotationID), oDialog =>
            {
                Assert.Contains("Picture window", oDialog.Controls[0].Text);
                // The dialog is cancelled inside inspect, before InDialog's own Close.
                oDialog.CancelButton.PerformClick();
            });

            // The programming points' BeforeQuoteOpen refuses a quote.
            clsQuotation oRefused = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuotationName = "Refused", Status = QuoteStatus.Open };
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oRefused, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            // The refused open returns false and leaves the earlier quote's page selected.
            Assert.False(m_oForm.Current_OpenQuote(oRefused.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            Assert.Equal(oPage, ((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab);
        }

        [Fact]
        public void FileCloseQuoteRunsTheProgrammingPointsHookAndTakesTheQuoteOffTheScreen()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            QuoteControl oTabs = (QuoteControl)m_oForm.Controls["m_oQuoteControl"];
            // Reset so that the assert below shows this close recorded the quote.
            LaunchRecorder.ClosedQuote = Guid.Empty;

            // Close Quote is found under the first main menu.
            m_oForm.Menu.MenuItems[0].MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Close Quote").PerformClick();
            Assert.Equal(oQuote.QuotationID, LaunchRecorder.ClosedQuote);
            Assert.Empty(oTabs.TabPages);
            // Opened again, it is loaded again from the local database.
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            // The stored name is "Windows", so the suffix appears once more after a fresh load.
            Assert.Equal("Windows (opened)", oTabs.CurrentQuote.QuotationName);
        }

        [Fact]
        public void AtTheStartTheProjectTreeListsTheLocalQuotesWithTheirAlternatesUnderThem()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            clsQuotation oAlternate = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuotationName = "Windows, vinyl", Status = QuoteStatus.Open };
            oAlternate.ParentQuotes.Add(new QuoteRelationShip { ParentID = oQuote.QuotationID, ChildID = oAlternate.QuotationID, ChildType = ChildQuoteTypes.OPTION_QUOTE });
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oAlternate, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            // An alternate of the alternate shows under it.
            clsQuotation oSecond = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuotationName = "Windows, vinyl, white", Status = QuoteStatus.Open };
            oSecond.ParentQuotes.Add(new QuoteRelationShip { ParentID = oAlternate.QuotationID, ChildID = oSecond.QuotationID, ChildType = ChildQuoteTypes.OPTION_QUOTE });
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oSecond, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            clsQuotation oDeleted = SaveQuoteWithLines("Doors");
            // The deleted quote must not show when the tree is built.
            m_oAppObject.LocalDataAccess.DeleteQuote(oDeleted.QuotationID);

            // A new form builds its tree at start-up from the local database, rather than from
            // AddRecentQuotes.
            using (Form1 oForm = new Form1(m_oAppObject, m_oProgrammingPoints))
            {
                oForm.Show();
                // One project with one top-level quote, so neither alternate is listed at the top
                // and the deleted "Doors" is absent.
                TreeNode oNode = ((ProjectControl)oForm.Controls["projectControl1"]).Nodes.Cast<TreeNode>().Single().Nodes.Cast<TreeNode>().Single();
                Assert.Equal(oQuote.QuotationID, oNode.Tag);
                Assert.Equal(oAlternate.QuotationID, oNode.Nodes.Cast<TreeNode>().Single().Tag);
                // The alternate's own alternate hangs one level further down, under the first
                // alternate's node.
                Assert.Equal(oSecond.QuotationID, oNode.Nodes[0].Nodes.Cast<TreeNode>().Single().Tag);
            }
        }

        [Fact]
        public void ANewQuoteIsNamedSavedShownInTheTreeAndOpened()
        {
            Guid gQuoteID = Guid.Empty;
            InDialog<FormNewQuote>(() => gQuoteID = m_oForm.CreateNewQuote(), oDialog =>
            {
                oDialog.Controls["ProjectName"].Text = "Barn";
                oDialog.Controls["QuoteName"].Text = "Doors";
                // Setting DialogResult inside inspect is the answer that InDialog's Close then
                // returns.
                oDialog.DialogResult = DialogResult.OK;
            });
            QuoteLimitedInfo oInfo = m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(gQuoteID, false);
            Assert.Equal("Doors", oInfo.QuoteName);
            Assert.Equal(QuoteStatus.Open, oInfo.Status);
            Assert.Equal(gQuoteID, ((ProjectControl)m_oForm.Controls["projectControl1"]).Nodes["Barn"].Nodes[0].Tag);
            // The new quote was also opened, its tab titled by project and quote name.
            Assert.Equal("Barn - Doors (opened)", ((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab.Text);

            // Cancelled, the form makes no quote.
            InDialog<FormNewQuote>(() => gQuoteID = m_oForm.CreateNewQuote(), oDialog => { });
            Assert.Equal(Guid.Empty, gQuoteID);
        }
        [Fact]
        public void ANewQuoteRunsAfterNewQuoteThenTheSaveHooksAndIsNotMadeWhenBeforeQuoteSaveRefuses()
        {
            long lQuotes = CountLocalQuotes();
            // LaunchRecorder's hook list outlives each test instance, so it is cleared first.
            LaunchRecorder.SaveHooks.Clear();
            InDialog<FormNewQuote>(() => m_oForm.CreateNewQuote(), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Doors";
                oDialog.DialogResult = DialogResult.OK;
            });
            // A new quote runs AfterNewQuote before the three save hooks, in this order.
            Assert.Equal(new[] { "AfterNewQuote", "BeforeQuoteSave", "BeforeQuoteSaveEvent", "AfterQuoteSave" }, LaunchRecorder.SaveHooks);
            // Exactly one row was added.
            Assert.Equal(lQuotes + 1, CountLocalQuotes());

            // Preset to a non-empty ID so that the assert shows the call returned Guid.Empty.
            Guid gQuoteID = Guid.NewGuid();
            InDialog<FormNewQuote>(() => gQuoteID = m_oForm.CreateNewQuote(), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Unsaved";
                oDialog.DialogResult = DialogResult.OK;
            });
            Assert.Equal(Guid.Empty, gQuoteID);
            // The refused quote added no row, so the count is unchanged from the first save.
            Assert.Equal(lQuotes + 1, CountLocalQuotes());
        }

        [Fact]
        public void ANewQuoteSavedButRefusedItsOpenStillEndsTheSaveHooks()
        {
            LaunchRecorder.SaveHooks.Clear();
            Guid gQuoteID = Guid.NewGuid();
            InDialog<FormNewQuote>(() => gQuoteID = m_oForm.CreateNewQuote(), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Refused";
                oDialog.DialogResult = DialogResult.OK;
            });
            // The quote was saved, but its open was refused, so no ID comes back.
            Assert.Equal(Guid.Empty, gQuoteID);
            // AfterQuoteSave ends the save state BeforeQuoteSaveEvent began (CydeTro's SavingQuote).
            Assert.Equal(new[] { "AfterNewQuote", "BeforeQuoteSave", "BeforeQuoteSaveEvent", "AfterQuoteSave" }, LaunchRecorder.SaveHooks);
        }

        [Fact]
        public void TheCopyRunsTheSaveHooksAndTheCopyAndTheAlternateAreNotSavedWhenBeforeQuoteSaveRefuses()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            LaunchRecorder.SaveHooks.Clear();
            InDialog<FormNewQuote>(() => m_oForm.OnCopyQuote(oQuote.QuotationID), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Windows, second floor";
                oDialog.DialogResult = DialogResult.OK;
            });
            // A copy runs the same three save hooks as a new quote, without AfterNewQuote.
            Assert.Equal(new[] { "BeforeQuoteSave", "BeforeQuoteSaveEvent", "AfterQuoteSave" }, LaunchRecorder.SaveHooks);
            // Counted after the first copy, so that the refused copy and the refused alternate
            // below must add nothing.
            long lQuotes = CountLocalQuotes();

            Guid gCopy = Guid.NewGuid();
            InDialog<FormNewQuote>(() => gCopy = m_oForm.OnCopyQuote(oQuote.QuotationID), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Unsaved";
                oDialog.DialogResult = DialogResult.OK;
            });
            Assert.Equal(Guid.Empty, gCopy);
            bool bMade = true;
            // With null options, the alternate's dialog is shown and answered.
            InDialog<FormAlternateQuote>(() => bMade = m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null), oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Unsaved";
                oDialog.DialogResult = DialogResult.OK;
            });
            Assert.False(bMade);
            // Neither the refused copy nor the refused alternate added a row.
            Assert.Equal(lQuotes, CountLocalQuotes());
        }

        [Fact]
        public void AServiceOrderIsSavedAsItsQuotesChildOnlyWhenBeforeServiceOrderSaveAllows()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            WeltaRia.SimpleQuoteOperations oSQO = new WeltaRia.SimpleQuoteOperations(m_oAppObject);
            clsQuotation oRefused = oQuote.CreateChildQuote(ChildQuoteTypes.ServiceOrderWithOpenQuantities, true);
            oRefused.QuotationName = "Unsaved";
            // A refused service order returns false, and the hook was given the parent quote's ID.
            Assert.False(ZALDETIA.HelperClasses.QuoteHelper.SaveChildQuote(oQuote, oRefused, m_oAppObject, oSQO, m_oProgrammingPoints));
            Assert.Equal(oQuote.QuotationID, LaunchRecorder.ServiceOrderParent);
            // GetQuoteLimitedInfo returns null because nothing was stored under the refused
            // service order's ID.
            Assert.Null(m_oAppObject.LocalDataAccess.GetQuoteLimitedInfo(oRefused.QuotationID, false));

            clsQuotation oServiceOrder = oQuote.CreateChildQuote(ChildQuoteTypes.ServiceOrderWithOpenQuantities, true);
            Assert.True(ZALDETIA.HelperClasses.QuoteHelper.SaveChildQuote(oQuote, oServiceOrder, m_oAppObject, oSQO, m_oProgrammingPoints));
            // Only the allowed service order is linked as the quote's child.
            Assert.Equal(oServiceOrder.QuotationID, LoadLocal(oQuote.QuotationID).ChildQuotes.Single().ChildID);
            // A template is no service order: the hook doesn't run.
            LaunchRecorder.ServiceOrderParent = Guid.Empty;
            clsQuotation oTemplate = oQuote.CreateChildQuote(ChildQuoteTypes.Template, true);
            oTemplate.QuotationName = "Unsaved";
            Assert.True(ZALDETIA.HelperClasses.QuoteHelper.SaveChildQuote(oQuote, oTemplate, m_oAppObject, oSQO, m_oProgrammingPoints));
            // The template's name is "Unsaved", yet it is saved, because the service order hook
            // never ran for it.
            Assert.Equal(Guid.Empty, LaunchRecorder.ServiceOrderParent);
        }

        clsQuotation SaveQuoteWithLines(string sName)
        {
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuotationName = sName, Status = QuoteStatus.Open };
            oQuote.AddLineItemMaster(new clsLineItemMaster(1) { Description = "Picture window", Quantity = 2 });
            oQuote.AddLineItemMaster(new clsLineItemMaster(2) { Description = "Casement", Quantity = 1 });
            oQuote.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Name=\"RouteCode\" Value=\"R7\" /><customcontrol><CustomQuoteHeader><ServiceTeam>North</ServiceTeam></CustomQuoteHeader></customcontrol></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>" };
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            return oQuote;
        }

        /// <summary>
        /// Builds an empty quote with only the ID and loads the rest into it by reference,
        /// asserting that the load succeeded. Callers can then read the result straight away.
        /// </summary>
        clsQuotation LoadLocal(Guid gQuoteID)
        {
            clsQuotation oQuote = new clsQuotation { QuotationID = gQuoteID };
            Assert.True(m_oAppObject.LocalDataAccess.LoadQuote(ref oQuote, true));
            return oQuote;
        }

        [Fact]
        public void ACopyFromTheProjectTreeIsANewQuoteWithTheLinesInTheLocalDatabase()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });
            oTree.SelectedNode = oTree.Nodes["Lake house"].Nodes[0];
            ToolStripItem oCopy = oTree.ContextMenuStrip.Items.Cast<ToolStripItem>().Single(i => i.Text == "Copy Quote");

            InDialog<FormNewQuote>(oCopy.PerformClick, oDialog =>
            {
                Assert.Equal("Lake house", oDialog.Controls["ProjectName"].Text);
                oDialog.Controls["QuoteName"].Text = "Windows, second floor";
                oDialog.DialogResult = DialogResult.OK;
            });
            // The copy is the project's one node whose tag is not the original's ID.
            TreeNode oCopyNode = oTree.Nodes["Lake house"].Nodes.Cast<TreeNode>().Single(n => (Guid)n.Tag != oQuote.QuotationID);
            clsQuotation oCopied = LoadLocal((Guid)oCopyNode.Tag);
            Assert.Equal("Windows, second floor", oCopied.QuotationName);
            Assert.Equal(QuoteStatus.Open, oCopied.Status);
            Assert.Equal(new[] { "Picture window", "Casement" }, oCopied.LineItemMasters.Select(l => l.Description));
            // The copied lines share no LineItemMasterID with the original's lines, so they are
            // new rows.
            Assert.Empty(oCopied.LineItemMasters.Select(l => l.LineItemMasterID).Intersect(oQuote.LineItemMasters.Select(l => l.LineItemMasterID)));
            // The copy leaves the original's name unchanged in the store.
            Assert.Equal("Windows", LoadLocal(oQuote.QuotationID).QuotationName);
            // The header's fields (QuoteHeaderData/QuoteHeader, each its Value) go with the copy, as the programming points reset them.
            Assert.Contains("<RouteCode Name=\"RouteCode\" Value=\"\" /><customcontrol><CustomQuoteHeader><ServiceTeam>North</ServiceTeam>", oCopied.QuoteHeader.QuoteHeaderXML);
            // The copy is opened on screen.
            Assert.Equal("Lake house - Windows, second floor (opened)", ((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab.Text);
        }

        [Fact]
        public void AnAlternateIsMadeWithTheLinesAndNameChosenInItsDialog()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            ProjectControl oTree = (ProjectControl)m_oForm.Controls["projectControl1"];
            oTree.AddRecentQuotes(new System.Collections.ArrayList { oQuote.QuotationID });
            oTree.SelectedNode = oTree.Nodes["Lake house"].Nodes[0];
            ToolStripItem oAlternate = oTree.ContextMenuStrip.Items.Cast<ToolStripItem>().Single(i => i.Text == "Create Alternate...");

            InDialog<FormAlternateQuote>(oAlternate.PerformClick, oDialog =>
            {
                oDialog.Controls["QuoteName"].Text = "Windows, vinyl";
                ((CheckedListBox)oDialog.Controls["Lines"]).SetItemChecked(1, false);
                oDialog.DialogResult = DialogResult.OK;
            });
            clsQuotation oOpened = ((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).CurrentQuote;
            Assert.Equal("Windows, vinyl (opened)", oOpened.QuotationName);
            clsQuotation oMade = LoadLocal(oOpened.QuotationID);
            Assert.Equal(ChildQuoteTypes.OPTION_QUOTE, oMade.ChildType);
            Assert.Equal("Picture window", oMade.LineItemMasters.Single().Description);
            // The kept line is a new row, not the original's line.
            Assert.NotEqual(oQuote.LineItemMasters[0].LineItemMasterID, oMade.LineItemMasters[0].LineItemMasterID);
            // The original still has both of its lines.
            Assert.Equal(2, LoadLocal(oQuote.QuotationID).LineItemMasters.Count);
            // The local database links it to its quote, under which the tree shows it.
            Assert.Equal(oMade.QuotationID, LoadLocal(oQuote.QuotationID).ChildQuotes.Single().ChildID);
            // The tree shows the alternate as the only child of the original's node.
            Assert.Equal(oMade.QuotationID, oTree.Nodes["Lake house"].Nodes[0].Nodes.Cast<TreeNode>().Single().Tag);
        }

        /// <summary>
        /// Counts every row in the Quotes table by direct SQL, so a refused save shows as an
        /// unchanged count.
        /// </summary>
        long CountLocalQuotes()
        {
            using (DbConnection oConnection = m_oAppObject.LocalDataAccess.GetDBConnection())
            using (DbCommand oCommand = oConnection.CreateCommand())
            {
                oCommand.CommandText = "SELECT COUNT(*) FROM Quotes";
                return Convert.ToInt64(oCommand.ExecuteScalar());
            }
        }

        [Fact]
        public void TheCopyAndTheAlternateAreRefusedByAVendorsCallTheProgrammingPointsAndACancel()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            clsQuotation oRefused = SaveQuoteWithLines("Refused");
            long lQuotes = CountLocalQuotes();

            // While a vendor's system runs a function on the client.
            m_oAppObject.RunningRemoteVendorFunction = true;
            Assert.Equal(Guid.Empty, m_oForm.OnCopyQuote(oQuote.QuotationID));
            Assert.False(m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, new CreateAlternateOptions()));
            // Cleared so that the calls below are not blocked by it.
            m_oAppObject.RunningRemoteVendorFunction = false;

            // The quote named "Refused" is turned away by the programming points, again with no
            // dialog answered.
            Assert.Equal(Guid.Empty, m_oForm.OnCopyQuote(oRefused.QuotationID));
            Assert.False(m_oForm.OnCreateAlternateWithOptions(oRefused.QuotationID, new CreateAlternateOptions()));
            // The new quote's form and the alternate's dialog cancelled.
            Guid gCopy = Guid.NewGuid();
            // The new-quote form's Cancel button ends the copy with Guid.Empty.
            InDialog<FormNewQuote>(() => gCopy = m_oForm.OnCopyQuote(oQuote.QuotationID), oDialog => oDialog.CancelButton.PerformClick());
            Assert.Equal(Guid.Empty, gCopy);
            bool bMade = true;
            // An empty inspect closes the alternate's dialog as Cancel, so no alternate is made.
            InDialog<FormAlternateQuote>(() => bMade = m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null), oDialog => { });
            Assert.False(bMade);
            // None of the refused or cancelled calls opened a tab.
            Assert.Empty(((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).TabPages);
            // None was saved.
            Assert.Equal(lQuotes, CountLocalQuotes());
        }
    }
}
