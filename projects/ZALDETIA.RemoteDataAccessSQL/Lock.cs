/*
 * A held lock: holder, acquisition time, ID, lock type and rule list, plus the records it covers.
 */
using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class Lock
    {
        /// <summary>
        /// Starts as an empty list, so records can be added without a null check.
        /// </summary>
        public LockToRecordList LockToRecords { get; set; } = new LockToRecordList();

        public Guid UserID { get; set; }
        public string UserName { get; set; }
        public DateTime AcquiredDate { get; set; }
        public int ID { get; set; }

        public LockTypes Type { get; set; }
        public int RuleListID { get; set; }

    }
}
