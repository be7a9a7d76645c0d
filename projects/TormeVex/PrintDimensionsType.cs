namespace TormeVex
{
    /// <summary>Which dimensions a report prints.</summary>
    public enum PrintDimensionsType
    {
        None = 0,
        /// <summary>No dimensions printed: the same value as None, under the name the report options dialog uses.</summary>
        NoPrint = None,
        RoughOpening = 1,
        FrameSize = 2
    }
}
