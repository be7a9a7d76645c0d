using System;
using System.Collections.Generic;
using ApplicationQuery.Broker;

namespace ApplicationQuery.Broker
{
    public partial class ContextQueryResultTree
    {
        public ContextQueryResultTree()
            : this("Base", 0)
        {
        }

        /// <summary>A tree whose base node stands at that domain and index.</summary>
        public ContextQueryResultTree(string baseDomain, int baseIndex)
        {
            BaseDomain = baseDomain;
            BaseIndex = baseIndex;
        }

        public string BaseDomain { get; }
        public int BaseIndex { get; }
    }

    public partial class Net4Cache<T>
    {
        private readonly Dictionary<string, T> entries = new Dictionary<string, T>();

        public bool TryGet(string key, out T value)
        {
            lock (entries)
                return entries.TryGetValue(key, out value);
        }

        public void Set(string key, T value)
        {
            lock (entries)
                entries[key] = value;
        }

        public void Clear()
        {
            lock (entries)
                entries.Clear();
        }
    }

    /// <summary>
    /// A broker that answers from its caches and asks its inner broker (a client of the broker served to
    /// this AppDomain) only for what they do not hold; each answer is kept, by domain and property.
    /// </summary>
    public class BasicCachingBroker : AQueryBroker
    {
        private readonly Net4Cache<QueryFieldValue> valueCache;
        private readonly Net4Cache<ContextQueryResultTree> contextCache;
        private readonly IQueryBroker innerBroker;

        public BasicCachingBroker(Net4Cache<QueryFieldValue> valueCache, Net4Cache<ContextQueryResultTree> contextCache, IQueryBroker innerBroker)
        {
            this.valueCache = valueCache;
            this.contextCache = contextCache;
            this.innerBroker = innerBroker;
        }

        private static string Key(SingleValueQuery query)
        {
            return query == null ? string.Empty : query.Domain + "|" + query.Property;
        }

        public override QueryFieldValue RequestData(SingleValueQuery request, ContextQueryResultTree contextTree)
        {
            string key = Key(request);
            if (contextTree == null && valueCache.TryGet(key, out QueryFieldValue cached))
                return cached;
            QueryFieldValue result = innerBroker is AQueryBroker broker ? broker.RequestData(request, contextTree) : QueryFieldValue.NoResult;
            if (contextTree == null)
                valueCache.Set(key, result);
            return result;
        }

        public override ContextQueryResultTree RequestData(ContextQuery request, ContextQueryResultTree contextTree)
        {
            string key = Key(request.Context);
            foreach (SingleValueQuery query in request.Queries)
                key += ";" + Key(query);
            if (contextTree == null && contextCache.TryGet(key, out ContextQueryResultTree cached))
                return cached;
            ContextQueryResultTree result = innerBroker is AQueryBroker broker ? broker.RequestData(request, contextTree) : contextTree;
            if (contextTree == null && result != null)
                contextCache.Set(key, result);
            return result;
        }
    }
}

namespace ApplicationQuery.Broker
{
    /// <summary>A query asked of any broker: a broker of this assembly answers it; another (ZALDETIA.CallOldParadigm's) has no answer.</summary>
    public static class QueryBrokerRequests
    {
        public static QueryFieldValue RequestData(this IQueryBroker broker, SingleValueQuery request, ContextQueryResultTree contextTree)
        {
            return broker is AQueryBroker queryBroker ? queryBroker.RequestData(request, contextTree) : QueryFieldValue.NoResult;
        }

        public static ContextQueryResultTree RequestData(this IQueryBroker broker, ContextQuery request, ContextQueryResultTree contextTree)
        {
            return broker is AQueryBroker queryBroker ? queryBroker.RequestData(request, contextTree) : contextTree;
        }
    }
}

namespace ApplicationQuery.Broker.IPC
{
    /// <summary>The client of the broker served under an ID (QueryBrokerServer): it asks that broker, while it is served.</summary>
    public class QueryBrokerClient : AQueryBroker
    {
        private readonly Guid brokerID;

        public QueryBrokerClient(Guid brokerID)
        {
            this.brokerID = brokerID;
        }

        public override QueryFieldValue RequestData(SingleValueQuery request, ContextQueryResultTree contextTree)
        {
            return QueryBrokerServer.GetBroker(brokerID) is AQueryBroker broker ? broker.RequestData(request, contextTree) : QueryFieldValue.NoResult;
        }

        public override ContextQueryResultTree RequestData(ContextQuery request, ContextQueryResultTree contextTree)
        {
            return QueryBrokerServer.GetBroker(brokerID) is AQueryBroker broker ? broker.RequestData(request, contextTree) : contextTree;
        }
    }
}

namespace TormeVex.ABTesting
{
    public partial class ABTestEvaluator
    {
        /// <summary>An evaluator of the evaluated codes against the tests' definitions, asking the broker for what they query.</summary>
        public ABTestEvaluator(ABTestCodeCollection evaluatedCodes, ABTestDefinitionCollection testDefinitions, AQueryBroker broker)
        {
            EvaluatedCodes = evaluatedCodes;
            TestDefinitions = testDefinitions;
            Broker = broker;
        }

        public ABTestCodeCollection EvaluatedCodes { get; }
        public ABTestDefinitionCollection TestDefinitions { get; }
        public AQueryBroker Broker { get; }

        /// <summary>A test code is active when the evaluated codes hold it and a test defines it (any, with no definitions given).</summary>
        public bool IsTestCodeActive(string testCode)
        {
            return EvaluatedCodes != null && EvaluatedCodes.HasTestCode(testCode) && (TestDefinitions == null || TestDefinitions.ContainsKey(testCode));
        }

        /// <summary>An action code is active when one of the active test codes carries it.</summary>
        public bool IsActionCodeActive(string actionCode)
        {
            return EvaluatedCodes != null && EvaluatedCodes.Exists(code => code.ActionCode == actionCode && IsTestCodeActive(code.Code));
        }
    }
}
