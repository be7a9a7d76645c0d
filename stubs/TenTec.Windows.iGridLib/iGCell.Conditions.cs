// Members of the iGrid stand-in's cell (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls: kept in
// the cell's own style, as Selectable is, and a read-only cell can't be edited.
using System;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCell
    {
        public IiGDropDownControl DropDownControl
        {
            get { return Style == null ? null : Style.DropDownControl; }
            set { (Style ?? (Style = new iGCellStyle(false))).DropDownControl = value; }
        }

        public iGBool ReadOnly
        {
            get { return Style == null ? iGBool.NotSet : Style.ReadOnly; }
            set
            {
                (Style ?? (Style = new iGCellStyle(false))).ReadOnly = value;
                if (!m_oCell.OwningRow.ReadOnly && !m_oCell.OwningColumn.ReadOnly)
                    m_oCell.ReadOnly = value == iGBool.True;
            }
        }

        /// <summary>A check cell holds a bool; the stand-in shows it as its text.</summary>
        public iGCellType Type
        {
            get { return Style == null ? iGCellType.NotSet : Style.Type; }
            set { (Style ?? (Style = new iGCellStyle(false))).Type = value; }
        }

        public iGContentAlignment ImageAlign
        {
            get { iGContentAlignment eAlign; return Enum.TryParse(m_oCell.Style.Alignment.ToString(), out eAlign) ? eAlign : default(iGContentAlignment); }
            set { m_oCell.Style.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), value.ToString()); }
        }

        /// <summary>A composite format ("{0:d}"): the grid cell's format is the part after "{0:".</summary>
        public string FormatString
        {
            get { return m_oCell.Style.Format; }
            set { m_oCell.Style.Format = value != null && value.StartsWith("{0:") ? value.Substring(3).TrimEnd('}') : value; }
        }
    }
}
