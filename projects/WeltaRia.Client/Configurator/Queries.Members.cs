using System.Collections.Generic;

namespace ApplicationQuery.Broker
{
    public partial class SingleValueQuery
    {
        /// <summary>What the query asks about ("Catalog Current Window", "Windowset"...) and the property it reads.</summary>
        public string Domain { get; set; }
        public string Property { get; set; }
    }

    public partial class ContextQuery
    {
        /// <summary>The context the queries run in (its domain) and the queries answered there.</summary>
        public SingleValueQuery Context { get; set; }
        public List<SingleValueQuery> Queries { get; } = new List<SingleValueQuery>();
    }

    public partial class Net4Cache<T>
    {
        /// <summary>Releases the cached results.</summary>
        public void Dispose()
        {
            Clear();
        }
    }
}
