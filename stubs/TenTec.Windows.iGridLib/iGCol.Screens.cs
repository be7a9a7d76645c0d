// Members of the iGrid stand-in's column (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCol
    {
        public int Width
        {
            get { return m_oColumn.Width; }
            set { m_oColumn.Width = value; }
        }

        public object Tag { get; set; }
    }
}
