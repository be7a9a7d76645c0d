using System.Collections.Generic;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>What the multilevel BOM viewer shows: each line item's bill, whether it may be edited, and for whom.</summary>
    public class MultiLevelBomViewerParameters
    {
        public List<MultilevelBomWrapper> Wrappers { get; set; }

        public bool Editable { get; set; }

        /// <summary>The scheduler's database, where the parts the bill names are kept.</summary>
        public string SchedulerConnectionString { get; set; }

        /// <summary>True for the manufacturer's own users.</summary>
        public bool InternalUser { get; set; }
    }

    /// <summary>
    /// The multilevel BOM as a tree: each line item's common and window assemblies with their parts
    /// (part number, description, quantity) and, under each assembly, the assemblies in it.
    /// </summary>
    public class MultilevelBomViewerControl : UserControl
    {
        private readonly TreeView m_oTree = new TreeView { Dock = DockStyle.Fill };

        public MultilevelBomViewerControl()
        {
            Controls.Add(m_oTree);
        }

        /// <summary>Whether the bill may be edited here.</summary>
        public bool isEditable { get; set; }

        /// <summary>The bill's XML after an edit; null while nothing was edited.</summary>
        public string newXML { get; set; }

        public void Initialize(MultiLevelBomViewerParameters parameters)
        {
            isEditable = parameters.Editable;
            m_oTree.Nodes.Clear();
            foreach (MultilevelBomWrapper wrapper in parameters.Wrappers ?? new List<MultilevelBomWrapper>())
            {
                TreeNode line = m_oTree.Nodes.Add("Line item " + wrapper.LineItemID);
                AddAssemblies(line.Nodes.Add("Common"), wrapper.CommonAssemblies);
                int window = 0;
                foreach (MultilevelBomList assemblies in wrapper.WindowAssemblies ?? new List<MultilevelBomList>())
                    AddAssemblies(line.Nodes.Add("Window " + ++window), assemblies);
            }
            m_oTree.ExpandAll();
        }

        private static void AddAssemblies(TreeNode parent, ZALDETIAArrayList assemblies)
        {
            if (assemblies == null)
                return;
            foreach (MultilevelBom assembly in assemblies)
            {
                TreeNode node = parent.Nodes.Add((assembly.PartNumber ?? assembly.Name) + "  " + assembly.Description + "  x" + assembly.Value);
                foreach (MultilevelBomPart part in assembly.Parts ?? new MultilevelBomPartList())
                    node.Nodes.Add(part.ID + "  x" + part.Value);
                AddAssemblies(node, assembly);
            }
        }
    }
}
