using System;
using System.Collections;
using System.Windows.Forms;
using WeltaRia.BraberenResources;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// Form1's project tree: a node for each project and under it the quotes Form1 hands it, with
    /// their child quotes once loaded; a quote's node opens it. Its menu runs Form1's quote callbacks on the selected quote,
    /// and a project renamed in it is renamed in Form1's open quotes of that project.
    /// </summary>
    public class ProjectControl : TreeView
    {
        private readonly clsApplicationObject AppObject;

        public ProjectControl(clsApplicationObject AppObject)
        {
            this.AppObject = AppObject;
            LabelEdit = true;
            ContextMenuStrip = new ContextMenuStrip();
            ContextMenuStrip.Items.Add("Rename Project", null, (sender, e) => SelectedProjectNode.BeginEdit());
            ContextMenuStrip.Items.Add(Strings.DeleteQuote, null, (sender, e) => { Guid gQuoteID = SelectedQuoteID; MainForm.OnDeleteQuote(gQuoteID); UpdateQuote(gQuoteID); });
            ContextMenuStrip.Items.Add("View Quote XML", null, (sender, e) => MainForm.OnViewQuoteXML(SelectedQuoteID));
            ContextMenuStrip.Items.Add(Strings.ResetLock, null, (sender, e) => MainForm.OnResetQuoteLock(SelectedQuoteID));
            ContextMenuStrip.Items.Add(Strings.ResetLastUpdate, null, (sender, e) => MainForm.OnResetQuoteLastUpdate(SelectedQuoteID));
            ContextMenuStrip.Items.Add(Strings.CopyQuote, null, (sender, e) => MainForm.OnCopyQuote(SelectedQuoteID));
            ContextMenuStrip.Items.Add(Strings.CreateAlternate, null, (sender, e) => MainForm.OnCreateAlternateWithOptions(SelectedQuoteID, null));
            ContextMenuStrip.Opening += (sender, e) =>
            {
                e.Cancel = SelectedNode == null;
                // Rename Project acts on any node's project; the quote commands need a quote's node.
                for (int i = 1; !e.Cancel && i < ContextMenuStrip.Items.Count; i++)
                    ContextMenuStrip.Items[i].Enabled = SelectedQuoteID != Guid.Empty;
            };
            BeforeLabelEdit += (sender, e) => e.CancelEdit = e.Node.Parent != null;
            AfterLabelEdit += ProjectControl_AfterLabelEdit;
            // A right click leaves the selection where it was: the node pressed is selected, so the menu acts on its quote
            // (on the press: Mono opens the menu before the button's release, NodeMouseClick's message).
            MouseDown += (sender, e) => { if (e.Button == MouseButtons.Right) SelectedNode = GetNodeAt(e.Location) ?? SelectedNode; };
            // A quote's node opens the quote in Form1's quote tabs.
            NodeMouseDoubleClick += (sender, e) => { if (e.Node.Tag is Guid) MainForm.Current_OpenQuote((Guid)e.Node.Tag, false, null, true, true, false, false, false, string.Empty, false); };
        }

        private Form1 MainForm
        {
            get { return (Form1)FindForm(); }
        }

        private TreeNode SelectedProjectNode
        {
            get
            {
                TreeNode oNode = SelectedNode;
                while (oNode.Parent != null)
                    oNode = oNode.Parent;
                return oNode;
            }
        }

        /// <summary>The selected quote's ID; Guid.Empty when a project is selected.</summary>
        private Guid SelectedQuoteID
        {
            get { return SelectedNode.Tag is Guid ? (Guid)SelectedNode.Tag : Guid.Empty; }
        }

        /// <summary>Shows the quotes (their IDs) under their projects, each with its child quotes.</summary>
        public void AddRecentQuotes(ArrayList QuoteIDs)
        {
            foreach (Guid gQuoteID in QuoteIDs)
            {
                QuoteLimitedInfo oInfo = AppObject.DataAccess.GetQuoteLimitedInfo(gQuoteID, false);
                if (oInfo == null || FindQuoteNode(Nodes, gQuoteID) != null)
                    continue;
                TreeNode oProject = Nodes[oInfo.ProjectName] ?? Nodes.Add(oInfo.ProjectName, oInfo.ProjectName);
                oProject.Nodes.Add(new TreeNode(oInfo.QuoteName) { Tag = gQuoteID });
                oProject.Expand();
                if (oInfo.HasChildQuotes)
                    ForceLoadChildren(gQuoteID);
            }
        }

        /// <summary>Refreshes every quote shown.</summary>
        public void UpdateMe()
        {
            ArrayList oQuoteIDs = new ArrayList();
            CollectQuoteIDs(Nodes, oQuoteIDs);
            foreach (Guid gQuoteID in oQuoteIDs)
                UpdateQuote(gQuoteID);
        }

        /// <summary>
        /// Refreshes the quote's name, and shows a quote not shown yet (Form1's copy); a quote deleted
        /// or gone leaves the tree, and so does a project left empty.
        /// </summary>
        public void UpdateQuote(Guid QuoteID)
        {
            TreeNode oNode = FindQuoteNode(Nodes, QuoteID);
            QuoteLimitedInfo oInfo = AppObject.DataAccess.GetQuoteLimitedInfo(QuoteID, false);
            if (oNode == null)
            {
                if (oInfo != null && oInfo.Status != TormeVex.Quotation.QuoteStatus.eDeleted)
                    AddRecentQuotes(new ArrayList { QuoteID });
                return;
            }
            if (oInfo != null && oInfo.Status != TormeVex.Quotation.QuoteStatus.eDeleted)
            {
                oNode.Text = oInfo.QuoteName;
                return;
            }
            TreeNode oProject = oNode.Parent;
            oNode.Remove();
            if (oProject.Parent == null && oProject.Nodes.Count == 0)
                oProject.Remove();
        }

        /// <summary>Shows the quote's child quotes (alternates, templates) under it, each with its own; deleted ones are left out.</summary>
        public void ForceLoadChildren(Guid QuoteID)
        {
            TreeNode oNode = FindQuoteNode(Nodes, QuoteID);
            QuoteLimitedInfo oInfo = AppObject.DataAccess.GetQuoteLimitedInfo(QuoteID, true);
            if (oNode == null || oInfo == null)
                return;
            oNode.Nodes.Clear();
            AddChildren(oNode, oInfo);
            oNode.Expand();
        }

        /// <summary>A child quote shown before it became one (Form1's copy of a template) moves under its parent.</summary>
        private void AddChildren(TreeNode oNode, QuoteLimitedInfo oInfo)
        {
            foreach (QuoteLimitedInfo oChild in oInfo.Children)
            {
                if (oChild.Status == TormeVex.Quotation.QuoteStatus.eDeleted)
                    continue;
                FindQuoteNode(Nodes, oChild.QuoteID)?.Remove();
                TreeNode oChildNode = new TreeNode(oChild.QuoteName) { Tag = oChild.QuoteID };
                oNode.Nodes.Add(oChildNode);
                AddChildren(oChildNode, oChild);
            }
        }

        private void ProjectControl_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            if (string.IsNullOrEmpty(e.Label))
            {
                e.CancelEdit = true;
                return;
            }
            e.Node.Name = e.Label;
            ArrayList oQuoteIDs = new ArrayList();
            CollectQuoteIDs(e.Node.Nodes, oQuoteIDs);
            foreach (Guid gQuoteID in oQuoteIDs)
                MainForm.OnRenameProject(gQuoteID, e.Label);
        }

        private static TreeNode FindQuoteNode(TreeNodeCollection Nodes, Guid QuoteID)
        {
            foreach (TreeNode oNode in Nodes)
            {
                if (oNode.Tag is Guid && (Guid)oNode.Tag == QuoteID)
                    return oNode;
                TreeNode oFound = FindQuoteNode(oNode.Nodes, QuoteID);
                if (oFound != null)
                    return oFound;
            }
            return null;
        }

        private static void CollectQuoteIDs(TreeNodeCollection Nodes, ArrayList QuoteIDs)
        {
            foreach (TreeNode oNode in Nodes)
            {
                if (oNode.Tag is Guid)
                    QuoteIDs.Add(oNode.Tag);
                CollectQuoteIDs(oNode.Nodes, QuoteIDs);
            }
        }
    }
}
