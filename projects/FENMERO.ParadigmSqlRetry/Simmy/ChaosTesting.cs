using System;
using System.Threading.Tasks;
using Polly.Contrib.Simmy;
using Polly.Contrib.Simmy.Behavior;

namespace FENMERO.ParadigmSqlRetry.Simmy
{
    /// <summary>
    /// Creates the chaos policies that throw a transient error before an operation, so that the
    /// retry policy can be tested without a failing server. No policy when chaos is disabled.
    /// </summary>
    public class ChaosTesting
    {
        private readonly ChaosConfiguration _configuration;

        public ChaosTesting(ChaosConfiguration configuration)
        {
            _configuration = configuration;
        }

        public InjectBehaviourPolicy CreateRetryChaos()
        {
            if (!_configuration.EnableChaos)
                return null;
            var failed = false;
            return MonkeyPolicy.InjectBehaviour(() => { failed = true; throw CreateFault(); }, _configuration.ChaosRate,
                () => !(_configuration.FailAtMostOnce && failed));
        }

        public AsyncInjectBehaviourPolicy CreateRetryChaosAsync()
        {
            if (!_configuration.EnableChaos)
                return null;
            var failed = false;
            return MonkeyPolicy.InjectBehaviourAsync(() => { failed = true; return Task.FromException(CreateFault()); }, _configuration.ChaosRate,
                () => !(_configuration.FailAtMostOnce && failed));
        }

        private static Exception CreateFault() => new TimeoutException("Chaos policy: injected failure.");
    }
}
