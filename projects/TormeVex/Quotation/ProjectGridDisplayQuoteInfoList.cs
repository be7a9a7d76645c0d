using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class ProjectGridDisplayQuoteInfoList : List<ProjectGridDisplayQuoteInfo>
    {
    }
}
