// Members of the iGrid stand-in's row (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        public int Height
        {
            get { return m_oRow.Height; }
            set { m_oRow.Height = value; }
        }
    }
}
