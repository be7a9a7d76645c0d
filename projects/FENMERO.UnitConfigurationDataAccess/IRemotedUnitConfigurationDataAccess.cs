/*
 * Remote contract returning configuration bytes by line item master ID, plus a flag.
 */
using System;

namespace FENMERO.UnitConfigurationDataAccess
{
    public interface IRemotedUnitConfigurationDataAccess
    {
        byte[] GetUnitConfiguration(Guid LineItemMasterID, out bool FixXML);
    }
}
