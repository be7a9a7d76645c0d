using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class ReportValueList
    {


    }
}
