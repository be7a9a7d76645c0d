using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The series of a brand with their window sets.</summary>
    public class SeriesWindowSetInfoList : List<SeriesWindowSetInfo>
    {
    }
}
