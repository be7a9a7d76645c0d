// Members of the iGrid stand-in's column (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCol
    {
        /// <summary>The header's text.</summary>
        public string Text
        {
            get { return m_oColumn.HeaderText; }
            set { m_oColumn.HeaderText = value; }
        }
    }
}
