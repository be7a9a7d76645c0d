using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A window group's mulled units, as the group hands them out (GetMullWindowGroups).</summary>
    public class MullWindowGroupList : List<AMullWindowGroup>
    {
    }
}
