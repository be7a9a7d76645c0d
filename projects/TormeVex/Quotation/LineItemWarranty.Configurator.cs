namespace TormeVex.Quotation
{
    public partial class LineItemWarranty
    {
        /// <summary>The warranty's code, as the line's warranty text names it.</summary>
        public string Code { get; set; }
    }
}
