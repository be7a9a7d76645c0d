using System;
using WeltaRia;

namespace ZALDETIA.EvlaRa
{
    /// <summary>
    /// An integration agent: the host reads its <see cref="IntegrationObject"/> from the
    /// <see cref="IntegrationConfiguration"/>, calls Initialize once and Run on each cycle.
    /// </summary>
    public abstract class BaseProcessingClass
    {
        /// <summary>The last error of the agent's current step.</summary>
        protected Exception m_eError = null;

        /// <summary>Set by the host to have the agent skip its next cycle.</summary>
        public bool StopRunningRequested { get; set; }

        public abstract void Initialize(IntegrationConfiguration config, IntegrationObject integrationObject);

        public abstract bool Run();
    }
}
