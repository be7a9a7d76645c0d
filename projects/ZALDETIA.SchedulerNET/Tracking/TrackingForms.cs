using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>
    /// The tracking screen's search: the kind of number to look for (0 sales order, 1 work order,
    /// 2 assembly sequence, 3 shipment; each allowed by its own right) and the number itself.
    /// </summary>
    public class TrackingSearchControl : UserControl
    {
        private readonly RadioButton[] rbOptions =
        {
            new RadioButton { Text = "Sales order" }, new RadioButton { Text = "Work order" },
            new RadioButton { Text = "Sequence number" }, new RadioButton { Text = "Shipment" }
        };
        private readonly TextBox txtSearch = new TextBox();
        private readonly Button btnSearch = new Button { Text = "Search" };
        private readonly Button btnClear = new Button { Text = "Clear" };

        public event SearchClick Search;
        public event ClearClick ClearClick;

        public TrackingSearchControl()
        {
            FlowLayoutPanel panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            panel.Controls.AddRange(rbOptions);
            panel.Controls.Add(txtSearch);
            panel.Controls.Add(btnSearch);
            panel.Controls.Add(btnClear);
            Controls.Add(panel);
            rbOptions[0].Checked = true;
            btnSearch.Click += (sender, e) => DoSearch();
            btnClear.Click += (sender, e) =>
            {
                txtSearch.Clear();
                if (ClearClick != null)
                    ClearClick();
            };
            txtSearch.KeyDown += (sender, e) =>
            {
                if (e.KeyCode == Keys.Enter)
                    DoSearch();
            };
        }

        /// <summary>Allows the searches the user may run, in the order sales order, work order, sequence, shipment.</summary>
        public void Initialize(bool SalesOrder, bool WorkOrder, bool SequenceNumber, bool Shipment)
        {
            bool[] allowed = { SalesOrder, WorkOrder, SequenceNumber, Shipment };
            for (int i = 0; i < rbOptions.Length; i++)
                rbOptions[i].Enabled = allowed[i];
            foreach (RadioButton option in rbOptions)
                if (option.Enabled)
                {
                    option.Checked = true;
                    break;
                }
        }

        /// <summary>The chosen kind of search.</summary>
        public int SearchOption
        {
            get { return Array.FindIndex(rbOptions, r => r.Checked); }
        }

        /// <summary>Runs the search typed in, unless no search is allowed or nothing is typed.</summary>
        public void DoSearch()
        {
            if (SearchOption >= 0 && rbOptions[SearchOption].Enabled && txtSearch.Text.Trim().Length > 0 && Search != null)
                Search(SearchOption, txtSearch.Text.Trim());
        }

        /// <summary>Shows the option and the string and runs that search.</summary>
        public void SelectTrackingDisplay(int SearchOption, string SearchString)
        {
            if (SearchOption >= 0 && SearchOption < rbOptions.Length)
                rbOptions[SearchOption].Checked = true;
            txtSearch.Text = SearchString;
            DoSearch();
        }

        public void SetInitialFocus()
        {
            txtSearch.Focus();
        }
    }

    /// <summary>Adds or edits a work order's comment.</summary>
    public class FormAddEditWorkOrderComment : Form
    {
        private readonly TextBox txtComment = new TextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
        private BaseDataAccess m_oDataAccess;
        private string m_sWorkOrderID;

        public FormAddEditWorkOrderComment()
        {
            Text = "Work Order Comment";
            Size = new Size(420, 260);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            ok.Click += (sender, e) => Save();
            Controls.Add(txtComment);
            Controls.Add(ok);
            AcceptButton = ok;
            WorkOrderComment = new WorkOrderComment();
        }

        /// <summary>The work order's comment as it was saved.</summary>
        public WorkOrderComment WorkOrderComment { get; private set; }

        public void Initialize(BaseDataAccess BaseDataAccess, string WorkOrderID)
        {
            m_oDataAccess = BaseDataAccess;
            m_sWorkOrderID = WorkOrderID;
            WorkOrderComment = m_oDataAccess.GetWorkOrderComment(WorkOrderID);
            txtComment.Text = WorkOrderComment.Comment;
        }

        private void Save()
        {
            WorkOrderComment.Comment = txtComment.Text;
            m_oDataAccess.SaveWorkOrderComment(m_sWorkOrderID, WorkOrderComment.Comment);
        }
    }

    /// <summary>A work order's comment.</summary>
    public class WorkOrderComment
    {
        public string Comment { get; set; } = string.Empty;
    }

    /// <summary>Picks the back order reason, with a comment, for work orders put on back order.</summary>
    public class FormBackOrderReason : Form
    {
        private readonly ComboBox cbxReasons = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly TextBox txtComment = new TextBox { Multiline = true, Dock = DockStyle.Fill };

        public FormBackOrderReason()
        {
            Text = "Back Order Reason";
            Size = new Size(380, 220);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(txtComment);
            Controls.Add(cbxReasons);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        public int BackOrderReasonID
        {
            get { return cbxReasons.SelectedItem is BackOrderReason ? ((BackOrderReason)cbxReasons.SelectedItem).BackOrderReasonID : 0; }
        }

        public string BackOrderComment
        {
            get { return txtComment.Text; }
        }

        public void Initialize(BaseDataAccess BaseDataAccess)
        {
            cbxReasons.Items.AddRange(BaseDataAccess.GetAllBackOrderReasons().ToArray());
            if (cbxReasons.Items.Count > 0)
                cbxReasons.SelectedIndex = 0;
        }
    }

    /// <summary>Shows, before line items are unlocked, the status of each of their assemblies.</summary>
    public class TrackingLineItemAssemblyStatusTree : Form
    {
        public TrackingLineItemAssemblyStatusTree(List<LineItem> LineItems, List<DataSet> AssemblyStatuses, Icon Icon)
        {
            Text = "Line Item Assembly Status";
            if (Icon != null)
                this.Icon = Icon;
            Size = new Size(480, 360);
            TreeView tree = new TreeView { Dock = DockStyle.Fill };
            for (int i = 0; i < LineItems.Count; i++)
            {
                TreeNode node = tree.Nodes.Add(LineItems[i].LineItemMasterNumber + "-" + LineItems[i].LineNumber + " " + LineItems[i].Description);
                if (i < AssemblyStatuses.Count)
                    foreach (DataRow row in AssemblyStatuses[i].Tables[0].Rows)
                        node.Nodes.Add(string.Join("  ", Array.ConvertAll(row.ItemArray, Convert.ToString)));
            }
            tree.ExpandAll();
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Text = "Unlock", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(tree);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }
    }

    /// <summary>Shows the attributes of the line items: their descriptions and the answers their unit configurations hold.</summary>
    public class FormAttributeDisplay : Form
    {
        public FormAttributeDisplay(Icon Icon, clsQuotation Quote, clsApplicationObject AppObject, bool ShowAllAnswers, bool ShowNonVisibleAnswers,
            object Filter1, object Filter2, object Filter3, bool SharedAppFolderForTerminalServices, bool Option1, bool Option2)
        {
            Text = "Attributes";
            if (Icon != null)
                this.Icon = Icon;
            Size = new Size(560, 420);
            TreeView tree = new TreeView { Dock = DockStyle.Fill };
            foreach (clsLineItemMaster master in Quote.LineItemMasters)
            {
                TreeNode node = tree.Nodes.Add(master.Number + " " + master.Description);
                foreach (clsLineItem item in master.LineItems)
                    node.Nodes.Add(item.Number + " " + item.Description);
                if (!string.IsNullOrEmpty(master.UnitConfiguration))
                    AddAnswers(node, master.UnitConfiguration);
            }
            tree.ExpandAll();
            Controls.Add(tree);
        }

        /// <summary>Each element of the unit configuration with a value, as "name: value".</summary>
        private static void AddAnswers(TreeNode Node, string UnitConfiguration)
        {
            System.Xml.XmlDocument document = new System.Xml.XmlDocument { XmlResolver = null };
            try
            {
                document.LoadXml(UnitConfiguration);
            }
            catch (System.Xml.XmlException)
            {
                Node.Nodes.Add(UnitConfiguration);
                return;
            }
            foreach (System.Xml.XmlElement element in document.SelectNodes("//*[not(*)]"))
                if (element.InnerText.Length > 0)
                    Node.Nodes.Add(element.Name + ": " + element.InnerText);
        }
    }
}
