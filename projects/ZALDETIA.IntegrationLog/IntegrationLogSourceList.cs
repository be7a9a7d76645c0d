/*
 * A plain list of IntegrationLogSource, with no members of its own.
 */
using System.Collections.Generic;

namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSourceList : List<IntegrationLogSource>
    {
    }
}
