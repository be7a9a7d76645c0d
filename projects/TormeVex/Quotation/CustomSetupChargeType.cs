/*
 * Declares an enum with no named values; a variable of it defaults to 0.
 */
namespace TormeVex.Quotation
{
    public enum CustomSetupChargeType
    {
    }
}
