/*
 * Exposes a single public read-only string constant shared across the code.
 */
namespace WeltaRiaEditor
{
    public static class ApplicationConstants
    {
        public static readonly string m_cMainPK = "\\MainPK";
    }
}
