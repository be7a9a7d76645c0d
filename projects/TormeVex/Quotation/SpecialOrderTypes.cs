/*
 * Special order types; Both is 0, so it is every unset DefaultFor.
 */
namespace TormeVex.Quotation
{
    public enum SpecialOrderTypes
    {
        Both,

    }
}
