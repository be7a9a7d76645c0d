// Members of the iGrid stand-in's row collection (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection
    {
        public void RemoveAt(int index)
        {
            m_oOwner.Grid.Rows.RemoveAt(index);
        }
    }
}
