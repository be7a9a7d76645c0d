using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// The configurator's multilevel BOM viewer (over TormeVex's MultiLevelBomViewerParameters): a tree of each mulled unit's common and window
    /// assemblies with their parts (part numbers and quantities) and, under each assembly, the assemblies in it.
    /// </summary>
    public class MultilevelBomViewer : Form
    {
        public MultilevelBomViewer(MultiLevelBomViewerParameters parameters)
        {
            Text = "Bill of Materials";
            Width = 640;
            Height = 520;
            var tree = new TreeView { Dock = DockStyle.Fill };
            var unitNumber = 0;
            foreach (var wrapper in parameters.Wrappers ?? new List<MultilevelBomWrapper>())
            {
                var unit = tree.Nodes.Add("Unit " + ++unitNumber);
                AddAssemblies(unit.Nodes.Add("Common"), wrapper.CommonAssemblies);
                var windowNumber = 0;
                foreach (var window in wrapper.WindowAssemblies ?? new List<MultilevelBomList>())
                {
                    AddAssemblies(unit.Nodes.Add("Window " + ++windowNumber), window);
                }
            }

            tree.ExpandAll();
            Controls.Add(tree);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }

        private static void AddAssemblies(TreeNode parent, ZALDETIAArrayList assemblies)
        {
            if (assemblies == null)
            {
                return;
            }

            foreach (MultilevelBom assembly in assemblies)
            {
                var node = parent.Nodes.Add((assembly.PartNumber ?? assembly.Name) + "  " + assembly.Description + "  x" + assembly.Value);
                foreach (MultilevelBomPart part in assembly.Parts ?? new MultilevelBomPartList())
                {
                    node.Nodes.Add(part.ID + "  x" + part.Value);
                }

                AddAssemblies(node, assembly);
            }
        }
    }
}
