using TormeVex.NameValue;

namespace TormeVex.Quotation
{
    /// <summary>A line item's extra data: its named extra fields.</summary>
    public partial class LineItemExtraData
    {
        public clsNameValueList ExtraFields { get; } = new clsNameValueList();
    }
}
