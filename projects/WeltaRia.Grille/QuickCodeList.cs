using TormeVex;

namespace WeltaRia
{
    /// <summary>Quick codes.</summary>
    public class QuickCodeList : ZALDETIAArrayList3
    {
    }
}
