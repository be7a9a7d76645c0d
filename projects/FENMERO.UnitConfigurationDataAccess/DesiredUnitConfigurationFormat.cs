/*
 * Selects whether loaded unit configuration comes back as native bytes or XML.
 */
namespace FENMERO.UnitConfigurationDataAccess
{
    public enum DesiredUnitConfigurationFormat
    {
        Native,
        XML,
        NoPreference,
    }
}
