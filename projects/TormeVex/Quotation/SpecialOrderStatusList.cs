using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class SpecialOrderStatusList : List<SpecialOrderStatus>
    {
        public int FinalStatusID { get; set; }

    }
}
