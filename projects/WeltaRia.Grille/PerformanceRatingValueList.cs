using System.Collections.ObjectModel;

namespace WeltaRia
{
    /// <summary>The performance rating values of a unit or order, found by their definitions' backend names.</summary>
    public class PerformanceRatingValueList : KeyedCollection<string, PerformanceRatingValue>
    {
        protected override string GetKeyForItem(PerformanceRatingValue item)
        {
            return item.DefinitionBackendName;
        }
    }
}
