using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingVersion
    {
        public int VersionID { get; set; }
        public int VersionNumber { get; set; }
        public DateTime VersionDate { get; set; }

        /// <summary>A client grouping import records the old and new version in its change log by this text: the version number.</summary>
        public override string ToString()
        {
            return VersionNumber.ToString();
        }

    }
}
