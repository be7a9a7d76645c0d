// Stand-in for 10Tec iGrid's cell style (see iGrid.cs): how cells show and may be edited. A value
// of NotSet leaves the matter to the column or grid.
using System;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCellStyle
    {
        private iGBool m_eEnabled;
        private iGBool m_eReadOnly;

        /// <summary>The designer passes a flag here; the stand-in makes no use of it.</summary>
        public iGCellStyle(bool flag)
        {
        }

        internal event Action Changed;

        public iGBool Enabled
        {
            get { return m_eEnabled; }
            set
            {
                m_eEnabled = value;
                Changed?.Invoke();
            }
        }

        public iGBool ReadOnly
        {
            get { return m_eReadOnly; }
            set
            {
                m_eReadOnly = value;
                Changed?.Invoke();
            }
        }

        public iGBool Selectable { get; set; }

        public iGBool SingleClickEdit { get; set; }

        public iGCellType Type { get; set; }
    }
}
