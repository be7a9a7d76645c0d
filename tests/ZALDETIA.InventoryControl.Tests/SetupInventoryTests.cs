/*
 * Hosts the SetupInventory control and checks its tree view: after Initialize(true) it lists four
 * fixed entries, and a double click on the selected entry reports that entry's name.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.InventoryControl;

namespace ZALDETIA.InventoryControl.Tests
{
	public class SetupInventoryTests
	{
		[Fact]
		public void InitializeShowsTheTreeWithItsFourEntries()
		{
			using (var setup = new SetupInventory())
			{
				setup.Initialize(true);
				// The tree is expected to be the only TreeView directly inside the control's first
				// child; Single throws if that layout changes.
				TreeView tree = setup.Controls[0].Controls.OfType<TreeView>().Single();
				Assert.Equal(new[] { "Item 1", "Item 2", "Item 3", "Item 4" },
					tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
			}
		}

		/// <summary>A double click on an entry shows its name.</summary>
		[Fact]
		public void DoubleClickingAnEntryShowsItsName()
		{
			using (var form = new Form())
			using (var setup = new SetupInventory())
			{
				form.Controls.Add(setup);
				setup.Initialize(true);
				form.Show();
				TreeView tree = setup.Controls[0].Controls.OfType<TreeView>().Single();
				tree.SelectedNode = tree.Nodes[1];
				// OnDoubleClick is protected on Control, so reflection invokes it to raise the
				// tree's DoubleClick as a user would. MessageBoxCloser.Run returns the text that
				// is compared with the second node's name.
				string shown = MessageBoxCloser.Run(() => typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
					.Invoke(tree, new object[] { System.EventArgs.Empty }));
				Assert.Equal("Item 2", shown);
			}
		}
	}
}
