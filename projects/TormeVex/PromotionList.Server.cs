using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class PromotionList
    {
        public int Count { get; set; }
    }
}
