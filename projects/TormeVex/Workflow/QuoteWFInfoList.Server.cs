using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class QuoteWFInfoList
    {
        public int TotalQuoteCount { get; set; }
    }
}
