using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A window group's mulled groups, as GetMullWindowGroups hands them out.</summary>
    public class MullWindowGroupList : List<AMullWindowGroup>
    {
        public MullWindowGroupList()
        {
        }

        public MullWindowGroupList(IEnumerable<AMullWindowGroup> groups) : base(groups)
        {
        }
    }
}
