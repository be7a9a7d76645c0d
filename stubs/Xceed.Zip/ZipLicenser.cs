// Stand-in for Xceed Zip (stubs/Xceed.Zip): the licence key holder that callers set at start-up.
namespace Xceed.Zip
{
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }
}
