using System.Collections;

namespace ZALDETIA.View
{
    /// <summary>A sort choice offered to the user: its name and the ascending and descending comparers.</summary>
    public class SorterStruct
    {
        public string DisplayName { get; set; } = string.Empty;

        public IComparer SortByAsc { get; set; }

        public IComparer SortByDesc { get; set; }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
