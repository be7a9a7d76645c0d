using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class UserClientData
    {
        public Guid UserID { get; set; }
        public Guid ClientID { get; set; }
        public string clientName { get; set; }
        public string SecurityXML { get; set; }
        public bool NeedsAttention { get; set; }
        public bool IsInactive { get; set; }

    }
}
