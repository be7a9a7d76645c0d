namespace WeltaRia.BusinessLogic
{
    public partial class QuickCode
    {
        public int BrandID { get; set; }
        public QuickCodeTypes QuickCodeType { get; set; }
        /// <summary>Whether applying the code stops at the layout questions.</summary>
        public bool StopAtLayout { get; set; }
    }
}
