// Members of the iGrid stand-in's row (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        public iGRowType Type
        {
            get { return IsGroupRow ? iGRowType.AutoGroupRow : iGRowType.Normal; }
        }

        public bool Selected
        {
            get { return m_oRow.Selected; }
            set { m_oRow.Selected = value; }
        }
    }
}
