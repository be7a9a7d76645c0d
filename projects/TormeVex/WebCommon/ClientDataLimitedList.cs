/*
 * A plain list of reduced client records, adding no members.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class ClientDataLimitedList : List<ClientDataLimited>
    {
    }
}
