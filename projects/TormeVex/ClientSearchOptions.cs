/*
 * A client search's criteria as plain properties: search strings for bill-to, extra field 4,
 * integration ID and name, plus a user ID, a parent client ID and two flags.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientSearchOptions
    {
        public string BillToSearchString { get; set; }
        public string ExtraField4SearchString { get; set; }
        public Guid UserID { get; set; }

        public string IntegrationIDSearchString { get; set; }
        public string NameSearchString { get; set; }
        public bool OnlyParentClients { get; set; }
        public Guid RestrictByParentClient { get; set; }
        public bool IsManufacturer { get; set; }

    }
}
