/*
 * A plain list of full client records, adding no members.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class ClientDataList : List<ClientData>
    {
    }
}
