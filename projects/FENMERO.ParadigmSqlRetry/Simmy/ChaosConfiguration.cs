namespace FENMERO.ParadigmSqlRetry.Simmy
{
    /// <summary>
    /// Settings of the chaos policy that injects failures to test the retry policy.
    /// </summary>
    public class ChaosConfiguration
    {
        public ChaosConfiguration(bool enableChaos, double chaosRate, bool failAtMostOnce)
        {
            EnableChaos = enableChaos;
            ChaosRate = chaosRate;
            FailAtMostOnce = failAtMostOnce;
        }

        /// <summary>True to inject failures.</summary>
        public bool EnableChaos { get; }

        /// <summary>How often a failure is injected, from 0 to 1.0.</summary>
        public double ChaosRate { get; }

        /// <summary>True to inject at most one failure per policy.</summary>
        public bool FailAtMostOnce { get; }
    }
}
