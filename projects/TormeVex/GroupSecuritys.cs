/*
 * Holds one group's security record: the group's ID, name, description, security XML and level,
 * with a sort order and an integration ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class GroupSecuritys
    {
        public Guid GroupID { get; set; }
        public string GroupName { get; set; }
        public string GroupSecurityXML { get; set; }
        public string GroupDescription { get; set; }
        public int GroupSecurityLevel { get; set; }
        public int GroupCanEditXML { get; set; }
        public int OrderBy { get; set; }
        public string IntegrationID { get; set; }

    }
}
