/*
 * A reduced client record holding only its ID, integration ID and name.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class ClientDataLimited
    {
        public Guid ClientID { get; set; }
        public string IntegrationID { get; set; }
        public string ClientName { get; set; }

    }
}
