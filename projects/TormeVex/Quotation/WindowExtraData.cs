using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The extra data of one window of a line item: its series, product line and custom text.</summary>
    public class WindowExtraData
    {
        public string Series { get; set; }
        public string ProductLine { get; set; }
        public string Custom { get; set; }
    }

    public partial class LineItemExtraData
    {
        /// <summary>One entry for each window of the line item.</summary>
        public List<WindowExtraData> WindowExtraData { get; } = new List<WindowExtraData>();
    }
}
