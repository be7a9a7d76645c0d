/*
 * Checks that the unique IDs GetUniqueIdentifiers reads from a saved product tree can be put onto
 * a newly loaded tree of the same shape with SetUniqueIdentifiers. Each tree holds a category with
 * two children and then a leaf; the four IDs are expected to be distinct and to read back
 * unchanged, and ids[1] landing on the category's first child shows that a parent comes before its
 * children.
 */
using System.Collections;
using System.Linq;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The product tree logic the configuration session (WeltaRia.BusinessLogic) drives.</summary>
    public class ItemBusinessLogicTests
    {
        [Fact]
        public void ARestoredSessionGivesAProductTreeTheNodeIDsSavedFromIt()
        {
            TreeNode Category() => new TreeNode { Children = new ArrayList { new TreeNode(), new TreeNode() } };
            var saved = new ArrayList { Category(), new TreeNode() };
            var loaded = new ArrayList { Category(), new TreeNode() };

            var ids = ItemBusinessLogic.GetUniqueIdentifiers(saved);
            ItemBusinessLogic.SetUniqueIdentifiers(loaded, ids);

            Assert.Equal(4, ids.Distinct().Count());
            Assert.Equal(ids, ItemBusinessLogic.GetUniqueIdentifiers(loaded));
            Assert.Equal(ids[1], ((TreeNode)((TreeNode)loaded[0]).Children[0]).UniqueID);
        }
    }
}
