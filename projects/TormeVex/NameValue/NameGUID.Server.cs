using System;
using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class NameGUID
    {
        public string FOB { get; set; }
    }
}
