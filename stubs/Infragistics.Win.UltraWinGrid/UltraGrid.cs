// Stand-in for Infragistics' UltraWinGrid (a commercial grid that no registry serves): a grid over
// WinForms' DataGridView, with only the members the tree's callers use.
using System.Windows.Forms;

namespace Infragistics.Win
{
    /// <summary>A setting that is true, false or left to its owner.</summary>
    public enum DefaultableBoolean
    {
        Default,
        True,
        False
    }
}

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
    }
}
