// Members of the iGrid stand-in (see iGrid.cs) that ZALDETIA.SchedulerNET.ShippingRevised's split of a work order into assemblies calls: rows in a tree
// (a row's key, its tree button, the tree column and lines), the even rows' colour, a drop-down list filled from a
// table, and a column pattern's width.
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    /// <summary>The lines the tree column draws between a parent row and its children (the stand-in draws none).</summary>
    public class iGTreeLines
    {
        public bool Visible { get; set; }
    }

    public partial class iGrid
    {
        public Color BackColorEvenRows
        {
            get { return Grid.AlternatingRowsDefaultCellStyle.BackColor; }
            set { Grid.AlternatingRowsDefaultCellStyle.BackColor = value; }
        }

        public bool StretchComboButton { get; set; }

        private iGCol m_oTreeCol;

        /// <summary>The column that shows the rows' tree (their levels, see iGrid.NomenclatureTreeMapping.cs).</summary>
        public iGCol TreeCol
        {
            get { return m_oTreeCol; }
            set
            {
                if (m_oTreeCol == null && value != null)
                    m_oGrid.CellPainting += OnGridTreeCellPainting;
                m_oTreeCol = value;
            }
        }

        public iGTreeLines TreeLines { get; } = new iGTreeLines();
    }

    public partial class iGRow
    {
        /// <summary>The key the row is found by in its grid's rows.</summary>
        public string Key { get; set; }

        public iGTreeButtonState TreeButton { get; set; }
    }

    public partial class iGRowCollection
    {
        public bool KeyExists(string key)
        {
            return this[key] != null;
        }

        /// <summary>The row of the key; null when none.</summary>
        public iGRow this[string key]
        {
            get
            {
                foreach (DataGridViewRow row in m_oOwner.Grid.Rows)
                    if (row.Tag is iGRow && ((iGRow)row.Tag).Key == key)
                        return (iGRow)row.Tag;
                return null;
            }
        }
    }

    public partial class iGColCollection
    {
        public iGCol FromIndex(int index)
        {
            return this[index];
        }
    }

    public partial class iGColPattern
    {
        public int Width { get; set; }
    }

    public partial class iGDropDownList
    {
        public Color SelItemBackColor { get; set; }
        public Color SelItemForeColor { get; set; }

        /// <summary>Lists the table's rows: each row's value column as the item's value, its text column as its text.</summary>
        public void FillWithData(DataTable table, string valueColumn, string textColumn)
        {
            Items.Clear();
            foreach (DataRow row in table.Rows)
                Items.Add(row[valueColumn], System.Convert.ToString(row[textColumn]));
        }
    }
}
