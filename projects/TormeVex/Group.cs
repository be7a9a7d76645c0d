/*
 * Holds one user group: its ID, name, description, security level and security XML, and an edit
 * flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Group
    {
        public int CanEditXML { get; set; }
        public string Description { get; set; }
        public Guid GroupID { get; set; }
        public string Name { get; set; }
        public int SecurityLevel { get; set; }
        public string SecurityXML { get; set; }

    }
}
