using System;

namespace ValmeVoTypes
{
    /// <summary>Tells the wizard whether a step is ready, so the next one can be enabled.</summary>
    public class StepStatusChangedEventArgs : EventArgs
    {
        public bool StepIsReady { get; set; }
    }
}
