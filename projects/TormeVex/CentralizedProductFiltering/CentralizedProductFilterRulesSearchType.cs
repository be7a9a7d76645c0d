/*
 * Declares an enum of rule search types with no members.
 */
namespace TormeVex.CentralizedProductFiltering
{
    public enum CentralizedProductFilterRulesSearchType
    {
    }
}
