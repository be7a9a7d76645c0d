/*
 * A plain list of user-client links, adding no members.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class UserClientDataList : List<UserClientData>
    {
    }
}
