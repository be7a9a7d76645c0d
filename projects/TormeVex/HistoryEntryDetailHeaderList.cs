using System.Collections.Generic;

namespace TormeVex
{
    public class HistoryEntryDetailHeaderList : List<HistoryEntryDetailHeader>
    {
    }
}
