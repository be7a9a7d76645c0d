using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ChargeList
    {
        /// <summary>The installation dimensions given in place of the line's rough opening; NaN (none) until set, as ZALDETIA.RemoteDataAccessSQL saves and BaseInvoiceCreator reads them.</summary>
        public double WidthOverride { get; set; } = double.NaN;
        public double HeightOverride { get; set; } = double.NaN;
    }
}
