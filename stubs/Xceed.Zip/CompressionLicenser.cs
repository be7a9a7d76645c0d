// Stand-in for Xceed Zip (stubs/Xceed.Zip): the compression part's licence key holder.
namespace Xceed.Compression
{
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }
}
