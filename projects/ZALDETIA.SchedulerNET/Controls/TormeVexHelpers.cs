namespace TormeVex
{
    /// <summary>Report printer settings, as the view reports keep them.</summary>
    public static class Printers
    {
    }

    /// <summary>Helpers of the screens' images.</summary>
    public static class UIHelper
    {
    }
}
