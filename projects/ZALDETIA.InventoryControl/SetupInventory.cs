/*
 * Hosts a BaseControl docked to fill the control, adds four fixed tree items when Initialize is
 * called, and on a tree double-click shows the clicked node's text in a ZALDETIABox.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.BaseControls;
using TormeVex;

namespace ZALDETIA.InventoryControl
{
	public partial class SetupInventory : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;

		public SetupInventory()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		public void Initialize(bool showTree)
		{
			baseControl1.Initialize( showTree );
			baseControl1.AddTreeNode( "Item 1", null );
			baseControl1.AddTreeNode( "Item 2", null );
			baseControl1.AddTreeNode( "Item 3", null );
			baseControl1.AddTreeNode( "Item 4", null );
		}

		private void InitializeComponent()
		{
			this.baseControl1 = new BaseControl();
			this.SuspendLayout();
			//
			// baseControl1
			//
			this.baseControl1.Dock = DockStyle.Fill;
			this.baseControl1.Name = "baseControl1";
			this.baseControl1.Size = new System.Drawing.Size(472, 344);
			this.baseControl1.TabIndex = 0;
			this.baseControl1.TreeViewDoubleClick += new System.EventHandler(this.baseControl1_TreeViewDoubleClick);
			this.Controls.AddRange(new Control[] { baseControl1 });
			// 
			// SetupInventory
			//
			this.Name = "SetupInventory";
			this.Size = new System.Drawing.Size(472, 344);
			this.ResumeLayout(false);

		}

		private void baseControl1_TreeViewDoubleClick(object sender, System.EventArgs e)
		{
			// The cast assumes the event's sender is the clicked TreeNode; any other sender throws
			// InvalidCastException.
			TreeNode node = (TreeNode) sender;
			ZALDETIABox.Show( node.Text, "", MessageBoxButtons.OK );
		}
	}
}
