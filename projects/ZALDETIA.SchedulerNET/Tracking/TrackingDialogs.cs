using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using ZALDETIA.TrackingShared;

// Written from their callers (TrackingDisplayControl; ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules open FormBackOrderReason too; in no
// part): the small dialogs the tracking window opens, built in code, OK and Cancel closing them.
namespace ZALDETIA.SchedulerNET
{
    /// <summary>The dialogs' common layout (the tracking and purchasing dialogs): the content filling the form over an OK and a Cancel button.</summary>
    public class TrackingDialog : Form
    {
        protected readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
        protected readonly Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Name = "btnOK" };

        protected TrackingDialog(string Title, Control Content)
        {
            Text = Title;
            StartPosition = FormStartPosition.CenterParent;
            Size = new Size(420, 320);
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Name = "btnCancel" };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Content.Dock = DockStyle.Fill;
            Controls.Add(Content);
            Controls.Add(buttons);
        }
    }

    /// <summary>The reason (from the back-order reasons) and comment for marking work orders back ordered, on ZALDETIA.SchedulerNET's
    /// BackOrderReasonControl, loaded as the shipment forms load it.</summary>
    public class FormBackOrderReason : TrackingDialog
    {
        private readonly BackOrderReasonControl ctlReason;

        public FormBackOrderReason() : base("Back Order Reason", new BackOrderReasonControl())
        {
            ctlReason = (BackOrderReasonControl)Controls[0];
        }

        public void Initialize(BaseDataAccess da)
        {
            ctlReason.Initialize(da);
            List<BackOrderReason> reasons = new List<BackOrderReason>();
            foreach (DataRow dr in da.LoadAllBackOrderReasons().Tables["BackOrderReasons"].Rows)
                reasons.Add(new BackOrderReason { BackOrderReasonID = Convert.ToInt32(dr["BackOrderReasonID"]), Reason = dr["Reason"].ToString() });
            ctlReason.SetReasons(reasons);
        }

        public int BackOrderReasonID { get { return ctlReason.BackOrderReasonID; } }

        public string BackOrderComment { get { return ctlReason.BackOrderComment; } }
    }

    /// <summary>A work order's comment as stored.</summary>
    public class WorkOrderComment
    {
        public int WorkOrderID { get; set; }
        public string Comment { get; set; } = string.Empty;
    }

    /// <summary>Edits a work order's comment; OK saves it.</summary>
    public class FormAddEditWorkOrderComment : TrackingDialog
    {
        private readonly TextBox txtComment;
        private BaseDataAccess m_oDataAccess;

        public FormAddEditWorkOrderComment() : base("Work Order Comment", new TextBox { Multiline = true, Name = "txtComment" })
        {
            txtComment = (TextBox)Controls[0];
        }

        public WorkOrderComment WorkOrderComment { get; private set; } = new WorkOrderComment();

        public void Initialize(BaseDataAccess da, int WorkOrderID)
        {
            m_oDataAccess = da;
            WorkOrderComment = new WorkOrderComment { WorkOrderID = WorkOrderID, Comment = da.GetWorkOrderComment(WorkOrderID) };
            txtComment.Text = WorkOrderComment.Comment;
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK)
            {
                m_oDataAccess.SaveWorkOrderComment(WorkOrderComment.WorkOrderID, txtComment.Text);
                WorkOrderComment.Comment = txtComment.Text;
            }
            base.OnFormClosing(e);
        }
    }

    /// <summary>The attributes of line items: each line item under its master, and the chosen master's unit
    /// configuration (its answers, as XML).</summary>
    public class FormAttributeDisplay : TrackingDialog
    {
        public FormAttributeDisplay(Icon Icon, clsQuotation Quote, clsApplicationObject AppObject, bool ShowAllAttributes, bool ShowNonVisibleAnswers,
            object Filter1, object Filter2, object Filter3, bool SharedAppFolderForTerminalServices, bool AllowEdit, bool ShowPrices)
            : base("Attributes", new SplitContainer { Name = "splitAttributes" })
        {
            this.Icon = Icon;
            SplitContainer split = (SplitContainer)Controls[0];
            TreeView tvItems = new TreeView { Dock = DockStyle.Fill, Name = "tvItems" };
            TextBox txtAttributes = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Name = "txtAttributes" };
            foreach (clsLineItemMaster master in Quote.LineItemMasters)
            {
                TreeNode node = tvItems.Nodes.Add(master.Number + " " + master.Description);
                node.Tag = master.UnitConfiguration;
                foreach (clsLineItem item in master.LineItems)
                    node.Nodes.Add(master.Number + "-" + item.Number + " " + item.Description).Tag = master.UnitConfiguration;
            }
            tvItems.AfterSelect += (s, e) => txtAttributes.Text = Convert.ToString(e.Node.Tag);
            tvItems.ExpandAll();
            split.Panel1.Controls.Add(tvItems);
            split.Panel2.Controls.Add(txtAttributes);
        }
    }
}

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Before line items are unlocked: each line item with its assemblies and where their production update
    /// stands (the Status column of the sets read for them, in the same order); OK goes on with the unlock.</summary>
    public class TrackingLineItemAssemblyStatusTree : TrackingDialog
    {
        public TrackingLineItemAssemblyStatusTree(List<LineItem> LineItems, List<DataSet> AssemblyStatus, Icon Icon)
            : base("Unlock Line Items", new TreeView { Name = "tvStatus" })
        {
            this.Icon = Icon;
            TreeView tvStatus = (TreeView)Controls[0];
            for (int i = 0; i < LineItems.Count; i++)
            {
                TreeNode node = tvStatus.Nodes.Add("LI " + LineItems[i]);
                foreach (DataRow row in AssemblyStatus[i].Tables[0].Rows)
                    node.Nodes.Add((row.Table.Columns.Contains("AssemblyName") ? row["AssemblyName"] + ": " : string.Empty)
                        + (Enum.IsDefined(typeof(UpdateStatus), row["Status"]) ? ((UpdateStatus)(byte)row["Status"]).ToString() : Convert.ToString(row["Status"])));
            }
            tvStatus.ExpandAll();
        }
    }
}
