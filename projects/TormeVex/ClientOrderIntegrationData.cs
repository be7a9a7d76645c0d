/*
 * Holds, for one client ID, an order integration's assembly, class and caption as text; nothing
 * here loads or checks them.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientOrderIntegrationData
    {
        public Guid ClientID { get; set; }
        public string OrderIntegrationAssembly { get; set; }
        public string OrderIntegrationClass { get; set; }
        public string OrderIntegrationCaption { get; set; }

    }
}
