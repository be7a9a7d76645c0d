/*
 * Holds seven Windows Forms TreeNode properties, one for each group of input fields. The class has
 * no logic, and each property stays null until it is assigned.
 */
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public class InputFieldCache
    {
        public TreeNode WrappingQAInputFields { get; set; }

        public TreeNode WindowQAInputFields { get; set; }

        public TreeNode GrilleAppQAInputFields { get; set; }

        public TreeNode GrillePatternQAInputFields { get; set; }

        public TreeNode LayoutQAInputFields { get; set; }
        public TreeNode ExtensibleMullQAInputFields { get; set; }
        public TreeNode WindowDimensionInputFields { get; set; }
    } // class
} // namespace
