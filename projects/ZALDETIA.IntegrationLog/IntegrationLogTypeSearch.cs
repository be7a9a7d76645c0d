/*
 * The search's type filter; ALL is zero, so a new search starts with it.
 */
namespace ZALDETIA.IntegrationLog
{
    public enum IntegrationLogTypeSearch
    {
        ALL,
    }
}
