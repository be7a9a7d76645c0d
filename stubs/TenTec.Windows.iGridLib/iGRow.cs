// Stand-in for 10Tec iGrid's row (see iGrid.cs): its cells, its own style and the caller's tag.
// Its style can be replaced (ZALDETIA.SchedulerNET.ShippingRevised's shipment completion gives rows a new style).
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        private readonly DataGridViewRow m_oRow;

        internal iGRow(iGrid owner, DataGridViewRow row)
        {
            m_oRow = row;
            Cells = new iGRowCellCollection(owner, row);
            CellStyle = new iGCellStyle(false);
        }

        public iGRowCellCollection Cells { get; private set; }

        /// <summary>The style of all the row's cells; a disabled row can't be edited and is greyed.</summary>
        public iGCellStyle CellStyle
        {
            get { return m_oCellStyle; }
            set
            {
                if (m_oCellStyle != null)
                    m_oCellStyle.Changed -= ApplyCellStyle;
                m_oCellStyle = value;
                m_oCellStyle.Changed += ApplyCellStyle;
                ApplyCellStyle();
            }
        }

        private iGCellStyle m_oCellStyle;

        public object Tag { get; set; }

        public bool Visible { get { return m_oRow.Visible; } set { m_oRow.Visible = value; } }

        private void ApplyCellStyle()
        {
            bool bEnabled = CellStyle.Enabled != iGBool.False;
            m_oRow.ReadOnly = !bEnabled || CellStyle.ReadOnly == iGBool.True;
            m_oRow.DefaultCellStyle.ForeColor = bEnabled ? Color.Empty : SystemColors.GrayText;
            m_oRow.DefaultCellStyle.BackColor = CellStyle.BackColor;
        }
    }
}
