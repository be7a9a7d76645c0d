/*
 * A plain list of QuotePrintHeader entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuotePrintHeaderList : List<QuotePrintHeader>
    {
    }
}
