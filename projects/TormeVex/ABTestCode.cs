using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ABTestCode
    {
        public string Code { get; set; }
        public string ActionCode { get; set; }
        public ABTestGroup TestGroup { get; set; }
        public ABTestGroupReason Reason { get; set; }

        public ABTestGroup Group { get { return TestGroup; } set { TestGroup = value; } }


    }
}
