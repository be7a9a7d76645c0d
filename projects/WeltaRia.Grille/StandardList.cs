using TormeVex;

namespace WeltaRia
{
    /// <summary>The standard sizes of a window set or window.</summary>
    public class StandardList : ZALDETIAArrayList3
    {
    }
}
