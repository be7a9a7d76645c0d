/*
 * Opens the harness's XML view over a one-line multilevel bill of materials and checks the tree
 * that its viewer control builds. The form type, its multiviewer setup method, and the private
 * viewer and tree fields are all reached by reflection.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    /// <summary>The harness's bill of materials view (Generate BOM's): the multilevel BOM's tree tab.</summary>
    public class BomViewerTests
    {
        [Fact]
        public void TheTreeShowsTheAssembliesInAnAssemblyUnderIt()
        {
            const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
            // The XML nests a Unit assembly holding an RMA assembly, which in turn holds one part,
            // R-1, with value 1.
            string xml = "<MultiLevelBillOfMaterials><LineItemBOMs><LineItemBOM Value=\"1\" Multi=\"True\"><CommonBOMS /><Windows><Window><BOMS><BOM>"
                + "<multilevelbom><name>Unit</name><multilevelboms><multilevelbom><name>RMA</name><parts><part><id>R-1</id><value>1</value></part></parts>"
                + "</multilevelbom></multilevelboms></multilevelbom></BOM></BOMS></Window></Windows></LineItemBOM></LineItemBOMs></MultiLevelBillOfMaterials>";
            var type = typeof(FormNewTestHarness).Assembly.GetType("WeltaRia.PKTestHarness.FormViewXML");
            using (var form = (Form)System.Activator.CreateInstance(type, xml, true, null))
            {
                // As FormNewTestHarness.DisplayBillOfMaterials hands the view the line's bills.
                type.GetMethod("InitializeMultiViewer").Invoke(form, new object[] { MultilevelBom.GetMultilevelBillOfMaterialsForLine(xml), false, "", false });
                var viewer = (MultilevelBomViewerControl)type.GetField("multilevelBomViewerControl1", Private).GetValue(form);
                var tree = (TreeView)typeof(MultilevelBomViewerControl).GetField("m_oTree", Private).GetValue(viewer);

                // The index path down to Unit assumes the line node's second child holds the
                // window's assemblies, so the lookup breaks if that order changes.
                TreeNode unit = tree.Nodes[0].Nodes[1].Nodes[0];
                Assert.StartsWith("Unit", unit.Text);
                TreeNode rma = Assert.Single(unit.Nodes.Cast<TreeNode>());
                Assert.StartsWith("RMA", rma.Text);
                // A part node reads as its id, two spaces, then x and the value, so R-1 with value
                // 1 gives "R-1  x1".
                Assert.Equal("R-1  x1", Assert.Single(rma.Nodes.Cast<TreeNode>()).Text);
            }
        }
    }
}
