using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ClientSearchInformation
    {
        public string BillTo { get; set; }
        public string ExtraField4 { get; set; }
    }
}
