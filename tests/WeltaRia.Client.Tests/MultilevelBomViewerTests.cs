using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using Xunit;

namespace WeltaRia.Client.Tests
{
    public class MultilevelBomViewerTests
    {
        [Fact]
        public void TheConfiguratorsBomTreeShowsTheAssembliesInAnAssemblyUnderIt()
        {
            // As WeltaRia.Client's BOM view hands it a mulled unit's window bills: the unit's assembly with its RMA assembly in it.
            var unit = new MultilevelBom("Unit");
            var rma = new MultilevelBom("RMA");
            rma.Parts.Add(new MultilevelBomPart("R-1", 1));
            unit.Add(rma);
            var wrapper = new MultilevelBomWrapper();
            wrapper.WindowAssemblies.Add(new MultilevelBomList { unit });
            using (var viewer = new MultilevelBomViewer(new MultiLevelBomViewerParameters { Wrappers = new List<MultilevelBomWrapper> { wrapper } }))
            {
                TreeNode shown = ((TreeView)viewer.Controls[0].Controls[0]).Nodes[0].Nodes[1].Nodes[0];
                Assert.StartsWith("RMA", Assert.Single(shown.Nodes.Cast<TreeNode>()).Text);
                // Closed through its own button: under Xvfb, with no window manager, a window has no close box.
                MessageBoxCloser.Answer(() => viewer.ShowDialog(), f =>
                {
                    ((Button)f.CancelButton).PerformClick();
                    return DialogResult.Cancel;
                });
            }
        }

        [Fact]
        public void EnterInTheBomEditorIsTypedIntoTheBomAndPressesNoOk()
        {
            // WeltaRia.Client's ModifyBom takes the editor's text as the unit's BOM once the dialog answers OK.
            using (var form = new FormModifyBom(null, "<BOM>"))
            {
                form.Show();
                TextBox bom = form.Controls.OfType<TextBox>().Single();
                bom.Focus();
                System.Windows.Forms.Message enter = System.Windows.Forms.Message.Create(bom.Handle, 0x100, (System.IntPtr)Keys.Enter, System.IntPtr.Zero);
                Assert.False(bom.PreProcessMessage(ref enter));
                Assert.Equal(DialogResult.None, form.DialogResult);
            }
        }
    }
}
