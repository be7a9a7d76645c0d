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
				TreeView tree = setup.Controls[0].Controls.OfType<TreeView>().Single();
				Assert.Equal(new[] { "Item 1", "Item 2", "Item 3", "Item 4" },
					tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
			}
		}
	}
}
