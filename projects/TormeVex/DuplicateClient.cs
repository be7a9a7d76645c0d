/*
 * Holds one client's ID, name, integration ID and a Match text, without logic.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class DuplicateClient
    {
        public Guid ClientID { get; set; }
        public string ClientName { get; set; }
        public string IntegrationID { get; set; }
        public string Match { get; set; }

    }
}
