using System.Linq;

namespace WeltaRia
{
    public partial class Windowset
    {
        /// <summary>The window sets' IDs, comma separated, as performance records name a configured unit.</summary>
        public static string GetIdentifierForWindowSetList(WindowsetList windowsets)
        {
            return string.Join(",", windowsets.Select(windowset => windowset.WSID));
        }
    }
}
