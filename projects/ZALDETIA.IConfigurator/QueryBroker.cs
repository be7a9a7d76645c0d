using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ApplicationQuery.Broker
{
    /// <summary>What answers the A/B tests' queries for a configurator (ZALDETIA.CallOldParadigm hands one on; WeltaRia.Client takes it).</summary>
    public interface IQueryBroker
    {
    }

    /// <summary>The broker over the application object, the quote and the programming points (ZALDETIA.CallOldParadigm creates it).</summary>
    public class CachingBraberenQueryBroker : IQueryBroker
    {
        public clsApplicationObject ApplicationObject { get; }
        public clsQuotation Quote { get; }
        public AProgrammingPoints ProgrammingPoints { get; }

        public CachingBraberenQueryBroker(clsApplicationObject appObject, clsQuotation quote, AProgrammingPoints programmingPoints)
        {
            ApplicationObject = appObject;
            Quote = quote;
            ProgrammingPoints = programmingPoints;
        }
    }
}

namespace ApplicationQuery.Broker.IPC
{
    /// <summary>
    /// Serves a broker under an ID (the quote's) to a configurator in another AppDomain, which asks for it
    /// by that ID (IABTestConsumerInAppDomain.SetBroker); disposing it withdraws the broker.
    /// </summary>
    public class QueryBrokerServer : IDisposable
    {
        private static readonly Dictionary<Guid, IQueryBroker> servedBrokers = new Dictionary<Guid, IQueryBroker>();
        private readonly Guid brokerID;

        public QueryBrokerServer(IQueryBroker broker, Guid brokerID)
        {
            this.brokerID = brokerID;
            lock (servedBrokers)
                servedBrokers[brokerID] = broker;
        }

        /// <summary>The broker served under the ID, or null.</summary>
        public static IQueryBroker GetBroker(Guid brokerID)
        {
            lock (servedBrokers)
                return servedBrokers.TryGetValue(brokerID, out IQueryBroker broker) ? broker : null;
        }

        public void Dispose()
        {
            lock (servedBrokers)
                servedBrokers.Remove(brokerID);
        }
    }
}
