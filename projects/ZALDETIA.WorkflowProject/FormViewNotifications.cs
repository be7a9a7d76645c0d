using System;
using System.Windows.Forms;
using TormeVex;
using WorkflowProjectResource;

namespace ZALDETIA.WorkflowProject
{
    /// <summary>
    /// Shows a quote's workflow notifications, each with the changes it triggers beneath it.
    /// Unless read-only, accepting raises Accept with them (which applies them) and lists them in
    /// RemovedNotifications.
    /// </summary>
    public class FormViewNotifications : Form
    {
        private readonly QuoteWFInfo m_oQuote;
        private readonly NotificationList m_alNotes;

        public FormViewNotifications(QuoteWFInfo oQuote, NotificationList alNotes, bool readOnly)
        {
            m_oQuote = oQuote;
            m_alNotes = alNotes;
            Text = readOnly ? Strings.Preview : Strings.TaskChange;
            StartPosition = FormStartPosition.CenterParent;
            Size = new System.Drawing.Size(480, 360);

            TreeView tree = new TreeView { Dock = DockStyle.Fill };
            AddNodes(tree.Nodes, alNotes);
            tree.ExpandAll();

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            Button btnClose = new Button { Text = Strings.Close, DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(btnClose);
            if (!readOnly)
            {
                Button btnAccept = new Button { Text = "OK" };
                btnAccept.Click += delegate { DoAccept(); };
                buttons.Controls.Add(btnAccept);
                AcceptButton = btnAccept;
            }
            Controls.Add(tree);
            Controls.Add(buttons);
            CancelButton = btnClose;
        }

        /// <summary>Raised with the notifications when the user accepts them.</summary>
        public event WorkflowNotificationsEventHandler Accept;

        /// <summary>The notifications the user accepted, to take off the quote.</summary>
        public NotificationList RemovedNotifications { get; } = new NotificationList();

        private static void AddNodes(TreeNodeCollection nodes, NotificationList alNotes)
        {
            foreach (Notification oNote in alNotes)
            {
                TreeNode node = nodes.Add(oNote.TaskName + ": " + oNote.Action + " " + oNote.OldDate.ToShortDateString() + " -> " + oNote.TargetDate.ToShortDateString());
                AddNodes(node.Nodes, oNote.NotificationList);
            }
        }

        private void DoAccept()
        {
            if (Accept != null)
                Accept(m_oQuote, m_alNotes);
            RemovedNotifications.AddRange(m_alNotes);
            DialogResult = DialogResult.OK;
        }
    }
}
