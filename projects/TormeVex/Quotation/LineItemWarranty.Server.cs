using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class LineItemWarranty
    {
        public Guid WarrantyLengthID { get; set; }
        public Guid WarrantyID { get; set; }
        public string Status { get; set; }
        public bool Payable { get; set; }
    }
}
