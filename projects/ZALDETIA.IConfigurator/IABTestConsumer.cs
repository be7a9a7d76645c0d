using System;
using ApplicationQuery.Broker;

namespace TormeVex.ABTesting
{
    /// <summary>
    /// A configurator that takes the quote's A/B test codes and definitions and a query broker as objects
    /// (in the caller's domain), and gives back the codes it evaluated (ZALDETIA.CallOldParadigm's CallConfigurator; WeltaRia.Client
    /// implements it).
    /// </summary>
    public interface IABTestConsumer
    {
        ABTestCodeCollection GetEvaluatedTestCodes();
        void SetEvaluatedABTestCodes(ABTestCodeCollection evaluatedCodes);
        void SetABTestDefinitions(ABTestDefinitionCollection definitions);
        void SetBroker(IQueryBroker broker);
    }

    /// <summary>The same across an AppDomain: codes and definitions serialized, the broker by its server's ID.</summary>
    public interface IABTestConsumerInAppDomain
    {
        Byte[] GetSerializedEvaluatedTestCodes();
        void SetEvaluatedABTestCodes(Byte[] evaluatedCodes);
        void SetABTestDefinitions(Byte[] definitions);
        void SetBroker(Guid brokerID);
    }
}
