namespace WeltaRia.DoorModels
{
    /// <summary>The dimensions of a door model.</summary>
    public enum DoorModelDimensions
    {
    }
}
