using System;
using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsNameValueVisible
    {
        public int SequenceID { get; set; }
        public int PromotionID { get; set; }
        public string ModItemNumber { get; set; }
        public float ModQuantity { get; set; }
    }
}
