// Members of the iGrid stand-in's column collection (see iGrid.cs) that TorraTo's workflow tasks tab
// and WeltaRiaEditor.RuleBuilder.UI's rule condition grid call: a text column added by key and header text, whose cell
// style then takes part in editing (see iGrid.Editor.cs); the frozen area holds it where its index falls.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGColCollection
    {
        public iGCol Add(string key, string text)
        {
            return Insert(Count, key, text);
        }

        public iGCol Insert(int index, string key, string text)
        {
            DataGridViewColumn column = NewTextColumn(key, text);
            m_oOwner.Grid.Columns.Insert(index, column);
            m_oOwner.FrozenArea.Freeze(column);
            m_oOwner.HookColStyles();
            m_oOwner.ApplyAutoWidth();
            return iGCol.Of(m_oOwner, column);
        }
    }
}
