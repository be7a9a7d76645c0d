namespace ApplicationQuery.Broker
{
    /// <summary>The answer to one query of a context query, as the result tree holds it.</summary>
    public class QueryResults
    {
        public QueryResults(SingleValueQuery query, QueryFieldValue value)
        {
            Query = query;
            Value = value;
        }

        public SingleValueQuery Query { get; private set; }
        public QueryFieldValue Value { get; private set; }
    }

    public abstract partial class AQueryBroker
    {
        /// <summary>The value of the named public property of the object (NoResult when the object or the property is missing).</summary>
        protected static QueryFieldValue GetPropertyValue(object source, string propertyName)
        {
            var property = source == null || string.IsNullOrEmpty(propertyName) ? null : source.GetType().GetProperty(propertyName);
            return property == null ? QueryFieldValue.NoResult : new QueryFieldValue(property.GetValue(source, null));
        }
    }
}
