using ZALDETIA.CustomUIFramework.Events;

namespace ZALDETIA.CustomUIFramework.Regions
{
    /// <summary>A loaded region: the aggregator its host and its modules share.</summary>
    public interface IRegionWrapper
    {
        IEventAggregator RegionEventAggregator { get; }
    }

    internal class RegionWrapper : IRegionWrapper
    {
        public IEventAggregator RegionEventAggregator { get; } = new EventAggregator();
    }
}
