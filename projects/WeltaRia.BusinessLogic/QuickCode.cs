namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A quick code: a saved set of answers offered in the product tree.
    /// </summary>
    public partial class QuickCode
    {
        /// <summary>Position of the code among its siblings in the product tree.</summary>
        public int TreeOrder { get; set; }
    }
}
