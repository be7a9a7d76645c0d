namespace WeltaRia.Data
{
    public partial class WindowSetImages
    {
        /// <summary>Whether the window set's image may show how many units wide it is.</summary>
        public bool CanDisplayNumberWide { get; set; }
    }
}
