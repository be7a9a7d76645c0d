using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class Lock
    {
        public LockToRecordList LockToRecords { get; set; } = new LockToRecordList();

        public bool UserID { get; set; }
        public bool UserName { get; set; }
        public DateTime AcquiredDate { get; set; }
        public Guid ID { get; set; }

        public int Type { get; set; }
        public int RuleListID { get; set; }

    }
}
