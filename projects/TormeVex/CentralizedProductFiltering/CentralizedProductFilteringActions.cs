/*
 * Declares an enum of filtering actions with no members.
 */
namespace TormeVex.CentralizedProductFiltering
{
    public enum CentralizedProductFilteringActions
    {
    }
}
