/*
 * One record a lock covers, by integer ID and Guid, with its order and its lock's ID.
 */
using System;

namespace ZALDETIA.IDataAccess
{
    /// <summary>A record a lock covers.</summary>
    public class LockToRecord
    {
        public int ID { get; set; }
        public int LockID { get; set; }
        public int Order { get; set; }
        public int RecordID { get; set; }
        public Guid RecordGuid { get; set; }
    }
}
