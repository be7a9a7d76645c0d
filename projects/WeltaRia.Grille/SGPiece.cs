namespace WeltaRia
{
    /// <summary>A stained-glass piece of the SG_Glass table.</summary>
    public class SGPiece
    {
        public string PartNumber { get; set; } = "";
        /// <summary>The grain's angle in degrees.</summary>
        public float GrainDirection { get; set; }
    }
}
