namespace TormeVex
{
    /// <summary>Which dimensions a report prints.</summary>
    public enum PrintDimensionsType
    {
        None = 0
    }
}
