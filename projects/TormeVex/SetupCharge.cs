namespace TormeVex
{
    /// <summary>A setup charge on a quote.</summary>
    public partial class SetupCharge
    {
    }
}
