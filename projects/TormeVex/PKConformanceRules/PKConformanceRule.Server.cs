using System;
using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class PKConformanceRule
    {
        public int? ID { get; set; }
    }
}
