using System;
using System.Collections.Generic;

namespace WeltaRia
{
    public partial class FENMEROUnitImportLog
    {
        private readonly List<string> messages = new List<string>();

        /// <summary>Whether messages are kept (a message is only worked out when they are).</summary>
        public bool EnableLogging { get; set; }

        public void AddMessage(Func<string> message)
        {
            if (EnableLogging)
                messages.Add(message());
        }

        /// <summary>The messages kept, one a line.</summary>
        public string GetAllMessages()
        {
            return string.Join(Environment.NewLine, messages);
        }
    }
}
