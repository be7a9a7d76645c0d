// Members of the iGrid stand-in's cell (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call. What iGrid
// keeps beside the value (own style, drop-down item, image) lives in the grid cell's tag.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCell
    {
        public int RowIndex
        {
            get { return m_oCell.RowIndex; }
        }

        public int ColIndex
        {
            get { return m_oCell.ColumnIndex; }
        }

        public iGrid Grid
        {
            get { return m_oOwner; }
        }

        public iGRow Row
        {
            get { return m_oOwner.Rows[RowIndex]; }
        }

        public iGCol Col
        {
            get { return iGCol.Of(m_oOwner, m_oCell.OwningColumn); }
        }

        /// <summary>The cell's own style; null until one is set.</summary>
        public iGCellStyle Style
        {
            get { return State.Style; }
            set { State.Style = value; }
        }

        /// <summary>The drop-down item the value was chosen from; else the drop-down's item holding the value.</summary>
        public object AuxValue
        {
            get
            {
                iGDropDownList list = State.AuxValue == null && Value != null ? DropDownList() : null;
                return list == null ? State.AuxValue : list.GetItemByValue(Value, false);
            }
            set { State.AuxValue = value; }
        }

        public int ImageIndex
        {
            get { return State.ImageIndex; }
            set { State.ImageIndex = value; }
        }

        public Color BackColor
        {
            get { return m_oCell.Style.BackColor; }
            set { m_oCell.Style.BackColor = value; }
        }

        /// <summary>The text shown: the text of the drop-down item holding the value, else the value's.</summary>
        public string Text
        {
            get
            {
                iGDropDownListItem item = AuxValue as iGDropDownListItem;
                if (item == null || !Equals(item.Value, Value))
                {
                    iGDropDownList list = DropDownList();
                    item = list == null ? null : list.GetItemByValue(Value, false) as iGDropDownListItem;
                }
                if (item != null)
                {
                    return item.Text;
                }
                return Value == null ? string.Empty : Convert.ToString(Value);
            }
        }

        public bool Selected
        {
            get { return m_oCell.Selected; }
            set { m_oCell.Selected = value; }
        }

        public void EnsureVisible()
        {
            Row.EnsureVisible();
        }

        internal iGDropDownList DropDownList()
        {
            foreach (iGCellStyle style in new[] { Style, Row.CellStyle, Col.CellStyle })
            {
                if (style != null && style.DropDownControl != null)
                {
                    return style.DropDownControl as iGDropDownList;
                }
            }
            return null;
        }

        private CellState State
        {
            get
            {
                CellState state = m_oCell.Tag as CellState;
                if (state == null)
                {
                    state = new CellState();
                    m_oCell.Tag = state;
                }
                return state;
            }
        }

        private class CellState
        {
            public iGCellStyle Style;
            public object AuxValue;
            public int ImageIndex = -1;
            public int SpanCols = 1;
        }
    }
}
