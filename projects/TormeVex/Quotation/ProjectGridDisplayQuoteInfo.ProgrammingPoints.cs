using System.Drawing;

namespace TormeVex.Quotation
{
    public partial class ProjectGridDisplayQuoteInfo
    {
        /// <summary>The icon the programming points give the quote's row in the project grid.</summary>
        public Image CustomImage { get; set; }
    }
}
