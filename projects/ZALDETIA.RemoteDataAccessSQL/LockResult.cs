/*
 * The outcome of a lock request: whether it succeeded, with the lock's ID, type, holder and
 * acquisition time.
 */
using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class LockResult
    {
        public LockTypes Type { get; set; }

        public DateTime AcquiredDate { get; set; }
        public int ID { get; set; }
        public bool Succeeded { get; set; }
        public Guid UserID { get; set; }
        public string UserName { get; set; }

    }
}
