using System;
using System.Collections.Generic;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ARemoteDataAccessSQL
    {
        public bool GenerateQuoteHistoryDetail { get; set; }
        public bool GenerateLIHistory { get; set; }

    }
}
