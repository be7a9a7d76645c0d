using System;
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>A user group and its security XML.</summary>
    public class GroupData
    {
        public Guid GroupID { get; set; }
        public string groupName { get; set; }
        public string SecurityXML { get; set; }
    }

    public class GroupDataList : List<GroupData>
    {
    }
}
