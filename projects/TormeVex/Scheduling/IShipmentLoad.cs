namespace TormeVex.Scheduling
{
    /// <summary>What MyUtilities' capacity checks read of a shipment (the scheduler's Shipment): the weight and area its
    /// trailer holds and what is loaded on it.</summary>
    public interface IShipmentLoad
    {
        double TrailerCapacity { get; }
        double ActualTrailerCapacity { get; }
        decimal TrailerAreaCapacity { get; }
        decimal ActualTrailerAreaCapacity { get; }
    }
}
