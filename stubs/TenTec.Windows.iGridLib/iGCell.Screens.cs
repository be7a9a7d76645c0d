// Members of the iGrid stand-in's cell (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
using System;
using System.Drawing;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCell
    {
        public Color ForeColor
        {
            get { return m_oCell.Style.ForeColor; }
            set { m_oCell.Style.ForeColor = value; }
        }

        public Type ValueType
        {
            get { return m_oCell.ValueType; }
            set { m_oCell.ValueType = value; }
        }

        /// <summary>Kept in the cell's own style, as a style's Selectable is.</summary>
        public iGBool Selectable
        {
            get { return Style == null ? iGBool.NotSet : Style.Selectable; }
            set { (Style ?? (Style = new iGCellStyle(false))).Selectable = value; }
        }
    }
}
