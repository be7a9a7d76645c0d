namespace ValmeVoTypes
{
    /// <summary>A frame width or height range and the step between the sizes priced; -1 is unset.</summary>
    public class FrameSizeData
    {
        public bool IsWidth { get; set; }
        public float MinSize { get; set; }
        public float MaxSize { get; set; }
        public float SizeIncrement { get; set; }

        /// <summary>A range with a minimum, a maximum not below it and a step above zero.</summary>
        public bool IsComplete()
        {
            return MinSize > 0 && MaxSize >= MinSize && SizeIncrement > 0;
        }

        /// <summary>The sizes from MinSize to MaxSize by SizeIncrement, counted as the output step walks them.</summary>
        public int GetNumSizes()
        {
            int count = 0;
            if (IsComplete())
            {
                for (float size = MinSize; size <= MaxSize; size += SizeIncrement)
                {
                    count++;
                }
            }
            return count;
        }
    }
}
