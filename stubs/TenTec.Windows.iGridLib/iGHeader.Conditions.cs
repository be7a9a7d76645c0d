// Members of the iGrid stand-in's header (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls: its
// rows of column headers (see iGrid.NomenclatureTreeMapping.cs), each as high as the header.
namespace TenTec.Windows.iGridLib
{
    public partial class iGHeader
    {
        private iGHeaderRowCollection m_oRows;

        public iGHeaderRowCollection Rows
        {
            get { return m_oRows ?? (m_oRows = new iGHeaderRowCollection(this)); }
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
