using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class LineItemMasterList
    {
        public bool DataLoaded { get; set; }
    }
}
