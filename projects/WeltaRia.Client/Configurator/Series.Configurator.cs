namespace WeltaRia
{
    public partial class Series
    {
        /// <summary>The series' name and brand (-1: every brand).</summary>
        public string Name { get; set; }
        public int BrandID { get; set; }

        /// <summary>The series' window sets, each with its switch.</summary>
        public System.Collections.Generic.List<SeriesWSID> WSIDList { get; } = new System.Collections.Generic.List<SeriesWSID>();
    }
}
