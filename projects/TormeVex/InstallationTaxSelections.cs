/*
 * Has no named values, so a field of it defaults to 0.
 */
namespace TormeVex
{
    public enum InstallationTaxSelections
    {
    }
}
