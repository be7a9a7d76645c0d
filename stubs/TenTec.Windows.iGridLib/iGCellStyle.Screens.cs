// Members of the iGrid stand-in's cell style (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
using System.Drawing;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCellStyle
    {
        private Color m_oBackColor;

        public Color BackColor
        {
            get { return m_oBackColor; }
            set
            {
                m_oBackColor = value;
                Changed?.Invoke();
            }
        }
    }
}
