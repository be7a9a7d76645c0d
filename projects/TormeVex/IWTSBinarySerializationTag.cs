namespace TormeVex
{
    /// <summary>Says which parts of an IWTSBinarySerializationWithTag object are written or read.</summary>
    public interface IWTSBinarySerializationTag
    {
    }
}
