using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The days on which nothing ships.</summary>
    public class ExcludedDatesList : List<ExcludedDates>
    {
    }
}
