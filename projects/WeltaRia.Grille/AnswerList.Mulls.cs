using System;

namespace WeltaRia
{
    public partial class AnswerList
    {
        /// <summary>The answer of that ID; null when none has it.</summary>
        public Answer this[Guid ID]
        {
            get { return Find(a => a.ID == ID); }
        }

        /// <summary>The mull answer of that mull type and backend name; null when there is none.</summary>
        public MullAnswer FindByMullTypeBackendName(MullTypes MullType, string BackendName)
        {
            return (MullAnswer)Find(a => a is MullAnswer && ((MullAnswer)a).mullType == MullType && a.BackendName == BackendName);
        }
    }
}
