// Members of the iGrid stand-in's header (see iGrid.cs) that 278's condition control calls: its
// one row of column headers, whose height is the header's.
namespace TenTec.Windows.iGridLib
{
    public partial class iGHeader
    {
        public iGHeaderRow[] Rows
        {
            get { return new[] { new iGHeaderRow(this) }; }
        }
    }

    public class iGHeaderRow
    {
        private readonly iGHeader m_oHeader;

        internal iGHeaderRow(iGHeader header)
        {
            m_oHeader = header;
        }

        public int Height
        {
            get { return m_oHeader.Height; }
            set { m_oHeader.Height = value; }
        }
    }
}
