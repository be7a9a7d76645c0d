// Types that WeltaRia.Client's configurator names in its member signatures and no given file holds, written from those
// signatures (first pass); their members come with the bodies that call them.
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The log an import of units writes to.</summary>
    public partial class FENMEROUnitImportLog
    {
    }

    /// <summary>A series of window sets, as global series changes read it (GetTargetWSID).</summary>
    public partial class Series
    {
    }

    /// <summary>The series a global series change looks in.</summary>
    public partial class SeriesList : List<Series>
    {
    }
}

namespace WeltaRia.CommonPLLogic
{
    /// <summary>The stained glass a window holds (DisplaySGBOM casts a window's StainedGlassObj to it): the model's AStainedGlass.</summary>
    public class StainedGlass : AStainedGlass
    {
    }
}


namespace TormeVex
{
    /// <summary>The e-mail messages of a configuration, one list per mull window group (EmailMessagesNoDomain).</summary>
    public partial class EmailMessageGroup
    {
    }
}

namespace TormeVex.ABTesting
{
    /// <summary>Tells which A/B test action codes are active (ABTestStateForDataAccess).</summary>
    public partial class ABTestEvaluator
    {
    }
}

namespace ApplicationQuery.Broker
{
    /// <summary>A value a query broker answers.</summary>
    public class QueryFieldValue
    {
        /// <summary>The answer when the broker holds no value for the query.</summary>
        public static readonly QueryFieldValue NoResult = new QueryFieldValue(null);

        public QueryFieldValue(object value)
        {
            Value = value;
        }

        public object Value { get; private set; }
    }

    /// <summary>The tree of results a context query answers.</summary>
    public partial class ContextQueryResultTree
    {
    }

    /// <summary>A broker that answers single-value and context queries (the configurator's data broker derives from it).</summary>
    public abstract partial class AQueryBroker : IQueryBroker
    {
        public abstract QueryFieldValue RequestData(SingleValueQuery request, ContextQueryResultTree contextTree);
        public abstract ContextQueryResultTree RequestData(ContextQuery request, ContextQueryResultTree contextTree);
    }

    /// <summary>A query for one value.</summary>
    public partial class SingleValueQuery
    {
    }

    /// <summary>A query over a context.</summary>
    public partial class ContextQuery
    {
    }

    /// <summary>The configurator's cache of query results.</summary>
    public partial class Net4Cache<T>
    {
    }
}
