using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ABTestCode
    {
        public string Code { get; set; }
        public string ActionCode { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        public ABTestGroup TestGroup { get; set; }
        /// <summary>TestGroup in the XML, as its number (XmlSerializer can't write an enum that names no members).</summary>
        public int TestGroupNumber { get { return (int)TestGroup; } set { TestGroup = (ABTestGroup)value; } }
        public ABTestGroupReason Reason { get; set; }

        [System.Xml.Serialization.XmlIgnore]
        public ABTestGroup Group { get { return TestGroup; } set { TestGroup = value; } }


    }
}
