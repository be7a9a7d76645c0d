// Members of the iGrid stand-in's rows (see iGrid.cs) that WeltaRiaEditor.Screens's nomenclature mapping report calls:
// rows made from a pattern, in a tree by their levels, expanded or collapsed all at once.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection
    {
        /// <summary>Adds a row at the end at the pattern's level, its cells' back colour and read-only flag the pattern style's.</summary>
        public iGRow Add(iGRowPattern pattern)
        {
            return ApplyPattern(Add(), pattern);
        }

        /// <summary>The row at the pattern's level with its tree button, its cells' back colour and read-only flag the pattern style's.</summary>
        private static iGRow ApplyPattern(iGRow row, iGRowPattern pattern)
        {
            row.Level = pattern.Level;
            row.TreeButton = pattern.TreeButton;
            if (pattern.CellStyle != null)
            {
                row.CellStyle.BackColor = pattern.CellStyle.BackColor;
                row.CellStyle.ReadOnly = pattern.CellStyle.ReadOnly;
                row.ApplyBackColor();
            }
            return row;
        }

        /// <summary>Each row that has rows below it in the tree shows them.</summary>
        public void ExpandAll()
        {
            SetExpanded(true);
        }

        /// <summary>Each row that has rows below it in the tree hides them.</summary>
        public void CollapseAll()
        {
            SetExpanded(false);
        }

        private void SetExpanded(bool expanded)
        {
            for (int i = 0; i < Count - 1; i++)
            {
                if (this[i + 1].Level > this[i].Level)
                    this[i].Expanded = expanded;
            }
        }
    }
}
