using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class Lock
    {
        public int Type { get; set; }
        public int RuleListID { get; set; }

    }
}
