using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ChargeList
    {
        public double WidthOverride { get; set; }
        public double HeightOverride { get; set; }
    }
}
