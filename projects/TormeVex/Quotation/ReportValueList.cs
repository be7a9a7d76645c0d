using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class ReportValueList
    {
        public int Count { get; set; }



    }
}
