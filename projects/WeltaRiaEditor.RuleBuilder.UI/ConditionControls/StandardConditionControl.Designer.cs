using System.Windows.Forms;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    // The condition control's designer piece, which no project holds, in plainest form: the field
    // tree on the left with its label, the assign and unassign buttons between, the condition
    // grid on the right under its label and tool strip, the disable box at the top. The grid's
    // columns are added by the constructor.
    public partial class StandardConditionControl
    {
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlMain = new Panel();
            this.pnlDisable = new Panel();
            this.chkDisableRuleBox = new CheckBox();
            this.splitContainer1 = new SplitContainer();
            this.labelAvailableFields = new Label();
            this.tvAvailableFields = new TreeView();
            this.splitContainer2 = new SplitContainer();
            this.btnAssign = new Button();
            this.btnUnassign = new Button();
            this.splitContainer3 = new SplitContainer();
            this.labelCurrentCondition = new Label();
            this.toolStripContainer1 = new ToolStripContainer();
            this.toolStrip1 = new ToolStrip();
            this.tsbExpandAll = new ToolStripButton();
            this.tsbCollapseAll = new ToolStripButton();
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.tsbAddCase = new ToolStripButton();
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.tsbCopy = new ToolStripButton();
            this.tsbPaste = new ToolStripButton();
            this.toolStripSeparator3 = new ToolStripSeparator();
            this.tsbDelete = new ToolStripButton();
            this.toolStripSeparator4 = new ToolStripSeparator();
            this.tsbMoveUp = new ToolStripButton();
            this.tsbMoveDown = new ToolStripButton();
            this.iGridConditions = new iGrid();
            this.iGrid1DefaultCellStyle = new iGCellStyle(true);
            this.iGrid1DefaultColHdrStyle = new iGColHdrStyle(true);
            this.iGrid1RowTextColCellStyle = new iGCellStyle(true);

            this.chkDisableRuleBox.Name = "chkDisableRuleBox";
            this.chkDisableRuleBox.Text = "Disable rule";
            this.chkDisableRuleBox.AutoSize = true;
            this.chkDisableRuleBox.CheckedChanged += new System.EventHandler(this.chkDisableRuleBox_CheckedChanged);
            this.pnlDisable.Name = "pnlDisable";
            this.pnlDisable.Dock = DockStyle.Top;
            this.pnlDisable.Height = 24;
            this.pnlDisable.Controls.Add(this.chkDisableRuleBox);

            this.labelAvailableFields.Name = "labelAvailableFields";
            this.labelAvailableFields.Text = "Available fields";
            this.labelAvailableFields.Dock = DockStyle.Top;
            this.tvAvailableFields.Name = "tvAvailableFields";
            this.tvAvailableFields.Dock = DockStyle.Fill;
            this.tvAvailableFields.HideSelection = false;
            this.tvAvailableFields.AfterSelect += new TreeViewEventHandler(this.tvAvailableFields_AfterSelect);
            this.tvAvailableFields.NodeMouseDoubleClick += new TreeNodeMouseClickEventHandler(this.tvAvailableFields_NodeMouseDoubleClick);

            this.btnAssign.Name = "btnAssign";
            this.btnAssign.Text = ">";
            this.btnAssign.Dock = DockStyle.Top;
            // Enabled once a field the condition can take is chosen in the tree (OnCurrentAvailableFieldChanged).
            this.btnAssign.Enabled = false;
            this.btnAssign.Click += new System.EventHandler(this.btnAssign_Click);
            this.btnUnassign.Name = "btnUnassign";
            this.btnUnassign.Text = "<";
            this.btnUnassign.Dock = DockStyle.Top;
            this.btnUnassign.Click += new System.EventHandler(this.btnUnassign_Click);

            this.labelCurrentCondition.Name = "labelCurrentCondition";
            this.labelCurrentCondition.Text = "Current condition";
            this.labelCurrentCondition.Dock = DockStyle.Top;

            ToolStripButton[] aButtons = { this.tsbExpandAll, this.tsbCollapseAll, this.tsbAddCase, this.tsbCopy, this.tsbPaste, this.tsbDelete, this.tsbMoveUp, this.tsbMoveDown };
            string[] aNames = { "tsbExpandAll", "tsbCollapseAll", "tsbAddCase", "tsbCopy", "tsbPaste", "tsbDelete", "tsbMoveUp", "tsbMoveDown" };
            string[] aTexts = { "Expand all", "Collapse all", "Add case", "Copy", "Paste", "Delete", "Move up", "Move down" };
            for (int i = 0; i < aButtons.Length; i++)
            {
                aButtons[i].Name = aNames[i];
                aButtons[i].Text = aTexts[i];
                aButtons[i].DisplayStyle = ToolStripItemDisplayStyle.Text;
            }
            this.tsbExpandAll.Click += new System.EventHandler(this.tsbExpandAll_Click);
            this.tsbCollapseAll.Click += new System.EventHandler(this.tsbCollapseAll_Click);
            this.tsbAddCase.Click += new System.EventHandler(this.tsbAddCase_Click);
            this.tsbCopy.Click += new System.EventHandler(this.tsbCopy_Click);
            this.tsbPaste.Click += new System.EventHandler(this.tsbPaste_Click);
            this.tsbDelete.Click += new System.EventHandler(this.tsbDelete_Click);
            this.tsbMoveUp.Click += new System.EventHandler(this.tsbMoveUp_Click);
            this.tsbMoveDown.Click += new System.EventHandler(this.tsbMoveDown_Click);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
                this.tsbExpandAll, this.tsbCollapseAll, this.toolStripSeparator1, this.tsbAddCase, this.toolStripSeparator2,
                this.tsbCopy, this.tsbPaste, this.toolStripSeparator3, this.tsbDelete, this.toolStripSeparator4, this.tsbMoveUp, this.tsbMoveDown });

            this.iGridConditions.Name = "iGridConditions";
            this.iGridConditions.Dock = DockStyle.Fill;
            this.iGridConditions.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle;
            this.iGridConditions.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            this.iGridConditions.CellClick += new iGCellClickEventHandler(this.iGridConditions_CellClick);
            this.iGridConditions.RowHdrClick += new iGRowHdrClickEventHandler(this.iGridConditions_RowHdrClick);
            this.iGridConditions.KeyDown += new KeyEventHandler(this.iGridConditions_KeyDown);
            this.iGridConditions.BeforeCommitEdit += new iGBeforeCommitEditEventHandler(this.iGridConditions_BeforeCommitEdit);
            this.iGridConditions.AfterCommitEdit += new iGAfterCommitEditEventHandler(this.iGridConditions_AfterCommitEdit);

            this.toolStripContainer1.Name = "toolStripContainer1";
            this.toolStripContainer1.Dock = DockStyle.Fill;
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip1);
            this.toolStripContainer1.ContentPanel.Controls.Add(this.iGridConditions);

            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Dock = DockStyle.Fill;
            this.splitContainer1.Panel1.Controls.Add(this.tvAvailableFields);
            this.splitContainer1.Panel1.Controls.Add(this.labelAvailableFields);
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Dock = DockStyle.Fill;
            this.splitContainer2.FixedPanel = FixedPanel.Panel1;
            this.splitContainer2.Panel1.Controls.Add(this.btnUnassign);
            this.splitContainer2.Panel1.Controls.Add(this.btnAssign);
            this.splitContainer2.Panel2.Controls.Add(this.splitContainer3);
            this.splitContainer3.Name = "splitContainer3";
            this.splitContainer3.Dock = DockStyle.Fill;
            this.splitContainer3.Orientation = Orientation.Horizontal;
            this.splitContainer3.FixedPanel = FixedPanel.Panel1;
            this.splitContainer3.Panel1.Controls.Add(this.labelCurrentCondition);
            this.splitContainer3.Panel2.Controls.Add(this.toolStripContainer1);

            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Dock = DockStyle.Fill;
            this.pnlMain.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnlDisable);
            this.Name = "StandardConditionControl";
        }
    }
}
