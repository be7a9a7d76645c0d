/*
 * A list of IntegrationLog entries, adding nothing to List<T>.
 */
using System.Collections.Generic;

namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogList : List<IntegrationLog>
    {
    }
}
