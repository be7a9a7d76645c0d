/*
 * The type of IntegrationLog's IntegrationLogType property, which classifies an entry.
 */
namespace ZALDETIA.IntegrationLog
{
    public enum IntegrationLogType
    {
    }
}
