namespace WeltaRia
{
    /// <summary>The caming, box channel, spacer or backer of a stained glass, with its measures in inches.</summary>
    public class SGComponent
    {
        public string Name { get; set; } = "";
        public double Area { get; set; }
        public double Perimeter { get; set; }
        public double TotalLength { get; set; }
        /// <summary>The only type the component comes in; empty when any.</summary>
        public string LimitationType { get; set; } = "";
        /// <summary>The only width the component comes in; empty when any.</summary>
        public string LimitationWidth { get; set; } = "";
    }
}
