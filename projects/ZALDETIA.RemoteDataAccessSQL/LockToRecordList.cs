using System.Collections.Generic;
using System.Linq;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The records a lock covers.</summary>
    public class LockToRecordList : List<LockToRecord>
    {
        /// <summary>The records as the AddLock procedure reads them: "RecordID:RecordGuid" each, separated by ";".</summary>
        public string DelimitatedString()
        {
            return string.Join(";", this.Select(r => r.RecordID + ":" + r.RecordGuid));
        }
    }
}
