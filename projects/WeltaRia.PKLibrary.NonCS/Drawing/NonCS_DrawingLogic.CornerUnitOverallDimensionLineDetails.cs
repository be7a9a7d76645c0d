namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// The two overall widths of a corner unit's row: where side 1 starts and how wide it is,
        /// where side 2 ends and how wide it is. The seeds let the first merge take the other's
        /// ends outright; widths add up.
        /// </summary>
        protected class CornerUnitOverallDimensionLineDetails
        {
            public float Side1StartX = float.MaxValue;
            public float Side2EndX = float.MinValue;
            public float Side1Width = 0;
            public float Side2Width = 0;

            public void Merge(CornerUnitOverallDimensionLineDetails SourceDetails)
            {
                Side1StartX = System.Math.Min(Side1StartX, SourceDetails.Side1StartX);
                Side1Width += SourceDetails.Side1Width;
                Side2EndX = System.Math.Max(Side2EndX, SourceDetails.Side2EndX);
                Side2Width += SourceDetails.Side2Width;
            }
        }
    }
}
