/*
 * One security setting of an application: its IDs, name, short and long descriptions, the version
 * that added it, and its value as text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SecuritySettings
    {
        public string Value { get; set; }

        public Guid SecuritySettingID { get; set; }
        public Guid ApplicationID { get; set; }
        public string SecurityName { get; set; }
        public string ShortDescription { get; set; }
        public string LongDescription { get; set; }
        public string VersionAdded { get; set; }

    }
}
