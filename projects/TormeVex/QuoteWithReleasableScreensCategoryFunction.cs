namespace TormeVex
{
    /// <summary>Gives the category a quote with releasable screens is listed under.</summary>
    public delegate string QuoteWithReleasableScreensCategoryFunction(object Quote);
}
